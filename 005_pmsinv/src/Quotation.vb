Imports System.Data
Imports SharedFunctions

Public Class Quotation
    Public dtinvoiceDetails As New DataTable    'data for invoice details
    Public dtBse As New DataTable                    'data for seller
    Public dtBadr As New DataTable              'sellers address
    Public dtCadr As New DataTable              'customers address
    Public InvoiceNo As String
    Public VatCharged As Decimal
    Public TotalInvoiceValue As Decimal
    Public InvoiceNetValue As Decimal
    Public totalDiscount As Decimal
    Public ShippingRefNo As String
    Public Customer As String
    Public ShippingCharges As Decimal
    Public cinvoice As Integer                      'customers invoice address position in dtcAdr
    Public cdelivery As Integer                     'customers delivery address position in dtcAdr
    Public caccounts As Integer                     'seller accounts address position in dtbAdr
    Public ShipMethod As String
    Public AccountsPerson As String
    Public CustomerCurrencySymbol As String


    Public Function saveAsFileOnly(ByVal filepath As String) As Boolean
        If Not EMail.valid(Me.dtBadr.Rows(Me.caccounts).Item("eMail")) Then
            MsgBox("accounts email address format incorrect.")
            Return False
        End If
        If Not EMail.valid(Me.dtCadr.Rows(Me.cinvoice).Item("eMail")) Then
            MsgBox("accounts email address format incorrect.")
            Return False
        End If

        Dim filename As String = "Inv-" + StripWhiteSpace.stripped(Me.Customer) + "-" + Me.InvoiceNo
        Return True
    End Function
    Public Function sendEmail(ByVal filepath As String) As Boolean
    End Function

    Public Function load(ByVal CustomerID As Integer, ByVal AddressID As Integer, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        '    ' this proc called when
        '    '   new or editing existing quote i.e. when existing quote is modifed
        '    ' called form proc (each invoice has cust, possible existing delivery address)
        '    ' load seller Address
        dtBadr.Clear()
        Dim addresses As New Addresses
        dtBadr = addresses.loadAddress(Me.dtBse.Rows(0).Item("AccountID"), 1, UserID, UserS)

        'need to locate key seller address lines (seller accounts)
        Dim dv As New DataView(dtBadr)
        dv.Sort = "AddressType"
        Me.caccounts = dv.Find("Accounts")
        If Me.caccounts <> -1 Then Me.caccounts = dtBadr.Rows.IndexOf(dv(Me.caccounts).Row)
        If Me.caccounts = -1 Then
            MsgBox("Company accounts address not defined.")
            Return False
        End If
        ' see if customer addresses already loaded for edit 
        If dtCadr.Rows.Count = 0 Then
            ' load customer contacts (as supplied)
            dtCadr = addresses.loadAddress(CustomerID, 3, UserID, UserS).Copy()
        End If
        'need to locate key customer address lines (customer accounts)
        Dim dv2 As New DataView(dtCadr)
        dv2.Sort = "AddressType"
        Me.cinvoice = dv2.Find("Accounts")
        If Me.cinvoice <> -1 Then Me.cinvoice = dtCadr.Rows.IndexOf(dv2(Me.cinvoice).Row)
        If Me.cinvoice = -1 Then
            MsgBox("Customer accounts address not defined.")
            Return False
        End If
        'delivery address must exist 
        For cdelivery = 0 To dtCadr.Rows.Count - 1
            If dtCadr.Rows(cdelivery)!AddressID = AddressID Then
                Exit For
            End If
        Next
        If cdelivery = dtCadr.Rows.Count Then
            MsgBox("Customer delivery address not defined.")
            Return False
        End If

        Return True
    End Function
    Public Function EmailAddresses() As Boolean

        If Not EMail.valid(Me.dtBadr.Rows(caccounts).Item("eMail")) Then
            MsgBox("Company accounts email address format incorrect.")
            Return False
        End If
        If Not EMail.valid(Me.dtCadr.Rows(cdelivery).Item("eMail")) Then
            MsgBox("Customer delivery (Address Type " & Me.dtCadr.Rows(cdelivery).Item("AddressID") & ") email address format incorrect.")
            Return False
        End If
        Return True
    End Function
End Class
