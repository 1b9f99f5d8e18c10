' Edits the attributes of an existing customer account, or creates a new account, in a WPF dialog
' that also uses Windows Forms cursors, message boxes and a tax-code picker. When Page_Loaded
' runs, detailsSectionLoad fills the type, status and region combos from dsDetails, fetched over
' remoting. It then calls loadoeAttributes to fill the ship-method combo from a separate cached
' dataset. getAddTaxes then builds dtAddCodes, whose rows must stay aligned with cmbTaxCode items
' index for index. The Update button sends a one-row table through updateRecordDB, and the Save
' button validates the same fields and creates an account through newRecordDB. The public fields
' and UserS are read during loading, so they have to be set before the window loads.
Imports SharedFunctions
Partial Public Class cu_admin_attribute_dlg_win
    ''' <summary>
    ''' Row i backs cmbTaxCode item i. Row 0 is the account's main tax code when it was found, and
    ''' the later rows are the additional codes returned by the server.
    ''' </summary>
    Private dtAddCodes As New DataTable
    ''' <summary>
    ''' Tables are read by position: 0 holds types, 1 statuses, 2 regions and 4 tax codes. If the
    ''' caller assigns a dataset that already has tables, attributesDB skips the server call.
    ''' </summary>
    Public dsDetails As New DataSet
    ''' <summary>
    ''' Passed with My.Settings.UserID to every remote call in this class.
    ''' </summary>
    Private m_UserS As String
    Private dtTax As New DataTable
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"

    Public AccountName As String
    Public AccountID As Integer
    Public AccountIDNew As Integer
    ''' <summary>
    ''' Display texts assigned to the combos' Text to preselect the account's current values.
    ''' </summary>
    Public strTypeID As String
    Public strRegionID As String
    Public strShipMethodID As String
    ''' <summary>
    ''' When positive, this overrides the text-based preselection of the ship method.
    ''' </summary>
    Public intShipMethodID As Integer
    Public strStatusID As String
    Public intTaxCodeID As Integer
    ''' <summary>
    ''' When non-empty, the main tax code is found by its TaxCode text instead of by intTaxCodeID.
    ''' updateDetails overwrites it with the selected code's text.
    ''' </summary>
    Public strTaxCodeID As String = ""

#Region "   Declarations"

    ''' <summary>
    ''' Table 1 holds the ship methods. The cache is filled from the server only while it has no
    ''' tables.
    ''' </summary>
    Public dsoeAttributesCache As New DataSet

#End Region

    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property

#Region "Load details"

    Sub New()
        InitializeComponent()
        ' Centres the window on the primary screen using the Windows Forms Screen class.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
    End Sub

    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ' A failure here has already been reported, so the tax codes are not loaded either.
            If Not detailsSectionLoad() Then
                Exit Sub
            End If
            getAddTaxes()
        Catch eLoad As Exception
            Dim strE As String = Me.Title & " , Error  - unable to load form  "
            ErrorMsgWrite.WriteMsg(strE, eLoad.Message, True)

        End Try
    End Sub

#End Region

#Region "   Load Details"

    Private Sub attributesDB()
        ' Returns early when the dataset was filled by an earlier call or supplied by the caller.
        If dsDetails.Tables.Count > 0 Then Exit Sub
        Dim objA As rem_gen.IadminCustomer = CType(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
        ' Copy keeps a dataset separate from the one the remote call returned.
        dsDetails = objA.Attributes(My.Settings.UserID, m_UserS).Copy
    End Sub

    Private Sub getAddTaxes()
        Try
            Dim i As Integer
            Dim objGet As New glGetData
            dtAddCodes.Clear()
            ' Replaces the table with the account's additional tax codes. The same 3 is passed to
            ' addCodesModify in the add and delete handlers.
            dtAddCodes = objGet.AdditionalTaxes(AccountID, 3, My.Settings.UserID, m_UserS).Copy

            Dim taxRow As Integer
            ' A non-empty code text takes precedence over the numeric ID.
            If strTaxCodeID > "" Then
                taxRow = strGetTaxIndex(strTaxCodeID)
            Else
                taxRow = taxCodeRowIndex(intTaxCodeID)
            End If
            ' Both lookups return -1 after showing "Tax code not defined". In that case no main
            ' code is inserted, and index 0 holds an additional code.
            If taxRow >= 0 Then
                Dim dr As DataRow
                dr = dtAddCodes.NewRow
                dr.Item("TaxCodeID") = dsDetails.Tables(4).Rows(taxRow).Item("TaxCodeID")
                dr.Item("TaxCode") = dsDetails.Tables(4).Rows(taxRow).Item("TaxCode")
                dr.Item("TaxRate") = dsDetails.Tables(4).Rows(taxRow).Item("TaxRate")
                ' Inserting at 0 keeps the main code first, which the add and delete handlers rely
                ' on when they treat index 0 differently.
                dtAddCodes.Rows.InsertAt(dr, 0)
                dtAddCodes.AcceptChanges()
            End If
            cmbTaxCode.Items.Clear()
            For i = 0 To dtAddCodes.Rows.Count - 1
                ' Builds each item text from code and rate. For example, TaxCode "GST" with rate 5
                ' gives "GST  5%", with two spaces.
                cmbTaxCode.Items.Add(dtAddCodes.Rows(i).Item("TaxCode") + "  " + dtAddCodes.Rows(i).Item("TaxRate").ToString + "%")

            Next
            If cmbTaxCode.Items.Count > 0 Then
                cmbTaxCode.SelectedIndex = 0
            End If
        Catch eSupp As Exception
            Dim strE As String = Title & ",  Error - unable to load tax codes "
            ErrorMsgWrite.WriteMsg(strE, eSupp.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Scans table 4 in order and returns the first row whose TaxCodeID equals the argument. If
    ''' nothing matches, or the scan throws, it shows a message and returns -1.
    ''' </summary>
    Private Function taxCodeRowIndex(ByVal taxCodeID As Integer) As Integer
        Try
            Dim taxRow As Integer
            For taxRow = 0 To dsDetails.Tables(4).Rows.Count - 1

                If dsDetails.Tables(4).Rows(taxRow).Item("TaxCodeID") = taxCodeID Then
                    Return taxRow
                End If
            Next
        Catch eS As Exception
            Dim strE As String = Title & " , Error  - unable get tax code"
            ErrorMsgWrite.WriteMsg(strE, eS.Message, True)

        End Try
        ' Reached both when no row matched and after a logged exception, so an exception produces
        ' two messages.
        MessageBox.Show("Tax code not defined", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return -1

    End Function
    ''' <summary>
    ''' Like taxCodeRowIndex, but it matches on the TaxCode text instead of the ID.
    ''' </summary>
    Private Function strGetTaxIndex(ByVal strTaxCodeID As String) As Integer
        ' The parameter shadows the strTaxCodeID field, so the loop compares against the argument.
        ' The first row whose TaxCode text matches wins.
        Try
            Dim taxRow As Integer
            For taxRow = 0 To dsDetails.Tables(4).Rows.Count - 1

                If dsDetails.Tables(4).Rows(taxRow).Item("TaxCode") = strTaxCodeID Then
                    Return taxRow
                End If
            Next
        Catch eS As Exception
            Dim strE As String = Title & " , Error  - unable get tax code"
            ErrorMsgWrite.WriteMsg(strE, eS.Message, True)

        End Try
        MessageBox.Show("Tax code not defined", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return -1

    End Function
    ''' <summary>
    ''' Returns False only when an exception escapes its own body. loadoeAttributes catches its own
    ''' errors, so a ship-method failure still returns True.
    ''' </summary>
    Private Function detailsSectionLoad() As Boolean
        Try
            attributesDB()
            ' The value paths make SelectedValue yield the IDs that updateDetails and newRecordDB
            ' send.
            cmbType.SelectedValuePath = "CustomerTypeID"
            cmbType.DisplayMemberPath = "CustomerType"
            cmbType.ItemsSource = dsDetails.Tables(0).DefaultView
            ' Preselection depends on the text matching an item's display text. With no match,
            ' SelectedIndex stays -1 and validation later flags the combo.
            cmbType.Text = strTypeID

            cmbStatus.SelectedValuePath = "CustomerStatusID"
            cmbStatus.DisplayMemberPath = "CustomerStatus"
            cmbStatus.ItemsSource = dsDetails.Tables(1).DefaultView
            cmbStatus.Text = strStatusID

            cmbRegion.SelectedValuePath = "RegionID"
            cmbRegion.DisplayMemberPath = "Region"
            cmbRegion.ItemsSource = dsDetails.Tables(2).DefaultView
            cmbRegion.Text = strRegionID

            loadoeAttributes()

        Catch detE As Exception
            Dim strE As String = Title & " , Error  - unable to load customer attributes "
            ErrorMsgWrite.WriteMsg(strE, detE.Message, True)

            Return False
        End Try
        Return True
    End Function

#End Region

#Region "   Handled"

    ''' <summary>
    ''' SelectionChanged bubbles, so these handlers mark it handled and stop it reaching parent
    ''' elements.
    ''' </summary>
    Private Sub cmbType_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub cmbStatus_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub cmbRegion_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub cmbCurrency_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub cmbTaxCode_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub cmbDefaultShipMethod_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub


    Private Sub cmbAddCodes_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

#End Region

#Region "   oe Attributes Load"

    Private Sub oeAttributesDB()

        ' Fetched at most once per dialog, unless a caller filled the cache first.
        If dsoeAttributesCache.Tables.Count > 0 Then Exit Sub
        Dim objOEAGet As rem_gen.Iadministration = CType(Activator.GetObject(GetType(rem_gen.Iadministration), locationURI), rem_gen.Iadministration)
        dsoeAttributesCache = objOEAGet.oeAttributesload(My.Settings.UserID, m_UserS).Copy

    End Sub
    Private Sub loadoeAttributes()
        Try
            oeAttributesDB()

            cmbDefaultShipMethod.SelectedValuePath = "ShipMethodID"
            cmbDefaultShipMethod.DisplayMemberPath = "ShipMethod"
            cmbDefaultShipMethod.ItemsSource = dsoeAttributesCache.Tables(1).DefaultView
            ' The text is applied first, and a positive intShipMethodID then overrides it by ID.
            cmbDefaultShipMethod.Text = strShipMethodID
            If intShipMethodID > 0 Then
                cmbDefaultShipMethod.SelectedValue = intShipMethodID
            End If

        Catch eAtt As Exception
            Dim strE As String = Title & " , Error  - unable load oe attributes "
            ErrorMsgWrite.WriteMsg(strE, eAtt.Message, True)

        End Try
    End Sub
#End Region

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Setting DialogResult closes a window that was opened with ShowDialog.
        Me.DialogResult = True
    End Sub
    Private Sub btnUpdateDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call updateDetails(True)
    End Sub
    ''' <summary>
    ''' close is False when the tax add and delete handlers persist a main-code change without
    ''' closing the dialog. Fields are reset to white and then re-checked, and nothing is sent
    ''' unless every check passes.
    ''' </summary>
    Private Sub updateDetails(ByVal close As Boolean)
        txtCreditLimit.Background = System.Windows.Media.Brushes.White
        cmbType.Background = System.Windows.Media.Brushes.White
        cmbStatus.Background = System.Windows.Media.Brushes.White
        cmbRegion.Background = System.Windows.Media.Brushes.White
        cmbDefaultShipMethod.Background = System.Windows.Media.Brushes.White
        cmbTaxCode.Background = System.Windows.Media.Brushes.White
        txtDiscount.Background = System.Windows.Media.Brushes.White
        ' Any failed check sets this to 1, so all invalid fields are highlighted in one pass.
        Dim init = 0
        ' Whitespace is stripped from the credit limit before checking, but the discount is
        ' checked as typed.
        If Not (verifyDecimal.valid(StripWhiteSpace.stripped(txtCreditLimit.Text))) Then
            txtCreditLimit.ToolTip = " Credit limit must be in a ##.00 format."
            txtCreditLimit.Background = System.Windows.Media.Brushes.Yellow
            init = 1
        End If
        If Not (verifyDecimalPercentage.valid((txtDiscount.Text))) Then
            txtDiscount.ToolTip = " Percentage must be in a ##.00 format."
            txtDiscount.Background = System.Windows.Media.Brushes.Yellow
            init = 1
        End If
        If cmbType.SelectedIndex < 0 Then
            cmbType.ToolTip = "Type must be selected."
            cmbType.Background = System.Windows.Media.Brushes.Yellow
            init = 1
        End If
        If cmbTaxCode.SelectedIndex < 0 Then
            cmbTaxCode.ToolTip = "Tax code must be selected."
            cmbTaxCode.Background = System.Windows.Media.Brushes.Yellow
            init = 1
        End If
        If init = 0 Then
            ' Reads the code text from the row aligned with the selected item. This runs only when
            ' the earlier checks passed, which guarantees a non-negative index, although the
            ' checks below may still fail afterwards.
            strTaxCodeID = dtAddCodes.Rows(cmbTaxCode.SelectedIndex).Item("TaxCode")
        End If

        If cmbStatus.SelectedIndex < 0 Then
            cmbStatus.ToolTip = "Status must be selected."
            cmbStatus.Background = System.Windows.Media.Brushes.Yellow
            init = 1
        End If
        If cmbRegion.SelectedIndex < 0 Then
            cmbRegion.ToolTip = "Region must be selected."
            cmbRegion.Background = System.Windows.Media.Brushes.Yellow
            init = 1
        End If
        If cmbDefaultShipMethod.SelectedIndex < 0 Then
            cmbDefaultShipMethod.ToolTip = "Ship method must be selected."
            cmbDefaultShipMethod.Background = System.Windows.Media.Brushes.Yellow
            init = 1
        End If
        If init = 0 Then
            Try
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                Dim dt As New DataTable

                ' The table carries a single row, so the unique constraint on AccountName cannot
                ' be violated here.
                dt.Columns.Add("AccountName", System.Type.GetType("System.String")).Unique = True
                dt.Columns.Add("CustomerTypeID", System.Type.GetType("System.Int32"))
                ' The credit limit and discount go to the server as raw text, not as numbers.
                dt.Columns.Add("CreditLimit", System.Type.GetType("System.String"))
                dt.Columns.Add("CustomerStatusID", System.Type.GetType("System.Int32"))
                dt.Columns.Add("RegionID", System.Type.GetType("System.Int32"))
                dt.Columns.Add("ShipMethodID", System.Type.GetType("System.Int32"))
                dt.Columns.Add("TaxCodeID", System.Type.GetType("System.Int32"))
                dt.Columns.Add("CustVatNo", System.Type.GetType("System.String"))
                dt.Columns.Add("Discount", System.Type.GetType("System.String"))

                Dim dr As DataRow
                dr = dt.NewRow

                dr.Item("AccountName") = AccountName
                dr.Item("CustomerTypeID") = cmbType.SelectedValue
                dr.Item("CreditLimit") = txtCreditLimit.Text
                dr.Item("CustomerStatusID") = cmbStatus.SelectedValue
                dr.Item("RegionID") = cmbRegion.SelectedValue
                dr.Item("ShipMethodID") = cmbDefaultShipMethod.SelectedValue
                ' The tax code comes from intTaxCodeID, not from the combo selection, which only
                ' updates strTaxCodeID.
                dr.Item("TaxCodeID") = intTaxCodeID
                dr.Item("CustVatNo") = txtTaxNo.Text
                dr.Item("Discount") = txtDiscount.Text
                dt.Rows.Add(dr)
                dt.AcceptChanges()

                ' updateRecordDB either returns True or throws, and a throw is caught below,
                ' leaving the dialog open.
                If Not updateRecordDB(dt, AccountID) Then Exit Sub
                If close Then Me.DialogResult = True

            Catch eSet As Exception
                Dim strE As String = Title & " , Error  - unable to update Customer Details "
                ErrorMsgWrite.WriteMsg(strE, eSet.Message, True)

            End Try

        End If
    End Sub
    Private Sub btnAddTaxes_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Using disposes the Windows Forms dialog when the handler exits, including through Exit
        ' Sub.
        Using objTax As New frmAddTaxesDLG
        ' The picker receives the same DataTable object that holds the account's tax codes.
        objTax.dtTaxes = dsDetails.Tables(4)
        objTax.Text = "Add Tax Codes"
        objTax.ToolStripSeparator2.Visible = False
        objTax.lblTaxCharged.Visible = False
        objTax.txtTaxCharged.Visible = False
        objTax.ShowDialog()

        ' Only an OK result with no Cancel flag and a non-zero TaxCodeID adds anything.
        If objTax.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If objTax.Cancel Then
                Exit Sub
            End If

            If objTax.TaxCodeID = 0 Then
                Exit Sub
            End If

            Dim dr As DataRow
            dr = dtAddCodes.NewRow
            dr.Item("TaxCodeID") = objTax.TaxCodeID
            dr.Item("TaxCode") = objTax.TaxCode
            dr.Item("TaxRate") = objTax.TaxRate
            ' Appending puts the new code at the last index, which lets the rollback below remove
            ' the last row and item.
            dtAddCodes.Rows.Add(dr)
            dtAddCodes.AcceptChanges()

            cmbTaxCode.Items.Add((objTax.TaxCode) + "  " + objTax.TaxRate.ToString + "%")
            cmbTaxCode.SelectedIndex = 0
            ' More than one item means the list already had entries, so the code is saved as an
            ' additional code. A lone item becomes the main code instead. For example, adding ID 7
            ' to an empty list sets intTaxCodeID to 7 and saves it through updateDetails(False).
            If cmbTaxCode.Items.Count > 1 Then
                If Not addTaxes(AccountID, objTax.TaxCodeID) Then
                    ' If the server call failed, the row and the item are removed again to keep
                    ' them aligned.
                    dtAddCodes.Rows.RemoveAt(dtAddCodes.Rows.Count - 1)
                    cmbTaxCode.Items.RemoveAt(cmbTaxCode.Items.Count - 1)
                End If
            Else
                intTaxCodeID = objTax.TaxCodeID
                updateDetails(False)
            End If
            cmbTaxCode.SelectedIndex = 0

        End If
        End Using
    End Sub

    ''' <summary>
    ''' Returns False only when the remote call throws. This call passes 0 in the fourth argument,
    ''' where the delete handler passes 1.
    ''' </summary>
    Private Function addTaxes(ByVal AccountID As Integer, ByVal CodeID As Integer) As Boolean
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim tranSet As rem_gen.Isj = CType(Activator.GetObject(GetType(rem_gen.Isj), locationURI), rem_gen.Isj)
            tranSet.addCodesModify(3, AccountID, CodeID, 0, My.Settings.UserID, m_UserS)
        Catch ex As Exception
            Dim strE As String = Title & " ,  Error - unable to add codes "
            ErrorMsgWrite.WriteMsg(strE, ex.Message, True)
            Return False
        End Try
        Return True

    End Function

    Private Sub btnDeleteAddTaxes_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim answer As String
        answer = MsgBox("Delete Tax Code?", MsgBoxStyle.OkCancel, Title)

        ' Any answer other than OK cancels.
        If answer <> MsgBoxResult.Ok Then
            Exit Sub
        End If
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' Nothing is selected, so there is nothing to delete, even though confirmation was
            ' already asked.
            If cmbTaxCode.SelectedIndex < 0 Then
                Exit Sub
            End If
            ' An additional code is removed on the server and then locally. The main code at index
            ' 0 is only cleared locally and then saved with intTaxCodeID set to 0.
            If cmbTaxCode.SelectedIndex > 0 Then
                Dim tranSet As rem_gen.Isj = CType(Activator.GetObject(GetType(rem_gen.Isj), locationURI), rem_gen.Isj)
                tranSet.addCodesModify(3, AccountID, dtAddCodes.Rows(cmbTaxCode.SelectedIndex).Item("TaxCodeID"), 1, My.Settings.UserID, m_UserS)
                ' Delete followed by AcceptChanges removes the row, so the table shifts exactly
                ' like the item list.
                dtAddCodes.Rows(cmbTaxCode.SelectedIndex).Delete()
                dtAddCodes.AcceptChanges()
                ' SelectedIndex still points at the removed position here, because the item is
                ' removed after the row.
                cmbTaxCode.Items.RemoveAt(cmbTaxCode.SelectedIndex)
                cmbTaxCode.SelectedIndex = 0
            Else
                cmbTaxCode.Text = ""
                intTaxCodeID = 0
                cmbTaxCode.Items.RemoveAt(0)
                dtAddCodes.Rows(0).Delete()
                dtAddCodes.AcceptChanges()
                If cmbTaxCode.Items.Count > 0 Then cmbTaxCode.SelectedIndex = 0
                ' If no items remain, the tax code check fails and nothing is sent.
                updateDetails(False)

            End If
        Catch ex As Exception
            Dim strE As String = Title & " ,  Error - unable to add codes "
            ErrorMsgWrite.WriteMsg(strE, ex.Message, True)
        End Try
    End Sub

#Region "   Update Account Name"
    ''' <summary>
    ''' A name counts as available when no row comes back, or when the first row returned belongs to
    ''' this account.
    ''' </summary>
    Private Function verifyAccNameDB(ByVal accountID As Integer) As Boolean

        Dim objA As rem_gen.IadminCustomer = CType(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
        Dim dtQuery As New DataTable
        dtQuery = objA.verifyAccountName(txtNewCustomerName.Text, My.Settings.UserID, m_UserS).Copy

        If dtQuery.Rows.Count > 0 AndAlso dtQuery.Rows(0).Item("AccountID") <> accountID Then
            MessageBox.Show("Customer Name exists. ", Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Return True

    End Function
    ''' <summary>
    ''' Wraps a copy of the table and the account ID in a parameter object. It always returns True,
    ''' so a failure can only surface as an exception.
    ''' </summary>
    Private Function updateRecordDB(ByVal dt As DataTable, ByVal id As Integer) As Boolean
        Dim objA As rem_gen.IadminCustomer = CType(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
        Dim dtPar As New rem_gen.dtDSParameters

        dtPar.GeneralPurpose = dt.Copy
        dtPar.AccountID = id
        objA.updateDetails(dtPar, My.Settings.UserID, m_UserS)
        Return True
    End Function

    ''' <summary>
    ''' Any returned row means the name is already taken.
    ''' </summary>
    Private Function verifyAccNameNewDB(ByVal str As String) As Boolean
        Dim objA As rem_gen.IadminCustomer = CType(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
        Dim dtQuery As New DataTable
        dtQuery = objA.verifyAccountName(str, My.Settings.UserID, m_UserS).Copy

        If dtQuery.Rows.Count > 0 Then
            Return False
        End If
        Return True

    End Function
#End Region

#Region "   Add Account"

    ''' <summary>
    ''' Checks the name in order: not empty, different from the current name, not used on the
    ''' server. The field checks then match updateDetails before the account is created.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' sets values for a new customer
        If txtNewCustomerName.Text = "" Then
            MessageBox.Show("Enter customer name. ", "New customer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' The comparison ignores case, so "Acme" against "ACME" returns 0 and is rejected.
        If String.Compare(txtNewCustomerName.Text, AccountName, True) = 0 Then
            MessageBox.Show("Name exists. ", "New customer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Try
        If Not verifyAccNameNewDB(txtNewCustomerName.Text) Then
            MessageBox.Show("Name exists. ", "New customer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to verify account name  ", ex.Message, True)
            Exit Sub
        End Try
        txtCreditLimit.Background = System.Windows.Media.Brushes.White
        cmbType.Background = System.Windows.Media.Brushes.White
        cmbStatus.Background = System.Windows.Media.Brushes.White
        cmbRegion.Background = System.Windows.Media.Brushes.White
        cmbDefaultShipMethod.Background = System.Windows.Media.Brushes.White
        cmbTaxCode.Background = System.Windows.Media.Brushes.White
        txtDiscount.Background = System.Windows.Media.Brushes.White

        Dim init = 0
        If Not (verifyDecimal.valid(StripWhiteSpace.stripped(txtCreditLimit.Text))) Then
            txtCreditLimit.ToolTip = " Credit limit must be in a ##.00 format."
            txtCreditLimit.Background = System.Windows.Media.Brushes.Yellow
            init = 1
        End If
        If Not (verifyDecimalPercentage.valid((txtDiscount.Text))) Then
            txtDiscount.ToolTip = " Percentage must be in a ##.00 format."
            txtDiscount.Background = System.Windows.Media.Brushes.Yellow
            init = 1
        End If
        If cmbType.SelectedIndex < 0 Then
            cmbType.ToolTip = "Type must be selected."
            cmbType.Background = System.Windows.Media.Brushes.Yellow
            init = 1
        End If
        If cmbTaxCode.SelectedIndex < 0 Then
            cmbTaxCode.ToolTip = "Tax code must be selected."
            cmbTaxCode.Background = System.Windows.Media.Brushes.Yellow
            init = 1
        End If
        If cmbStatus.SelectedIndex < 0 Then
            cmbStatus.ToolTip = "Status must be selected."
            cmbStatus.Background = System.Windows.Media.Brushes.Yellow
            init = 1
        End If
        If cmbRegion.SelectedIndex < 0 Then
            cmbRegion.ToolTip = "Region must be selected."
            cmbRegion.Background = System.Windows.Media.Brushes.Yellow
            init = 1
        End If
        If cmbDefaultShipMethod.SelectedIndex < 0 Then
            cmbDefaultShipMethod.ToolTip = "Supplier ship method must be selected."
            cmbDefaultShipMethod.Background = System.Windows.Media.Brushes.Yellow
            init = 1
        End If
        If init = 0 Then
            Try
                ' The caller reads AccountIDNew after the dialog closes.
                AccountIDNew = newRecordDB()

                Me.DialogResult = True
            Catch eSet As Exception
                Dim strE As String = Title & " , Error  - unable to create new Account No  "
                ErrorMsgWrite.WriteMsg(strE, eSet.Message, True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Maps the form onto generic fields: strEntity is the name, EntityType the type, intEntity the
    ''' status, intEntity2 the region, intEntity3 the ship method and intEntity4 the tax code. The
    ''' discount and VAT number are not sent.
    ''' </summary>
    Private Function newRecordDB() As Integer
        Dim objInsert As rem_gen.IadminCustomer = CType(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
        Dim dtr As New rem_gen.glExtTransactionsdata
        dtr.strEntity = txtNewCustomerName.Text
        dtr.EntityType = cmbType.SelectedValue
        dtr.CurrencyID = My.Settings.CurrencyID
        dtr.intEntity = cmbStatus.SelectedValue
        dtr.intEntity2 = cmbRegion.SelectedValue
        dtr.intEntity3 = cmbDefaultShipMethod.SelectedValue
        dtr.intEntity4 = intTaxCodeID

        ' The credit limit goes in decVAT, converted from the raw text with the current culture. A
        ' conversion failure is caught by btnSave_Click.
        dtr.decVAT = CDec((txtCreditLimit.Text))
        ' Returns only the AccountID of the record that the server created.
        Return objInsert.insertRecordSL(dtr, My.Settings.UserID, m_UserS).AccountID
    End Function

#End Region

End Class
