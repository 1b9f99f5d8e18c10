Imports SharedFunctions

''' <summary>
''' Address editor for one customer or supplier account. The caller sets AccountID, AccountName,
''' EntityType (the address source: 2 suppliers, 3 customers) and may hand over its own copy of the
''' account's addresses in dtAddresses with pos as the row to show first; without rows the
''' addresses are loaded from the server. Save, New and Delete go to the server at once through
''' Addresses, and Updated tells the caller to reload its own list.
''' The address rows keep the order the server returns and the update reads: the type name, line 1,
''' line 2, line 3, post code, country, tel no, e-mail, fax no, contact, then AddressTypeID and
''' AddressID.
''' </summary>
Public Class frmAdrDetailsDLG

    Public AccountID As Integer
    Public AccountName As String = ""
    Public EntityType As Integer
    Public dtAddresses As New DataTable
    Public pos As Integer
    Public Updated As Boolean = False

    Private m_UserID As Integer
    Private m_UserS As String
    Private dtTypes As New DataTable
    ''' <summary>
    ''' True while the fields hold a new address that Save inserts; False while they show row pos.
    ''' </summary>
    Private newAddress As Boolean = False

    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    Public WriteOnly Property UserID() As Integer
        Set(ByVal value As Integer)
            m_UserID = value
        End Set
    End Property

    Private Sub frmAdrDetailsDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        Me.Text = "Addresses: " & AccountName
        lblAccount.Text = AccountID.ToString & "   " & AccountName
        If dtAddresses.Rows.Count = 0 Then loadAddresses()
        If pos < 0 Or pos > dtAddresses.Rows.Count - 1 Then pos = 0
        showAddress()
        toolTips()
    End Sub

    Private Sub toolTips()
        Dim toolTip1 As New ToolTip()
        toolTip1.ShowAlways = True
        toolTip1.AutoPopDelay = 5000
        toolTip1.InitialDelay = 500
        toolTip1.SetToolTip(btnPrevious, "Previous")
        toolTip1.SetToolTip(btnNext, "Next")
        toolTip1.SetToolTip(btnAddNewItem, "Add")
        toolTip1.SetToolTip(btnUpdate, "Update")
        toolTip1.SetToolTip(btnDelete, "Delete")
        toolTip1.SetToolTip(cmdOK, "OK")
        toolTip1.SetToolTip(cmdCancel, "Cancel")
    End Sub

    ''' <summary>
    ''' The type list is needed only to choose the type of a new address; a shown address carries its
    ''' own type name.
    ''' </summary>
    Private Sub loadTypes()
        If dtTypes.Rows.Count > 0 Then Exit Sub
        Try
            Dim adr As New Addresses
            dtTypes = adr.loadAddressTypes(m_UserID, m_UserS).Copy
            cmbAddressType.DisplayMember = "AddressType"
            cmbAddressType.ValueMember = "AddressTypeID"
            cmbAddressType.DataSource = dtTypes
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Text & " , Error  - unable to load address types ", ex.Message, True)
        End Try
    End Sub

    Private Sub loadAddresses()
        Try
            Dim adr As New Addresses
            dtAddresses = adr.loadAddress(AccountID, EntityType, m_UserID, m_UserS).Copy
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Text & " , Error  - unable to load addresses ", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Shows row pos, or empty fields when the account has no address yet. The type can only be
    ''' chosen for a new address, as the server's update keeps the type, so the combo shows the row's
    ''' type name.
    ''' </summary>
    Private Sub showAddress()
        newAddress = False
        ErrorProvider1.Clear()
        If dtAddresses.Rows.Count = 0 Then
            clearFields()
            lblRecords.Text = "No addresses"
            btnDelete.Enabled = False
            btnUpdate.Enabled = False
            Exit Sub
        End If
        btnDelete.Enabled = True
        btnUpdate.Enabled = True
        Dim row As DataRow = dtAddresses.Rows(pos)
        cmbAddressType.SelectedIndex = -1
        cmbAddressType.Text = row.Item(0).ToString
        cmbAddressType.Enabled = False
        txtLine1.Text = row.Item(1).ToString
        txtLine2.Text = row.Item(2).ToString
        txtLine3.Text = row.Item(3).ToString
        txtPostCode.Text = row.Item(4).ToString
        txtCountry.Text = row.Item(5).ToString
        txtTelNo.Text = row.Item(6).ToString
        txteMail.Text = row.Item(7).ToString
        txtFaxNo.Text = row.Item(8).ToString
        txtContact.Text = row.Item(9).ToString
        lblRecords.Text = "Address " & (pos + 1).ToString & " of " & dtAddresses.Rows.Count.ToString
    End Sub

    Private Sub clearFields()
        txtLine1.Clear()
        txtLine2.Clear()
        txtLine3.Clear()
        txtPostCode.Clear()
        txtCountry.Clear()
        txtTelNo.Clear()
        txteMail.Clear()
        txtFaxNo.Clear()
        txtContact.Clear()
    End Sub

    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevious.Click
        If pos > 0 Then pos -= 1
        showAddress()
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        If pos < dtAddresses.Rows.Count - 1 Then pos += 1
        showAddress()
    End Sub

    Private Sub btnAddNewItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewItem.Click
        ErrorProvider1.Clear()
        clearFields()
        newAddress = True
        loadTypes()
        cmbAddressType.Enabled = True
        If cmbAddressType.Items.Count > 0 Then cmbAddressType.SelectedIndex = 0
        btnUpdate.Enabled = True
        btnDelete.Enabled = False
        ' Previous or Next leaves the new address unsaved and shows row pos again.
        lblRecords.Text = "New address"
        txtLine1.Focus()
    End Sub

    ''' <summary>
    ''' Line 1 is required and an e-mail, when given, must be valid; a failed check marks the field
    ''' and sends nothing.
    ''' </summary>
    Private Function verifyAddress() As Boolean
        ErrorProvider1.Clear()
        Dim b As Boolean = True
        If txtLine1.Text.Trim = "" Then
            ErrorProvider1.SetError(txtLine1, "Enter the first address line")
            b = False
        End If
        If txteMail.Text <> "" AndAlso Not EMail.valid(txteMail.Text) Then
            ErrorProvider1.SetError(txteMail, "Enter a valid e-mail address")
            b = False
        End If
        If newAddress And cmbAddressType.SelectedIndex < 0 Then
            ErrorProvider1.SetError(cmbAddressType, "Select an address type")
            b = False
        End If
        Return b
    End Function

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        If Not verifyAddress() Then Exit Sub
        Cursor.Current = Cursors.WaitCursor
        Dim adr As New Addresses
        If newAddress Then
            Dim newID As Integer = adr.insertAddressDetails(EntityType, AccountID, CInt(cmbAddressType.SelectedValue), txtLine1.Text, txtLine2.Text, txtLine3.Text, txtPostCode.Text, txtCountry.Text, txtTelNo.Text, txteMail.Text, txtFaxNo.Text, txtContact.Text, m_UserID, m_UserS)
            ' insertAddressDetails returns 0 after it has shown the error.
            If newID = 0 Then Exit Sub
            Updated = True
            loadAddresses()
            pos = dtAddresses.Rows.Count - 1
            For i As Integer = 0 To dtAddresses.Rows.Count - 1
                If dtAddresses.Rows(i)("AddressID") = newID Then pos = i
            Next
            If pos < 0 Then pos = 0
            showAddress()
            Exit Sub
        End If
        Dim row As DataRow = dtAddresses.Rows(pos)
        row.Item(1) = txtLine1.Text
        row.Item(2) = txtLine2.Text
        row.Item(3) = txtLine3.Text
        row.Item(4) = txtPostCode.Text
        row.Item(5) = txtCountry.Text
        row.Item(6) = txtTelNo.Text
        row.Item(7) = txteMail.Text
        row.Item(8) = txtFaxNo.Text
        row.Item(9) = txtContact.Text
        ' The server reads the first row: AddressID by name, the nine fields by position.
        Dim dtDetails As DataTable = dtAddresses.Clone
        dtDetails.ImportRow(row)
        If adr.updateAddressDetails(dtDetails, m_UserID, m_UserS) Then
            dtAddresses.AcceptChanges()
            Updated = True
        Else
            dtAddresses.RejectChanges()
            showAddress()
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If dtAddresses.Rows.Count = 0 Then Exit Sub
        If MessageBox.Show("Delete this address?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Exit Sub
        Dim adr As New Addresses
        If adr.AddressDelete(CInt(dtAddresses.Rows(pos)("AddressID")), m_UserID, m_UserS) = False Then Exit Sub
        Updated = True
        dtAddresses.Rows.RemoveAt(pos)
        If pos > dtAddresses.Rows.Count - 1 Then pos = dtAddresses.Rows.Count - 1
        If pos < 0 Then pos = 0
        showAddress()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

End Class
