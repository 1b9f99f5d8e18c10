' Declares twenty members, every one ending with UserID and userS. Reads return a DataTable or
' DataSet, while oeWorkOrderget returns a String and oeQuotationIDget an Integer, the types that
' WorkOrderID and QuotationID take in the other members. Line data arrives as whole DataTables
' alongside Integer account, address and ship-method IDs and String references, in orders that
' differ between members.
Imports System.Data

Public Interface IorderEntry
    Function loadPrePaidTrnReport(ByVal itd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function oeContractTest(ByVal AccountID As Integer, ByVal ItemNo As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function oeAckOrdersload(ByVal AccountID As Integer, ByVal rpttype As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub oeAckOrdersUpdate(ByVal oblelio As plantWRCdata, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' WorkOrderID is a String here, the same type that oeWorkOrderget returns.
    ''' </summary>
    Sub oeAckOrderRemove(ByVal WorkOrderID As String, ByVal UserID As Integer, ByVal userS As String)
    Function oeWorkOrderget(ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As String
    ''' <summary>
    ''' AccountID, AddressID and ShipMethodID are three Integers in a row, followed by
    ''' CustomerOrderRef and SalesOrderRef as adjacent Strings, and datereq is a Date.
    ''' </summary>
    Sub oeOrderLinesinsert(ByVal dt As DataTable, ByVal AccountID As Integer, ByVal AddressID As Integer, ByVal ShipMethodID As Integer, ByVal CustomerOrderRef As String, ByVal SalesOrderRef As String, ByVal datereq As Date, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' Takes two DataTables, dt1 then dt2, followed by the same list as oeOrderLinesinsert.
    ''' </summary>
    Sub prePaidInsert(ByVal dt1 As DataTable, ByVal dt2 As DataTable, ByVal AccountID As Integer, ByVal AddressID As Integer, ByVal ShipMethodID As Integer, ByVal CustomerOrderRef As String, ByVal SalesOrderRef As String, ByVal datereq As Date, ByVal UserID As Integer, ByVal userS As String)

    ''' <summary>
    ''' AccountID, shipMethodID, tranTypeID, OrderTypeID and AddressID are five Integers in a row.
    ''' AddressID comes last here rather than after AccountID, so a call copied from
    ''' oeOrderLinesinsert still compiles.
    ''' </summary>
    Sub consIssue(ByVal dt As DataTable, ByVal SalesOrderRef As String, ByVal ShippingRefNo As String, ByVal AccountID As Integer, ByVal shipMethodID As Integer, ByVal tranTypeID As Integer, ByVal OrderTypeID As Integer, ByVal AddressID As Integer, ByVal UserID As Integer, ByVal userS As String)
    Function loadConsHistory(ByVal itd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataTable

    Function loadContactLog(ByVal itd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' DelUpdateIns is one Integer passed on each call, and Description and Contact are adjacent
    ''' Strings.
    ''' </summary>
    Sub ContactLogUpdate(ByVal TransactionID As Integer, ByVal DelUpdateIns As Integer, ByVal AccountID As Integer, ByVal Description As String, ByVal Contact As String, ByVal UserID As Integer, ByVal userS As String)
    Function loadSalesTrends(ByVal itd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function oeQuotationIDget(ByVal UserID As Integer, ByVal userS As String) As Integer
    ''' <summary>
    ''' filterID, SourceID and AccountID are three Integers in a row after the dtDSParameters
    ''' object.
    ''' </summary>
    Function load_quote_index(ByVal itd As dtDSParameters, ByVal filterID As Integer, ByVal SourceID As Integer, ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function load_quote_items(ByVal QuotationID As Integer, ByVal SourceID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' updateQuoteName and updateQuoteStatusNC both take an Integer named Delete after StatusID. In
    ''' updateQuoteStatusNC, LastContacted is a Date.
    ''' </summary>
    Sub updateQuoteName(ByVal QuotationID As Integer, ByVal QuotationName As String, ByVal StatusID As Integer, ByVal Delete As Integer, ByVal UserID As Integer, ByVal userS As String)
    Sub updateQuoteStatusNC(ByVal QuotationID As Integer, ByVal StatusID As Integer, ByVal LastContacted As Date, ByVal Delete As Integer, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' ShipMethodID comes before AddressID here, the opposite of oeOrderLinesinsert, and both are
    ''' Integers, so a swapped call compiles.
    ''' </summary>
    Sub insertQuotation(ByVal dtRecords As DataTable, ByVal AccountID As Integer, ByVal ShipMethodID As Integer, ByVal AddressID As Integer, ByVal QuotationID As Integer, ByVal QuotationName As String, ByVal StatusID As Integer, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' Discount is a String. After the Integer ShipMethodID come eight Strings in a row, from eMail
    ''' through AddCountry.
    ''' </summary>
    Sub insertQuotationNC(ByVal dtRecords As DataTable, ByVal QuotationID As Integer, ByVal CustomerName As String, ByVal Discount As String, ByVal ShipMethodID As Integer, ByVal eMail As String, ByVal TelNo As String, ByVal Contact As String, ByVal AddLine1 As String, ByVal AddLine2 As String, ByVal AddLine3 As String, ByVal AddPostCode As String, ByVal AddCountry As String, ByVal UserID As Integer, ByVal userS As String)


End Interface
