' Declares order-line members. Reads return a DataTable, and writes are Subs keyed by a String
' JobNo or by AccountID.
Imports System.Data

Public Interface IpurchasingOrders
    Function loadAltSuppliers(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function OrderLinesload(ByVal AccountID As Integer, ByVal OrderLoaded As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub OrderLinedelete(ByVal JobNo As String, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' ShipMethodID comes before AccountID here, both Integers, and StatusID follows the Reference
    ''' String.
    ''' </summary>
    Sub OrderLineUpdate(ByVal dt As DataTable, ByVal ShipMethodID As Integer, ByVal AccountID As Integer, ByVal Reference As String, ByVal StatusID As Integer, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' AckDate is a String here rather than a Date, and ContractNo is also a String.
    ''' </summary>
    Sub updatePrintedOrder(ByVal JobNo As String, ByVal OrderQty As Integer, ByVal SourceID As Integer, ByVal StatusID As Integer, ByVal AckDate As String, ByVal ContractNo As String, ByVal UserID As Integer, ByVal userS As String)
End Interface
