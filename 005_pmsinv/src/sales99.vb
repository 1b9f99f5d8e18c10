Imports System.Data
Public Class sales99
    Public dtBadr As New DataTable
    Public dtCadr As New DataTable
    Public InvoiceNo As String                  'if invoice

#Region "Sales Invoice using"

    Public Sub clearData()
        ' Only the customer rows are cleared; loadSLAddr replaces the table anyway.
        dtCadr.Clear()
    End Sub
    ''' <summary>
    ''' Worked out on each read: a new view of dtBadr sorted by AddressType finds the Accounts row
    ''' and returns its table index, or shows a message and returns -1.
    ''' </summary>
    Public ReadOnly Property cmpAcc() As Integer
        Get
            Dim dv As New DataView(Me.dtBadr)
            dv.Sort = "AddressType"

            Dim cinvoice As Integer = dv.Find("Accounts")
            If cinvoice = -1 Then
                System.Windows.MessageBox.Show("Company accounts address not defined.")
                Return -1
            End If
            Return Me.dtBadr.Rows.IndexOf(dv(cinvoice).Row)
        End Get
    End Property
    Public Function loadCmpAddr(ByVal UserID As Integer, ByVal UserS As String) As Boolean
        ' Company addresses load only once; a non-empty dtBadr is kept as it is, so a second call
        ' neither reloads nor adds the labels again.
        If dtBadr.Rows.Count = 0 Then
            Dim addresses As New Addresses
            dtBadr = addresses.loadAddress(My.Settings.AccountID, 1, UserID, UserS).Copy()

            Dim i As Integer
            For i = 0 To dtBadr.Rows.Count - 1
                ' Columns 6, 7, 8 and 9 get tel, email, fax and contact labels for display; the >
                ' "" test skips empty strings so blank fields stay blank.
                If dtBadr.Rows(i).Item(6) > "" Then dtBadr.Rows(i).Item(6) = "tel: " + dtBadr.Rows(i).Item(6)
                If dtBadr.Rows(i).Item(8) > "" Then dtBadr.Rows(i).Item(8) = "fax: " + dtBadr.Rows(i).Item(8)
                If dtBadr.Rows(i).Item(7) > "" Then dtBadr.Rows(i).Item(7) = "email: " + dtBadr.Rows(i).Item(7)
                If dtBadr.Rows(i).Item(9) > "" Then dtBadr.Rows(i).Item(9) = "contact: " + dtBadr.Rows(i).Item(9)
            Next
        End If
    End Function

    ''' <summary>
    ''' Same lookup as cmpAcc, but on customer addresses: the table index of the Accounts row, or -1
    ''' after a message.
    ''' </summary>
    Public ReadOnly Property slAcc() As Integer
        Get
            'need to locate key customer address lines (customer accounts)
            Dim dv As New DataView(Me.dtCadr)
            dv.Sort = "AddressType"

            Dim cinvoice As Integer = dv.Find("Accounts")
            If cinvoice = -1 Then
                System.Windows.MessageBox.Show("Customer accounts address not defined.")
                Return -1
            End If
            Return Me.dtCadr.Rows.IndexOf(dv(cinvoice).Row)
        End Get
    End Property
    Public ReadOnly Property slPurchasing() As Integer
        Get
            'need to locate key customer address lines 
            Dim dv As New DataView(Me.dtCadr)
            dv.Sort = "AddressType"

            Dim suppPurchasing As Integer = dv.Find("Purchasing")
            If suppPurchasing = -1 Then
                MsgBox("Customer purchasing address not defined.")
                Return -1
            End If
            Return Me.dtCadr.Rows.IndexOf(dv(suppPurchasing).Row)
        End Get
    End Property
    ''' <summary>
    ''' Default property, so an instance can be indexed directly by AddressID. With 3 rows and a
    ''' match at row 1 it returns 1; with no match the loop leaves i at 3, which becomes -1.
    ''' </summary>
    Default Public ReadOnly Property slDel(ByVal AddressID As Integer) As Integer
        Get
            'delivery address must exist
            Dim i As Integer
            For i = 0 To dtCadr.Rows.Count - 1
                If dtCadr.Rows(i).Item("AddressID") = AddressID Then
                    Exit For
                End If
            Next
            If i = dtCadr.Rows.Count Then
                System.Windows.MessageBox.Show("Customer delivery address not defined.")
                Return -1
            End If
            Return i
        End Get
    End Property
    Public Function loadSLAddr(ByVal CustomerID As Integer, ByVal UserID As Integer, ByVal UserS As String) As Boolean
        ' Unlike loadCmpAddr, this always reloads and labels again, so each load labels its fresh
        ' rows once.
        dtCadr.Clear()
        Dim addresses As New Addresses
        dtCadr = addresses.loadAddress(CustomerID, 3, UserID, UserS).Copy()
        Dim i As Integer
        For i = 0 To dtCadr.Rows.Count - 1
            If dtCadr.Rows(i).Item(6) > "" Then dtCadr.Rows(i).Item(6) = "tel: " + dtCadr.Rows(i).Item(6)
            If dtCadr.Rows(i).Item(8) > "" Then dtCadr.Rows(i).Item(8) = "fax: " + dtCadr.Rows(i).Item(8)
            If dtCadr.Rows(i).Item(7) > "" Then dtCadr.Rows(i).Item(7) = "email: " + dtCadr.Rows(i).Item(7)
            If dtCadr.Rows(i).Item(9) > "" Then dtCadr.Rows(i).Item(9) = "contact: " + dtCadr.Rows(i).Item(9)

        Next
    End Function


#End Region

End Class
