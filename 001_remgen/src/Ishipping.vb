' Declares members keyed by a String SalesOrderRef or an Integer AccountID. shippinggetRefNo
' returns a String, and vPick returns an Integer.
Imports System.Data

Public Interface Ishipping
    Function OrderLines(ByVal SalesOrderRef As String, ByVal ShowAllOrders As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function shippinggetRefNo(ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As String
    Sub updateShipping(ByVal itd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String)
    Function SalesOrders(ByVal AccountID As Integer, ByVal ForwardWindow As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub updateShipMethodID(ByVal SalesOrderRef As String, ByVal ShipMethodID As Integer, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' Takes JobNo and ItemNumber as Strings and Qty as an Integer, and, unlike the Subs here,
    ''' hands an Integer back.
    ''' </summary>
    Function vPick(ByVal JobNo As String, ByVal ItemNumber As String, ByVal Qty As Integer, ByVal UserID As Integer, ByVal userS As String) As Integer
End Interface
