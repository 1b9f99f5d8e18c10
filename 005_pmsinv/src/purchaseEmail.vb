Imports System.Data
Imports System.Data.SqlClient
Imports SharedFunctions
Public Class purchaseEmail
    Public dtSadr As New DataTable             'supplier address
    Public dtBadr As New DataTable             'buyers address
    ''' <summary>
    ''' Row indexes into dtBadr for the Accounts (cinvoice), Receiving (cdelivery) and Purchasing
    ''' (cpurchase) addresses, and into dtSadr for the supplier Sales address (ssales), all set by
    ''' load.
    ''' </summary>
    Public cinvoice As Integer
    Public cdelivery As Integer                     'buyer delivery address position in dtbadr
    Public cpurchase As Integer
    Public ssales As Integer
    Public Notes As String                          'purchase order notes
    Public ShipMethod As String
    Public Purchaser As String                      'purchase order owner
    Public GrandTotal As Decimal
    Public DateRequired As String
    Public SupplierCurrencySymbol As String = ""
    Public taxCode As String
    Public taxRate As Decimal

    ''' <summary>
    ''' Loads buyer addresses (type 1) for the configured account and supplier addresses (type 2)
    ''' for AccountID, then finds each required address row; returns False at the first missing
    ''' address type or on any exception.
    ''' </summary>
    Public Function load(ByVal AccountID As Integer, ByVal USerID As Integer, ByVal UserS As String) As Boolean
        Try
            'load Buyers address 
            dtBadr.Clear()
            Dim addresses As New Addresses
            dtBadr = addresses.loadAddress(My.Settings.AccountID, 1, USerID, UserS).Copy()

            'establish position of key addresses remember base 0
            Dim dv As New DataView(dtBadr)
            ' Sorting by AddressType makes Find search that column, but Find returns a position in
            ' the sorted view, not in the table.
            dv.Sort = "AddressType"

            cpurchase = dv.Find("Purchasing")
            ' The -1 check must come before dv(cpurchase), since indexing the view with -1 would
            ' throw.
            If cpurchase = -1 Then
                Dim sMsg As String = "Company Purchasing address not defined."
                MsgBox(sMsg)
                Return False
            End If
            ' Turns the view position into a table row index: if Purchasing sorts to view position
            ' 2 but is the table's first row, cpurchase becomes 0.
            cpurchase = dtBadr.Rows.IndexOf(dv(cpurchase).Row)
            cinvoice = dv.Find("Accounts")
            If cinvoice = -1 Then
                Dim sMsg As String = "Company Accounts address not defined."
                MsgBox(sMsg)
                Return False
            End If
            cinvoice = dtBadr.Rows.IndexOf(dv(cinvoice).Row)
            cdelivery = dv.Find("Receiving")
            If cdelivery = -1 Then
                Dim sMsg As String = "Company Receiving address not defined."
                MsgBox(sMsg)
                Return False
            End If
            cdelivery = dtBadr.Rows.IndexOf(dv(cdelivery).Row)

            'load supplier address
            dtSadr.Clear()
            dtSadr = addresses.loadAddress(AccountID, 2, USerID, UserS).Copy()
            Dim dv2 As New DataView(dtSadr)
            dv2.Sort = "AddressType"
            Me.ssales = dv2.Find("Sales")
            If Me.ssales = -1 Then
                Dim sMsg As String = "Supplier sales address not defined."
                MsgBox(sMsg)
                Return False
            End If
            Me.ssales = dtSadr.Rows.IndexOf(dv2(Me.ssales).Row)
        Catch ex As Exception
            Dim sMsg As String = "PurchaseOrderEmail , Error  - unable to load address details "
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Call only after load has returned True; it checks the email columns of the purchasing and
    ''' supplier sales rows at the indexes load stored.
    ''' </summary>
    Public Function EmailAddresses() As Boolean
        If Not EMail.valid(Me.dtBadr.Rows(cpurchase).Item("eMail")) Then
            MsgBox("Company Purchasing email address format incorrect.")
            Return False
        End If
        If Not EMail.valid(Me.dtSadr.Rows(ssales).Item("eMail")) Then
            MsgBox("Supplier sales email address format incorrect.")
            Return False
        End If
        Return True
    End Function
End Class
