' Declares invoice and shipping-reference members whose reads return a DataTable or DataSet.
' InvoiceUpdate and addCodesModify are Subs.
Imports System.Data

Public Interface Isj
    Function Invoices(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function loadShippingRefs(ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function loadShippingRefDetails(ByVal ShippingRefNo As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub InvoiceUpdate(ByVal sAd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String)
    Function osInvoicesLoad(ByVal AccountID As Integer, ByVal tilldays As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
    ''' <summary>
    ''' InvoiceNo and Ledger are Strings, placed on either side of the Integer AccountID.
    ''' </summary>
    Function InvoiceLines(ByVal InvoiceNo As String, ByVal AccountID As Integer, ByVal Ledger As String, ByVal UserID As Integer, ByVal userS As String) As DataSet
    ''' <summary>
    ''' SourceID, AccountID, CodeID and ID are four Integers in a row, so a positional swap among
    ''' them compiles.
    ''' </summary>
    Sub addCodesModify(ByVal SourceID As Integer, ByVal AccountID As Integer, ByVal CodeID As Integer, ByVal ID As Integer, ByVal UserID As Integer, ByVal userS As String)

End Interface
