Imports System.Data
Public Class ASNeMail
    Public dtBadr As New DataTable
    Public dtCadr As New DataTable
    Public ShippingRefNo As String
    Public Customer As String
    Public ShippingCharges As String
    ''' <summary>
    ''' Default property: returns the dtBadr index of the company address whose AddressType equals
    ''' Type, or -1 after a message box when none matches.
    ''' </summary>
    Default Public ReadOnly Property addressTypeCmp(ByVal Type As String) As Integer
        Get
            Dim dv As New DataView(dtBadr)
            dv.Sort = "AddressType"
            ' Find gives a position in the sorted view, so IndexOf maps that row back to its table
            ' index.
            Dim xInt As Integer = dv.Find(Type)
            If (xInt = -1) Then
                System.Windows.MessageBox.Show("Company " & Type & " address not defined.")
                Return -1
            Else
                Return dtBadr.Rows.IndexOf(dv(xInt).Row)
            End If
        End Get
    End Property
    Public Function sendEmail(ByVal filepath As String) As Boolean
    End Function

    Public slinvoice As Integer
    Public sldelivery As Integer
    Public Function loadAddresses(ByVal CustomerID As Integer, _
                                  ByVal AddressID As Integer, _
                           ByVal m_UserID As Integer, _
                           ByVal m_UserS As String) As Boolean

        Dim obj As New Addresses

        dtBadr.Clear()
        dtCadr.Clear()

        ' Company addresses come from the configured account as entity type 1, customer addresses
        ' from CustomerID as entity type 3.
        dtBadr = obj.loadAddress(My.Settings.AccountID, 1, My.Settings.UserID, m_UserS).Copy
        dtCadr = obj.loadAddress(CustomerID, 3, My.Settings.UserID, m_UserS).Copy

        For sldelivery = 0 To dtCadr.Rows.Count - 1
            If dtCadr.Rows(sldelivery)("AddressID") = AddressID Then Exit For
        Next

        ' sldelivery is the loop counter, so with no matching AddressID it ends at Rows.Count (for
        ' example, 3 rows leave 3), and it then falls back to row 0.
        If sldelivery = dtCadr.Rows.Count Then sldelivery = 0

        Return 1

    End Function

    ''' <summary>
    ''' Same lookup as the default property, against customer addresses in dtCadr.
    ''' </summary>
    Public ReadOnly Property addressTypeSL(ByVal Type As String) As Integer
        Get
            Dim dv As New DataView(dtCadr)
            dv.Sort = "AddressType"
            Dim xInt As Integer = dv.Find(Type)
            If (xInt = -1) Then
                System.Windows.MessageBox.Show("Customer " & Type & " address not defined.")
                Return -1
            Else
                Return dtCadr.Rows.IndexOf(dv(xInt).Row)
            End If
        End Get
    End Property
    Public Notes As String
    Public UserName As String
    Public ShipMethod As String
End Class
