' Lets the user view, edit, add, and delete the supplier purchase-price contracts of one account,
' and import a batch of them from CSV or an Excel sheet. Every remote call goes through interfaces
' fetched with Activator.GetObject at locationURI. dtRecords is the shared state: it is loaded at
' Load unless the caller filled it first, shown in the grid, and read into the edit fields by
' setContractTextPosition at the position of bmbSelectContract. After each successful remote
' update, insert, or delete it is patched in place, and during an import it is emptied and
' refilled with rows that are then checked. The edit handlers use DialogResult as a pass flag: it
' is set to OK, dropped to None by any failed check, and reset to None at the end so the dialog
' stays open.
Imports rem_gen
Imports System.Text.RegularExpressions
Imports SharedFunctions
Imports pmsPrintFunctions




Public Class frmsuContractsDLG
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Public so a caller can fill it before showing the form; Load then skips the remote fetch.
    ''' Import paths clear it and reuse its schema for the imported rows.
    ''' </summary>
    Public dtRecords As New DataTable
    Private m_UserID As Integer
    ''' <summary>
    ''' Column list for the import templates, filled by templateSchema; the template handlers skip
    ''' any column whose mapping is Hidden.
    ''' </summary>
    Private dtTemplate As New DataTable()
    Private m_UserS As String 'for server authentication
    Private m_AccountID As Integer  ' used to pass the account id into the dataset parameters
    ''' <summary>
    ''' Item chosen for a pending new contract. An empty string means none is pending, and a
    ''' successful insert resets it to empty.
    ''' </summary>
    Public m_ItemNumber As String = ""
    Public m_ItemDesc As String     'used to pass description of new item when adding contract
    Public m_Unit As Integer        'used to pass unit of new item when adding contract
    ''' <summary>
    ''' Filled only by loadUserPer; the edit and delete handlers ask it for permission before doing
    ''' anything.
    ''' </summary>
    Private Per As New Permissions
    Private locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" +
My.Settings.ConnectPort.ToString + "/SrvMgr"
    ''' <summary>
    ''' Initial row position that Load applies to bmbSelectContract.
    ''' </summary>
    Public pos As Integer = 0
    ''' <summary>
    ''' Item number of the row last shown in the edit fields, or of the item just inserted as a new
    ''' contract.
    ''' </summary>
    Public currentItem As String = ""
    ''' <summary>
    ''' Appended to the unit price label at Load, so it must be set before the form is shown.
    ''' </summary>
    Public CurrencySymbol As String

    ''' <summary>
    ''' Write-only properties: callers hand in the user id, account id and server credential before
    ''' Load, and the form alone reads the backing fields.
    ''' </summary>
    Public WriteOnly Property UserID() As Integer
        Set(ByVal Value As Integer)
            m_UserID = Value
        End Set

    End Property
    Public WriteOnly Property AccountID() As Integer
        Set(ByVal Value As Integer)
            m_AccountID = Value
        End Set

    End Property
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set

    End Property

    ''' <summary>
    ''' Order matters here. Data is loaded before the grid is bound, the table style is added before
    ''' the binding manager is taken, fields are filled before setNewItem runs, and setNewItem runs
    ''' last so its caption wins.
    ''' </summary>
    Private Sub frmSupplierAdminContractsDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres on the primary screen; for example, a 1920-pixel-wide screen and an 800-pixel
        ' form give Left = 560.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        defaultFormConfig()
        cmbContractStatus.SelectedIndex = 0


        ' A caller that filled dtRecords already avoids a second remote fetch.
        If dtRecords.Rows.Count = 0 Then
            loadContracts()
        End If

        dgCurrentContracts.DataSource = dtRecords

        ' The style is built only once. Its MappingName must equal the table's name for the grid
        ' to apply it, so the style is built after loadContracts may have replaced dtRecords.
        If dgCurrentContracts.TableStyles.Count = 0 Then
            Dim myTableStyle As New DataGridTableStyle()
            myTableStyle.MappingName = dtRecords.TableName.ToString()
            ' Create the DataGridTextBoxColumn objects.
            Dim ContractNoTextbox As New DataGridTextBoxColumn()
            ContractNoTextbox.MappingName = "ContractNo"
            ContractNoTextbox.HeaderText = "ContractNo"
            ContractNoTextbox.Width = 75
            'Add the "ContractNo" column to the DataGridTableStyle.
            myTableStyle.GridColumnStyles.Add(ContractNoTextbox)
            Dim ItemNumberTextbox As New DataGridTextBoxColumn()
            ItemNumberTextbox.MappingName = "ItemNumber"
            ItemNumberTextbox.HeaderText = "ItemNumber"
            ItemNumberTextbox.Width = 95
            'Add the "ItemNumber" column to the DataGridTableStyle.
            myTableStyle.GridColumnStyles.Add(ItemNumberTextbox)
            Dim DescriptionTextbox As New DataGridTextBoxColumn()
            DescriptionTextbox.MappingName = "Description"
            DescriptionTextbox.HeaderText = "Description"
            DescriptionTextbox.Width = 105
            'Add the "Description" column to the DataGridTableStyle.
            myTableStyle.GridColumnStyles.Add(DescriptionTextbox)

            Dim UnitPriceTextbox As New DataGridTextBoxColumn()
            ' Custom format with at least two decimals and no forced leading digit: 12.5 shows as
            ' 12.50, and 0.5 shows as .50.
            UnitPriceTextbox.Format = "####.00"
            UnitPriceTextbox.MappingName = "UnitPrice"
            UnitPriceTextbox.HeaderText = "UnitPrice"
            UnitPriceTextbox.Width = 70
            'Add the "UnitPrice" column to the DataGridTableStyle.
            myTableStyle.GridColumnStyles.Add(UnitPriceTextbox)
            Dim QtyUnitTextbox As New DataGridTextBoxColumn()
            QtyUnitTextbox.MappingName = "Unit"
            QtyUnitTextbox.HeaderText = "Unit"
            QtyUnitTextbox.Width = 35
            'Add the "Unit" column to the DataGridTableStyle.
            myTableStyle.GridColumnStyles.Add(QtyUnitTextbox)

            Dim LeadTimeTextbox As New DataGridTextBoxColumn()
            LeadTimeTextbox.MappingName = "LeadTime"
            LeadTimeTextbox.HeaderText = "LeadTime"
            LeadTimeTextbox.Width = 60
            'Add the "LeadTime" column to the DataGridTableStyle.
            myTableStyle.GridColumnStyles.Add(LeadTimeTextbox)

            Dim EffectiveFromTextbox As New DataGridTextBoxColumn()
            EffectiveFromTextbox.MappingName = "EffectiveFrom"
            EffectiveFromTextbox.HeaderText = "Effective From"

            ' Uses the current culture's short date pattern; EffectiveTill has no format, so it
            ' shows its stored value as is.
            EffectiveFromTextbox.Format = System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern
            EffectiveFromTextbox.Width = 85
            'Add the "EffectiveFrom" column to the DataGridTableStyle.
            myTableStyle.GridColumnStyles.Add(EffectiveFromTextbox)

            Dim EffectiveTillTextbox As New DataGridTextBoxColumn()
            EffectiveTillTextbox.MappingName = "EffectiveTill"
            EffectiveTillTextbox.HeaderText = "Effective Till"
            EffectiveTillTextbox.Width = 80
            'Add the "EffectiveTill" column to the DataGridTableStyle.
            myTableStyle.GridColumnStyles.Add(EffectiveTillTextbox)
            Dim MinQtyTextbox As New DataGridTextBoxColumn()
            MinQtyTextbox.MappingName = "MinQty"
            MinQtyTextbox.HeaderText = "MinQty"
            MinQtyTextbox.Width = 45
            'Add the "MinQty" column to the DataGridTableStyle.
            myTableStyle.GridColumnStyles.Add(MinQtyTextbox)
            Dim PrimarySupTextbox As New DataGridTextBoxColumn()
            ' The DefaultContract column is titled Primary; it holds the primary or alternate text
            ' from cmbPrimarySupplier.
            PrimarySupTextbox.MappingName = "DefaultContract"
            PrimarySupTextbox.HeaderText = "Primary"
            PrimarySupTextbox.Width = 75
            'Add the "DefaultContract" column to the DataGridTableStyle.
            myTableStyle.GridColumnStyles.Add(PrimarySupTextbox)

            Dim NotesTextbox As New DataGridTextBoxColumn()
            NotesTextbox.MappingName = "Notes"
            NotesTextbox.HeaderText = "Notes"
            NotesTextbox.Width = 120

            'Add the "Notes" column to the DataGridTableStyle.
            myTableStyle.GridColumnStyles.Add(NotesTextbox)

            Dim StatusTextbox As New DataGridTextBoxColumn()
            StatusTextbox.MappingName = "Status"
            StatusTextbox.HeaderText = "Status"
            StatusTextbox.Width = 65
            'Add the "Status" column to the DataGridTableStyle.
            myTableStyle.GridColumnStyles.Add(StatusTextbox)

            ' Use the AlternatingBackColor property to set the alternating color of the rows.
            myTableStyle.AlternatingBackColor = Color.LightBlue
            ' Use the SelectionBackColor property to set the section row color.
            myTableStyle.SelectionBackColor = Color.Blue
            ' Use the SelectionForeColor property to set the section forecolor.
            myTableStyle.SelectionForeColor = Color.White

            ' Set the Table style
            dgCurrentContracts.TableStyles.Add(myTableStyle)
        End If

        dgCurrentContracts.CaptionText = "Purchase Prices / Contract to Supply:  "
        ' Takes the same binding manager the grid uses for dtRecords, so changing Position here
        ' moves the grid's current row, and the other way round.
        bmbSelectContract = Me.BindingContext(dtRecords)
        bmbSelectContract.Position = pos
        ' The label shows the currency symbol; for example, $ gives "Unit Price  $".
        lblUnitPrice.Text = "Unit Price  " + CurrencySymbol
        setContractTextPosition()
        templateSchema()
        tooltips()
        setNewItem()

    End Sub
    ''' <summary>
    ''' If a contract for the pending item already exists, the first matching row is selected and
    ''' its fields are shown, so the user edits it rather than adding a duplicate. The caption and
    ''' label still show the pending item afterwards.
    ''' </summary>
    Private Sub setNewItem()
        For row As Integer = 0 To dtRecords.Rows.Count - 1
            If m_ItemNumber = dtRecords.Rows(row)("ItemNumber") Then
                MessageBox.Show("A contract for this item already exists", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                dgCurrentContracts.CurrentRowIndex = row                                       'Row set in datagrid
                Call setContractTextPosition()
                Exit For
            End If
        Next
        ' A string compares greater than "" whenever it is non-empty, so the new-item caption
        ' appears only when an item is pending.
        If m_ItemNumber > "" Then
            dgCurrentContracts.CaptionText = "New Item Contract: " + m_ItemNumber + "   " + m_ItemDesc
            lblNewItem.Text = "New Item: " + m_ItemNumber + "   " + m_ItemDesc
        End If
    End Sub
    ''' <summary>
    ''' Fetches every contract of m_AccountID with entity "PL". On failure the error is logged and
    ''' dtRecords stays as it was, an empty table in a fresh form.
    ''' </summary>
    Private Sub loadContracts()
        Try


            Dim remoteObject As IadminCustomer = _
               CType(Activator.GetObject(GetType(IadminCustomer), locationURI), IadminCustomer)


            Dim dsParam As New glExtTransactionsdata
            dsParam.AccountID = m_AccountID
            dsParam.strEntity = "PL"

            ' Copy gives the form its own table and replaces the dtRecords object, so this must
            ' run before the grid and the binding manager are tied to it.
            dtRecords = remoteObject.loadContracts(dsParam, My.Settings.UserID, m_UserS).Copy

            ' TransactionID and StatusID stay in the table for update and delete calls but are
            ' marked Hidden, which also keeps them out of column lists that filter on Hidden.
            dtRecords.Columns("TransactionID").ColumnMapping = MappingType.Hidden
            dtRecords.Columns("StatusID").ColumnMapping = MappingType.Hidden

        Catch ex As Exception
            Dim exErr As String = Me.Text + " , Error  - unable to load Supplier Contracts "
            ErrorMsgWrite.WriteMsg(exErr, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' The tooltip texts describe the defaults the add and update handlers apply: a blank MinQty or
    ''' lead time becomes 1, and a blank EffectiveFrom becomes the current time. Each tip shows
    ''' after 500 ms and stays for 5 seconds.
    ''' </summary>
    Private Sub tooltips()
        Dim SupContracts As New ToolTip

        SupContracts.ShowAlways = True
        SupContracts.AutoPopDelay = 5000
        SupContracts.InitialDelay = 500
        SupContracts.SetToolTip(lblSelectedContract, "Optional - default blank")
        SupContracts.SetToolTip(lblUnitPrice, "Required")
        SupContracts.SetToolTip(lblMinQty, "Optional - default 1")
        SupContracts.SetToolTip(lblDefaultSupplier, "Default supplier Optional - default Primary")
        SupContracts.SetToolTip(lblStatus, "Optional - default Active")
        SupContracts.SetToolTip(lblEffectiveFrom, "Optional - default date record first created")
        SupContracts.SetToolTip(lblLeadTimeBuild, "Lead time in days Optional - default 1")
        SupContracts.SetToolTip(lblEffectiveTill, "Optional - default blank")
        SupContracts.SetToolTip(lblNotes, "Optional")

    End Sub
    ''' <summary>
    ''' Highlights the grid's current row and writes "Row n of m" to the caption and the status
    ''' label. Index 2 of 10 rows gives "Row 3 of 10"; with no current row the index is -1, giving
    ''' "Row 0 of m", and no selection or tooltip is set.
    ''' </summary>
    Private Sub dgContractCaptionText()
        Dim index As Integer = dgCurrentContracts.CurrentRowIndex
        If index >= 0 Then
            dgCurrentContracts.Select(index)
        End If

        dgCurrentContracts.CaptionText = "Row " & index + 1 & " of " & (dtRecords.Rows.Count.ToString)
        lblRow.Text = "Row " & (index + 1).ToString & " of " & (dtRecords.Rows.Count.ToString)

        If index >= 0 Then
            lblRow.ToolTipText = "Selected item: " + dtRecords.Rows(index)("ItemNumber")
        End If


    End Sub
    ''' <summary>
    ''' Loads the permissions of this user for the given form id into Per. Any exception returns
    ''' False, so the caller treats a failed load like a denied one.
    ''' </summary>
    Public Function loadUserPer(ByVal form_ID As Integer) As Boolean
        Try
            Return Per.loadPermissions(m_UserID, form_ID)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Moving over the group box hides the date pickers that clicking a date text box opened.
    ''' </summary>
    Private Sub GroupBox1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupBox1.MouseHover
        defaultFormConfig()

    End Sub
    ''' <summary>
    ''' Resets the visibility of the pickers and the import toolbar; Load and the group box hover
    ''' both call it.
    ''' </summary>
    Private Sub defaultFormConfig()
        DateTimeEffectiveFrom.Visible = False
        DateTimeEffectiveTill.Visible = False
        ToolStripImport.Visible = False
    End Sub

    ''' <summary>
    ''' Reads the clicked row back into the edit fields through the binding position.
    ''' </summary>
    Private Sub dgCurrentContracts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgCurrentContracts.Click
        setContractTextPosition()
    End Sub

    ''' <summary>
    ''' Clears the old highlight before the move; setContractTextPosition then highlights the new
    ''' row through dgContractCaptionText.
    ''' </summary>
    Private Sub cmdContractNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
        ' moves to the next record when the NEXT button is pressed.
        Dim index As Integer = dgCurrentContracts.CurrentRowIndex
        If index >= 0 Then
            dgCurrentContracts.UnSelect(index)
        End If
        bmbSelectContract.Position += 1
        setContractTextPosition()
    End Sub

    Private Sub cmdContractPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrevious.Click
        Dim index As Integer = dgCurrentContracts.CurrentRowIndex

        If index >= 0 Then
            dgCurrentContracts.UnSelect(index)
        End If

        ' Moving back works the same way as Next, with the position decreased by one.
        bmbSelectContract.Position -= 1
        setContractTextPosition()
    End Sub

    ''' <summary>
    ''' Saves the edited fields to the contract at the current binding position. The server is
    ''' called first, and the local row is changed only if that call succeeds.
    ''' </summary>
    Private Sub cmdUpdateContract_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdateContract.Click
        ' Editing is allowed only while the label still holds its starting text. Once an import
        ' has run, setErrorStatus rewrites the label, and only cmdClear_Click writes this text
        ' back.
        If lblImportStatus.Text <> "Import Error Status" Then
            MsgBox("This is in Import Status", , Me.Text)
            Exit Sub
        End If
        If Per.verifyPermission("SADMINC2") = False Then Exit Sub

        ' OK marks the form as valid so far. Each failed check below sets None but does not
        ' return, so every bad field is flagged at once.
        DialogResult = DialogResult.OK

        ' Clears the markers left by the last attempt, so only fields that fail this time are
        ' flagged.
        ErrorProvider1.SetError(txtUnitPricePurch, "")
        ErrorProvider1.SetError(cmbContractStatus, "")
        ErrorProvider1.SetError(txtMinQty, "")
        ErrorProvider1.SetError(txtLeadTimeBuy, "")
        ErrorProvider1.SetError(txtNotes, "")
        ErrorProvider1.SetError(txtEffectiveFrom, "")

        ' A blank lead time is filled with 1 before the whole-number check, so blank input passes.
        If txtLeadTimeBuy.Text = "" Then
            txtLeadTimeBuy.Text = 1
        End If
        ' Rejects notes longer than 250 characters.
        If txtNotes.Text.Length > 250 Then
            ErrorProvider1.SetError(txtNotes, "Notes cannot exceed 250 characters")
            DialogResult = DialogResult.None
        End If

        If WholeNumber.valid(txtLeadTimeBuy.Text) = False Then
            ErrorProvider1.SetError(txtLeadTimeBuy, "Enter a whole number. e.g.(1,2,3..)")
            DialogResult = DialogResult.None
        End If
        If verifyDecimal.valid(txtUnitPricePurch.Text) = False Then
            ErrorProvider1.SetError(txtUnitPricePurch, "A unit price must be assigned, in a ##.## format.")
            DialogResult = DialogResult.None
        End If
        If cmbContractStatus.SelectedItem = "," Then
            ErrorProvider1.SetError(cmbContractStatus, "A contract must be assigned a status.")
            DialogResult = DialogResult.None
        End If

        If txtMinQty.Text = "" Then
            txtMinQty.Text = 1
        End If
        If WholeNumber.valid(txtMinQty.Text) = False Then
            ErrorProvider1.SetError(txtMinQty, "Enter a whole number. e.g.(1,2,3..)")
            DialogResult = DialogResult.None
        End If
        ' A blank start date is filled with the current date and time as text. Date.Parse then
        ' only checks that the text, typed or filled, can be read as a date.
        If txtEffectiveFrom.Text = "" Then
            txtEffectiveFrom.Text = Now
        End If
        Try
            Dim dt As New Date
            dt = Date.Parse(txtEffectiveFrom.Text)
        Catch ex As Exception
            ErrorProvider1.SetError(txtEffectiveFrom, "Date must be specified or left blank")
            DialogResult = DialogResult.None
        End Try
        ' Position is -1 when the table is empty; in that case nothing is sent.
        Dim index As Integer = bmbSelectContract.Position()

        If index < 0 Then
            DialogResult = DialogResult.None
            Exit Sub
        End If
        If DialogResult = DialogResult.OK Then
            Cursor.Current = Cursors.WaitCursor
            Try
                Dim remoteObject As IadminCustomer = _
                 CType(Activator.GetObject(GetType(IadminCustomer), locationURI), IadminCustomer)

                ' The request carries a single-row table cloned from dtRecords, so it has the same
                ' columns. TransactionID tells the server which contract to change.
                Dim dsParam As New dtDSParameters
                dsParam.strEntity = "PL"
                Dim dtTemp As New DataTable
                dtTemp = dtRecords.Clone

                Dim newRow As DataRow
                newRow = dtTemp.NewRow
                newRow.Item("TransactionID") = dtRecords.Rows(index)("TransactionID")
                newRow.Item("ContractNo") = txtSelectedContractNo.Text
                newRow.Item("MinQty") = txtMinQty.Text
                newRow.Item("EffectiveFrom") = txtEffectiveFrom.Text
                newRow.Item("LeadTime") = txtLeadTimeBuy.Text
                newRow.Item("UnitPrice") = txtUnitPricePurch.Text
                newRow.Item("EffectiveTill") = txtEffectiveTill.Text
                newRow.Item("Notes") = txtNotes.Text
                newRow.Item("Status") = cmbContractStatus.SelectedItem
                ' Active is sent as StatusID 22 and InActive as 23; any other status text leaves
                ' StatusID as DBNull.
                If cmbContractStatus.SelectedItem = "Active" Then
                    newRow.Item("StatusID") = 22
                ElseIf cmbContractStatus.SelectedItem = "InActive" Then
                    newRow.Item("StatusID") = 23
                End If
                ' The server receives the combo's index as a number, while the local table stores
                ' the combo's text, set further down.
                newRow.Item("DefaultContract") = cmbPrimarySupplier.SelectedIndex
                dtTemp.Rows.Add(newRow)
                dtTemp.AcceptChanges()

                dsParam.GeneralPurpose = dtTemp.Copy

                remoteObject.updateContract(dsParam, My.Settings.UserID, m_UserS)

                ' The server call succeeded, so the local row is patched to match, and the grid
                ' shows the change without a reload.
                dtRecords.Rows(index)("ContractNo") = txtSelectedContractNo.Text
                dtRecords.Rows(index)("MinQty") = txtMinQty.Text
                dtRecords.Rows(index)("EffectiveFrom") = txtEffectiveFrom.Text
                dtRecords.Rows(index)("LeadTime") = txtLeadTimeBuy.Text
                dtRecords.Rows(index)("UnitPrice") = txtUnitPricePurch.Text
                dtRecords.Rows(index)("EffectiveTill") = txtEffectiveTill.Text
                dtRecords.Rows(index)("Notes") = txtNotes.Text
                dtRecords.Rows(index)("Status") = cmbContractStatus.SelectedItem
                If cmbContractStatus.SelectedItem = "Active" Then
                    dtRecords.Rows(index)("StatusID") = 22
                ElseIf cmbContractStatus.SelectedItem = "InActive" Then
                    dtRecords.Rows(index)("StatusID") = 23
                End If

                ' Every contract for the same item gets the same DefaultContract text: "Primary"
                ' when combo index 0 is selected, otherwise "Alternate". For example, three rows
                ' for one item with index 1 selected all become "Alternate" before the edited row
                ' is overwritten below.
                For row As Integer = 0 To dtRecords.Rows.Count - 1
                    If dtRecords.Rows(row)("ItemNumber") = dtRecords.Rows(index)("ItemNumber") Then
                        If cmbPrimarySupplier.SelectedIndex = 0 Then
                            dtRecords.Rows(row)("DefaultContract") = "Primary"
                        Else
                            dtRecords.Rows(row)("DefaultContract") = "Alternate"
                        End If
                    End If
                Next

                ' The edited row then takes the combo's exact text, overriding the value the loop
                ' gave it.
                dtRecords.Rows(index)("DefaultContract") = cmbPrimarySupplier.SelectedItem
                ' Commits the local edits so they are not treated as pending changes, and puts the
                ' position back on the edited row.
                dtRecords.AcceptChanges()
                DateTimeEffectiveFrom.Visible = False
                DateTimeEffectiveTill.Visible = False
                bmbSelectContract.Position = index

            Catch ex As Exception
                Dim exErr As String = Me.Text + " , Error  - unable to update Contract details  "
                ErrorMsgWrite.WriteMsg(exErr, ex.Message, True)
                DialogResult = DialogResult.None
                Exit Sub
            End Try
        End If

        ' Reset so the modal dialog does not close after a successful save.
        DialogResult = DialogResult.None
    End Sub

    ''' <summary>
    ''' Adds a contract for the pending m_ItemNumber, which is set by the caller or by one of the
    ''' item-search buttons. It uses the same validation as the update, then sends the row and adds
    ''' it locally with the new id the server returns.
    ''' </summary>
    Private Sub cmdNewContract_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNewcontract.Click
        If lblImportStatus.Text <> "Import Error Status" Then
            MsgBox("This is in Import Status", , Me.Text)
            Exit Sub
        End If
        If Per.verifyPermission("SADMINC2") = False Then Exit Sub

        If m_ItemNumber Is Nothing Then
            MsgBox("Select Item Number")
            Exit Sub
        ElseIf m_ItemNumber = "" Then
            MsgBox("Select Item Number")
            Exit Sub
        End If
        DialogResult = DialogResult.OK
        ErrorProvider1.SetError(txtSelectedContractNo, "")
        ErrorProvider1.SetError(txtUnitPricePurch, "")
        ErrorProvider1.SetError(cmbContractStatus, "")
        ErrorProvider1.SetError(txtMinQty, "")
        ErrorProvider1.SetError(txtLeadTimeBuy, "")
        ErrorProvider1.SetError(txtNotes, "")
        ErrorProvider1.SetError(txtEffectiveFrom, "")
        ErrorProvider1.SetError(txtEffectiveTill, "")

        ' An Integer compared with Nothing compares with 0, so an account id of 0 stops the insert
        ' without a message.
        If m_AccountID = Nothing Then
            DialogResult = DialogResult.None
            Exit Sub

        End If


        If txtLeadTimeBuy.Text = "" Then
            txtLeadTimeBuy.Text = 1
        End If

        If WholeNumber.valid(txtLeadTimeBuy.Text) = False Then
            ErrorProvider1.SetError(txtLeadTimeBuy, "Enter a whole number. e.g.(1,2,3..)")
            DialogResult = DialogResult.None

        End If
        If verifyDecimal.valid(txtUnitPricePurch.Text) = False Then
            ErrorProvider1.SetError(txtUnitPricePurch, "A unit price must be assigned, in a ##.## format.")
            DialogResult = DialogResult.None
        End If
        ' Same 250-character limit on notes as in the update handler.
        If txtNotes.Text.Length > 250 Then
            ErrorProvider1.SetError(txtNotes, "Notes cannot exceed 250 characters")
            DialogResult = DialogResult.None
        End If
        If cmbContractStatus.SelectedItem = "," Then
            ErrorProvider1.SetError(cmbContractStatus, "A contract must be assigned a status.")
            DialogResult = DialogResult.None
        End If
        If txtMinQty.Text = "" Then
            txtMinQty.Text = 1
        End If
        If WholeNumber.valid(txtMinQty.Text) = False Then
            ErrorProvider1.SetError(txtMinQty, "Enter a whole number. e.g.(1,2,3..)")
            DialogResult = DialogResult.None

        End If
        If txtEffectiveFrom.Text = "" Then
            txtEffectiveFrom.Text = Now
        End If
        Try
            Dim dt As New Date
            dt = Date.Parse(txtEffectiveFrom.Text)

        Catch ex As Exception
            ErrorProvider1.SetError(txtEffectiveFrom, "Date must be specified or left blank")
            DialogResult = DialogResult.None
        End Try


        ' Sets cmbPrimarySupplier before the row is built: index 1 by default, or 0 when the
        ' server reports that another supplier already holds the default contract for this item.
        checkPrimary(m_ItemNumber)


        If DialogResult = DialogResult.OK Then
            Cursor.Current = Cursors.WaitCursor
            Try
                Dim remoteObject As IadminCustomer = _
                CType(Activator.GetObject(GetType(IadminCustomer), locationURI), IadminCustomer)

                ' Unlike the update, AccountID is sent here, and TransactionID is left unset
                ' because the server assigns it.
                Dim dsParam As New dtDSParameters
                dsParam.AccountID = m_AccountID
                dsParam.strEntity = "PL"
                Dim dtTemp As New DataTable
                dtTemp = dtRecords.Clone

                Dim newRow As DataRow

                newRow = dtTemp.NewRow
                newRow.Item("ContractNo") = txtSelectedContractNo.Text
                newRow.Item("ItemNumber") = m_ItemNumber
                newRow.Item("MinQty") = txtMinQty.Text
                newRow.Item("EffectiveFrom") = txtEffectiveFrom.Text
                newRow.Item("LeadTime") = txtLeadTimeBuy.Text
                newRow.Item("UnitPrice") = txtUnitPricePurch.Text
                newRow.Item("EffectiveTill") = txtEffectiveTill.Text
                newRow.Item("Notes") = txtNotes.Text
                newRow.Item("Status") = cmbContractStatus.SelectedItem
                If cmbContractStatus.SelectedItem = "Active" Then
                    newRow.Item("StatusID") = 22
                ElseIf cmbContractStatus.SelectedItem = "InActive" Then
                    newRow.Item("StatusID") = 23
                End If

                newRow.Item("DefaultContract") = cmbPrimarySupplier.SelectedIndex   ' 0 = Alternate 1 = Primary
                dtTemp.Rows.Add(newRow)

                dsParam.GeneralPurpose = dtTemp.Copy


                ' The server returns the new contract's id in intEntity, and the local row is
                ' given that id so later updates and deletes can find it.
                Dim intTransaction As Integer = remoteObject.insertContract(dsParam, My.Settings.UserID, m_UserS).intEntity
                ' The local row also carries the description and unit from the item selection,
                ' which the request did not need.
                newRow = dtRecords.NewRow
                newRow.Item("TransactionID") = intTransaction
                newRow.Item("ContractNo") = txtSelectedContractNo.Text
                newRow.Item("ItemNumber") = m_ItemNumber
                newRow.Item("Description") = m_ItemDesc
                newRow.Item("MinQty") = txtMinQty.Text
                newRow.Item("EffectiveFrom") = txtEffectiveFrom.Text
                newRow.Item("LeadTime") = txtLeadTimeBuy.Text
                newRow.Item("UnitPrice") = txtUnitPricePurch.Text
                newRow.Item("Unit") = m_Unit
                newRow.Item("EffectiveTill") = txtEffectiveTill.Text
                newRow.Item("Notes") = txtNotes.Text
                newRow.Item("Status") = cmbContractStatus.SelectedItem
                If cmbContractStatus.SelectedItem = "Active" Then
                    newRow.Item("StatusID") = 22
                ElseIf cmbContractStatus.SelectedItem = "InActive" Then
                    newRow.Item("StatusID") = 23
                End If
                newRow.Item("DefaultContract") = cmbPrimarySupplier.SelectedItem
                ' The new row goes to the top of the table and the grid selects row 0, so the new
                ' contract appears first.
                dtRecords.Rows.InsertAt(newRow, 0)
                dtRecords.AcceptChanges()
                dgCurrentContracts.CurrentRowIndex = 0
                currentItem = m_ItemNumber
                ' Clearing the pending item means another insert needs a fresh item selection,
                ' while currentItem keeps the one just used.
                m_ItemNumber = ""           'new item reset
                lblNewItem.Text = "New Item:"
                dgContractCaptionText()

            Catch ex As Exception
                Dim exErr As String = Me.Text + " , Error  - unable to insert new Contract Details "
                ErrorMsgWrite.WriteMsg(exErr, ex.Message, True)
                DialogResult = DialogResult.None
                Exit Sub
            End Try


            dgContractCaptionText()
            DialogResult = DialogResult.None
        End If

    End Sub

    ''' <summary>
    ''' Clears only the text boxes; the status and primary combos keep their selection.
    ''' </summary>
    Private Sub clearContract()
        txtSelectedContractNo.Clear()
        txtMinQty.Clear()
        txtLeadTimeBuy.Clear()
        txtEffectiveFrom.Clear()
        txtUnitPricePurch.Clear()
        txtEffectiveTill.Clear()
        txtNotes.Clear()

    End Sub
    ''' <summary>
    ''' Deletes the contract at the current position on the server, then removes it from the local
    ''' table only if that call succeeded.
    ''' </summary>
    Private Sub cmdDeleteContract_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeleteContract.Click

        If lblImportStatus.Text <> "Import Error Status" Then
            MsgBox("This is in Import Status", , Me.Text)
            Exit Sub
        End If
        If Per.verifyPermission("SADMINC2") = False Then Exit Sub

        Dim MsgText As String
        MsgText = MsgBox("Ok to delete contract?", MsgBoxStyle.OkCancel, Me.Text)
        If MsgText = MsgBoxResult.Ok Then
            Cursor.Current = Cursors.WaitCursor

            ' Position -1 means the table is empty; the method returns before any remote call.
            Dim index As Integer = bmbSelectContract.Position()

            If index < 0 Then
                Exit Sub
            End If
            Try

                Dim remoteObject As IadminCustomer = _
                  CType(Activator.GetObject(GetType(IadminCustomer), locationURI), IadminCustomer)

                Dim dsParam As New glExtTransactionsdata
                ' The row's hidden TransactionID identifies the contract on the server.
                dsParam.intEntity = dtRecords.Rows(index)("TransactionID")
                dsParam.strEntity = "PL"
                remoteObject.deleteContract(dsParam, My.Settings.UserID, m_UserS)

            Catch ex As Exception
                Dim exErr As String = Me.Text + " , Error  - unable to delete selected Contract. "
                ErrorMsgWrite.WriteMsg(exErr, ex.Message, True)
                Exit Sub
            End Try

            ' Delete followed by AcceptChanges removes the row from the table, so the rows after
            ' it shift up one index before the fields are refilled.
            dtRecords.Rows(index).Delete()
            dtRecords.AcceptChanges()

            setContractTextPosition()
            dgContractCaptionText()

        End If

    End Sub

    Private Sub cmdClearContract_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        clearContract()

    End Sub

    ''' <summary>
    ''' Opens the item picker modally with this form's user and credential. On OK it stores the item
    ''' number, description and unit for a later new contract. The picker is disposed either way.
    ''' </summary>
    Private Sub lblAddNewItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddNewItem.Click
        clearContract()
        Dim SelectItem As New frmSelectItemIndexOEDialog

        SelectItem.UserID = m_UserID

        SelectItem.UserS = m_UserS

        SelectItem.ShowDialog()

        If SelectItem.DialogResult = Windows.Forms.DialogResult.OK Then

            m_ItemNumber = SelectItem.ItemNo
            m_ItemDesc = SelectItem.ItemDesc
            m_Unit = SelectItem.Unit
            dgCurrentContracts.CaptionText = "New Item Contract: " + m_ItemNumber + "   " + m_ItemDesc
            lblNewItem.Text = "New Item: " + m_ItemNumber + "   " + m_ItemDesc

        End If
        SelectItem.Dispose()
        DialogResult = DialogResult.None
    End Sub
    ''' <summary>
    ''' Same role as the item picker but through the search dialog. A dialog that returns OK with
    ''' its Cancel flag set is treated as cancelled, and it is disposed before returning.
    ''' </summary>
    Private Sub cmdViewAdditionalSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdditionalSearch.Click
        clearContract()
        Cursor.Current = Cursors.WaitCursor
        Dim SelectItem As New frmInvSearch1

        SelectItem.UserID = m_UserID

        SelectItem.UserS = m_UserS
        SelectItem.ShowDialog()

        If SelectItem.DialogResult = Windows.Forms.DialogResult.OK Then
            If SelectItem.Cancel Then SelectItem.Dispose() : Exit Sub
            m_ItemNumber = SelectItem.findItem
            m_ItemDesc = SelectItem.ItemDesc
            m_Unit = SelectItem.itemUnit
            dgCurrentContracts.CaptionText = "New Item Contract: " + m_ItemNumber + "   " + m_ItemDesc
            lblNewItem.Text = "New Item: " + m_ItemNumber + "   " + m_ItemDesc

        End If
        SelectItem.Dispose()
        DialogResult = DialogResult.None
    End Sub

    ''' <summary>
    ''' Clicking a date text box shows its picker; the picker writes back through its ValueChanged
    ''' handler.
    ''' </summary>
    Private Sub txtEffectiveFrom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEffectiveFrom.Click
        DateTimeEffectiveFrom.Visible = True
    End Sub

    Private Sub txtEffectiveTill_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEffectiveTill.Click
        DateTimeEffectiveTill.Visible = True
    End Sub

    ''' <summary>
    ''' The chosen date is written as short-date text, so the time part is dropped.
    ''' </summary>
    Private Sub DateTimeEffectiveFrom_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DateTimeEffectiveFrom.ValueChanged
        txtEffectiveFrom.Text = DateTimeEffectiveFrom.Value.ToShortDateString
    End Sub

    Private Sub DateTimeEffectiveTill_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateTimeEffectiveTill.ValueChanged
        ' The comparison includes the time of day, so only a value equal to the current moment
        ' leaves the text unchanged.
        If DateTimeEffectiveTill.Value = Date.Now Then Exit Sub
        txtEffectiveTill.Text = DateTimeEffectiveTill.Value.ToShortDateString
    End Sub

    ''' <summary>
    ''' Asks the supplier service for the existing contracts on the item. If any row has
    ''' DefaultContract = 1, that supplier's name is shown and the combo is set to index 0. It
    ''' returns False only when the remote call fails, and the combo then stays at index 1.
    ''' </summary>
    Private Function checkPrimary(ByVal ItemNumber As String) As Boolean
        cmbPrimarySupplier.SelectedIndex = 1        'set as primary contract to begin with
        Dim dtCheck As New DataTable
        Dim i As Integer
        Try
            Dim remoteObject As IadminSupplier = _
           CType(Activator.GetObject(GetType(IadminSupplier), locationURI), IadminSupplier)


            dtCheck = remoteObject.checkPrimarySupplier(ItemNumber, My.Settings.UserID, m_UserS).Copy

            For i = 0 To dtCheck.Rows.Count - 1
                If dtCheck.Rows(i)("DefaultContract") = 1 Then

                    MsgBox(dtCheck.Rows(i)("AccountName") + " is the default supplier. This contract will be assigned 'alternate' status.", , Me.Text)
                    cmbPrimarySupplier.SelectedIndex = 0            'Reset the initialisation as alternate supplier
                    Exit For
                End If
            Next

        Catch ex As Exception
            Dim exErr As String = Me.Text + " , Error  - unable to verify Supplier Primary status "
            ErrorMsgWrite.WriteMsg(exErr, ex.Message, True)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Fills the edit fields from the row at the binding position. The fields are cleared first, so
    ''' values from an earlier row never remain; with no current row it only updates the row label.
    ''' </summary>
    Private Sub setContractTextPosition()
        Dim index As Integer
        Try
            index = bmbSelectContract.Position()

            clearContract()
            lblRow.Text = "Row " & (index + 1).ToString & " of " & (dtRecords.Rows.Count.ToString)
            If index < 0 Then
                Exit Sub
            End If
            ' Both combos start at index 0 so that a status or default value that cannot be
            ' matched does not keep the previous row's choice.
            cmbContractStatus.SelectedIndex = 0
            cmbPrimarySupplier.SelectedIndex = 0
            currentItem = CStr(dtRecords.Rows(index)("ItemNumber"))
            ' ContractNo and LeadTime may be DBNull and are left blank when they are. A DBNull in
            ' any other column makes its assignment throw, the catch logs it, and the fields stay
            ' filled up to that column.
            If IsDBNull(dtRecords.Rows(index)("ContractNo")) = False Then
                txtSelectedContractNo.Text = dtRecords.Rows(index)("ContractNo")
            End If
            txtMinQty.Text = dtRecords.Rows(index)("MinQty")
            txtEffectiveFrom.Text = dtRecords.Rows(index)("EffectiveFrom")
            If IsDBNull(dtRecords.Rows(index)("LeadTime")) = False Then
                txtLeadTimeBuy.Text = dtRecords.Rows(index)("LeadTime")
            End If
            txtUnitPricePurch.Text = dtRecords.Rows(index)("UnitPrice")
            txtEffectiveTill.Text = dtRecords.Rows(index)("EffectiveTill")
            txtNotes.Text = dtRecords.Rows(index)("Notes")
            ' If the stored text matches no combo item, the combo keeps the index 0 set above.
            cmbPrimarySupplier.SelectedItem = dtRecords.Rows(index)("DefaultContract")
            dgContractCaptionText()

            txtSelectedContractNo.Focus()
        Catch ex As Exception
            Dim exErr As String = Me.Text + " , Error  - unable to read contract details "
            ErrorMsgWrite.WriteMsg(exErr, ex.Message, True)
            Exit Sub
        End Try


    End Sub
    '_____________________________________________IMPORT CONTRACTS FUNCTIONS FOLLOW_________________________________
    '______________________________________________________________________________________________________________

    Private Sub CopyToClipboardToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        ' Copies whatever table the grid is bound to, which during an import is the preview of
        ' imported rows.
        Dim clipData As New pmsPrintFunctions.CopyToClipBoard

        Clipboard.SetDataObject(clipData.CopyToClipBoard(dgCurrentContracts.DataSource), True)
    End Sub

    Private Sub CopyToExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click
        Dim excelData As New pmsPrintFunctions.ExcelPrintData

        excelData.CopyToExcel(dtRecords, "")
    End Sub

    ''' <summary>
    ''' Builds an import template from every column of dtTemplate not marked Hidden, which is the
    ''' five columns from templateSchema.
    ''' </summary>
    Private Sub cmdTemplateExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim excelData As New pmsPrintFunctions.ExcelPrintData
        Dim i As Integer
        Dim aryVersions As New System.Collections.ArrayList
        For i = 0 To dtTemplate.Columns.Count - 1
            If dtTemplate.Columns(i).ColumnMapping <>
            System.Data.MappingType.Hidden Then
                aryVersions.Add(dtTemplate.Columns(i).ColumnName)
            End If
        Next
        excelData.ImportTemplate(aryVersions)

    End Sub

    ''' <summary>
    ''' Same column list as the Excel template, but the template is put on the clipboard.
    ''' </summary>
    Private Sub cmdTemplateCSV_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim clipData As New pmsPrintFunctions.CopyToClipBoard
        Dim i As Integer
        Dim aryVersions As New System.Collections.ArrayList
        For i = 0 To dtTemplate.Columns.Count - 1
            If dtTemplate.Columns(i).ColumnMapping <>
            System.Data.MappingType.Hidden Then
                aryVersions.Add(dtTemplate.Columns(i).ColumnName)
            End If

        Next
        Clipboard.SetDataObject(clipData.importTemplate(aryVersions), True)
    End Sub


    ''' <summary>
    ''' The column order matches the field order that the "csv" import reads: contract number, item
    ''' number, description, unit price and minimum quantity.
    ''' </summary>
    Private Sub templateSchema()
        dtTemplate.Columns.Add("ContractNo", GetType(String))
        dtTemplate.Columns.Add("ItemNumber", GetType(String))
        dtTemplate.Columns.Add("Description", GetType(String))
        dtTemplate.Columns.Add("UnitPrice", GetType(String))
        dtTemplate.Columns.Add("MinQty", GetType(String))

    End Sub

    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        selectfileImport("csv")
    End Sub

    Private Sub ToolStripMenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem3.Click
        selectfileImport("csvNoContract")
    End Sub

    Private Sub ToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem2.Click
        ' An Excel import needs the sheet name, because the query below selects from that sheet.
        If txtWorkSheetName.Text = "" Then
            MessageBox.Show("Work sheet name must be specified", "Excel Import", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        selectfileImport("xls")
    End Sub
    ''' <summary>
    ''' Replaces dtRecords with rows from a CSV or Excel file and checks each one, marking problems
    ''' as column errors rather than rejecting rows. The form-level defaults (start date, status,
    ''' lead time, primary index) are applied to every row. Nothing is sent to the server here;
    ''' cmdSaveImport_Click does that.
    ''' </summary>
    Private Sub selectfileImport(ByVal filetype As String)  'file type action is taken from the calling menu item
        Cursor.Current = Cursors.WaitCursor

        Try
            ' Every imported row is given primary index 1; the check that follows needs an index
            ' to be selected.
            cmbPrimarySupplier.SelectedIndex = 1
            If cmbPrimarySupplier.SelectedIndex < 0 Then
                MsgBox("Primary Supplier Default must be specified first.")

                Exit Sub
            End If
            Dim primarySupplierIndex As Integer = cmbPrimarySupplier.SelectedIndex
            Dim defaultEffectiveFrom As Date
            ' Implicit conversion of the text to Date: a blank or unreadable entry throws and
            ' falls back to the current time.
            Try
                defaultEffectiveFrom = txtEffectiveFrom.Text
            Catch
                defaultEffectiveFrom = Now
            End Try

            Dim defaultStatus As String = ""
            Dim defaultStatusID As Integer
            ' The status combo's text becomes each row's status. Active maps to 22 and InActive to
            ' 23; any other text leaves StatusID at 0.
            If cmbContractStatus.SelectedIndex < 0 Then
                MsgBox("Contract Status Default must be specified first.")
                Exit Sub
            Else
                defaultStatus = cmbContractStatus.SelectedItem
                If cmbContractStatus.SelectedItem.ToString = "Active" Then
                    defaultStatusID = 22
                ElseIf cmbContractStatus.SelectedItem.ToString = "InActive" Then
                    defaultStatusID = 23
                End If
            End If

            ' The account's loaded contracts are removed from the table, so the grid now shows
            ' only the import preview; the columns remain for the rows to load into.
            dtRecords.Clear()
            dgContractCaptionText()

            If filetype = "csv" Then
                Dim openFileDialog1 As New OpenFileDialog
                openFileDialog1.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                openFileDialog1.FilterIndex = 2

                ' Show the Dialog.
                If openFileDialog1.ShowDialog() = DialogResult.OK Then
                    Dim objReader As New IO.StreamReader(openFileDialog1.OpenFile)
                    If objReader Is Nothing Then
                        MessageBox.Show("No data loaded", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If

                    Dim strFileContents As String
                    strFileContents = objReader.ReadToEnd()

                    objReader.Close()
                    dtRecords.BeginLoadData()
                    ' Multiline anchors make each line one record of exactly five fields with no
                    ' commas inside them; lines with any other field count are skipped without a
                    ' message. For example, C1,ITEM1,Widget,2.50,10 gives the groups C1, ITEM1,
                    ' Widget, 2.50 and 10.
                    Dim regexPattern As String = "^([^,]*),([^,]*),([^,]*),([^,]*),([^,]*)$"


                    If Regex.Matches(strFileContents, regexPattern, RegexOptions.Multiline).Count = 0 Then
                        MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        dtRecords.EndLoadData()
                        Exit Sub
                    End If
                    For Each mtch As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(strFileContents, regexPattern, RegexOptions.Multiline)
                        ' The header line is recognised only by its second field being exactly
                        ' ItemNumber.
                        If mtch.Groups(2).Value.ToString <> "ItemNumber" Then
                            ' The array is positional: 0 goes to the first column, the five fields
                            ' follow, and a literal 1 is placed sixth before MinQty, so dtRecords'
                            ' first seven columns must be in that order. TrimEnd also removes a
                            ' trailing carriage return from CRLF lines, but the contract number is
                            ' not trimmed.
                            Dim rowValues() As Object = {0, mtch.Groups(1).Value.ToString, mtch.Groups(2).Value.ToString.TrimEnd, mtch.Groups(3).Value.TrimEnd, mtch.Groups(4).Value.TrimEnd, 1, mtch.Groups(5).Value.TrimEnd}
                            dtRecords.LoadDataRow(rowValues, False)
                        End If
                    Next
                    ' Exceptions from ending the load are discarded, so the verification loop
                    ' still runs on the rows that loaded.
                    Try
                        dtRecords.EndLoadData()
                    Catch
                    End Try
                End If
            ElseIf filetype = "csvNoContract" Then
                Dim openFileDialog1 As New OpenFileDialog
                openFileDialog1.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                openFileDialog1.FilterIndex = 2

                ' Show the Dialog.
                If openFileDialog1.ShowDialog() = DialogResult.OK Then
                    Dim objReader As New IO.StreamReader(openFileDialog1.OpenFile)
                    If objReader Is Nothing Then
                        MessageBox.Show("No data loaded ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End If

                    Dim strFileContents As String
                    strFileContents = objReader.ReadToEnd()

                    objReader.Close()
                    dtRecords.BeginLoadData()
                    ' Four fields per line with no contract number: the item number comes first,
                    ' the header line is found by its first field, and ContractNo is loaded as an
                    ' empty string.
                    Dim regexPattern As String = "^([^,]*),([^,]*),([^,]*),([^,]*)$"


                    If Regex.Matches(strFileContents, regexPattern, RegexOptions.Multiline).Count = 0 Then
                        MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        dtRecords.EndLoadData()
                        Exit Sub
                    End If
                    For Each mtch As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(strFileContents, regexPattern, RegexOptions.Multiline)
                        If mtch.Groups(1).Value.ToString <> "ItemNumber" Then
                            Dim rowValues() As Object = {0, "", mtch.Groups(1).Value.ToString.TrimEnd, mtch.Groups(2).Value.TrimEnd, mtch.Groups(3).Value.TrimEnd, 1, mtch.Groups(4).Value.TrimEnd}
                            dtRecords.LoadDataRow(rowValues, False)
                        End If
                    Next
                    Try
                        dtRecords.EndLoadData()
                    Catch
                    End Try
                End If
            ElseIf filetype = "xls" Then
                Dim openFileDialog1 As New OpenFileDialog
                openFileDialog1.Filter = "All files (*.*)|*.*|Excel files (*.xls)|*.xls"
                openFileDialog1.FilterIndex = 2

                ' Show the Dialog.
                If openFileDialog1.ShowDialog() = DialogResult.OK Then
                    Dim conStr As String
                    Dim excelConn As System.Data.OleDb.OleDbConnection
                    Dim excelAdapt As System.Data.OleDb.OleDbDataAdapter

                    ' The Jet provider with HDR=YES reads the first sheet row as column names, and
                    ' MAXSCANROWS=16 sets how many rows it scans to guess each column's type.
                    conStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + openFileDialog1.FileName + ";Extended Properties=""Excel 8.0;HDR=YES;MAXSCANROWS=16;"";"
                    excelConn = New System.Data.OleDb.OleDbConnection(conStr)
                    ' Excel sheet names cannot contain brackets; strip them so the name stays inside the identifier
                    excelAdapt = New System.Data.OleDb.OleDbDataAdapter("Select * from [" + txtWorkSheetName.Text.Replace("]", "") + "$]", excelConn)
                    ' If opening fails, the outer catch handles it; once open, the Finally block
                    ' closes the connection even if Fill throws.
                    excelConn.Open()
                    Try
                        excelAdapt.Fill(dtRecords)
                    Finally
                        excelConn.Close()
                    End Try
                End If
            End If

            ' Runs for every path. If the file dialog was cancelled, the table is already empty
            ' and the loop does nothing.
            Dim remoteObjectVerifyItem As IitemIndex = _
         CType(Activator.GetObject(GetType(IitemIndex), locationURI), IitemIndex)
            Dim dtTemp As New DataTable
            For Each row As DataRow In dtRecords.Rows
                ' Empty cells get defaults before checking: blank text fields, a unit price of
                ' 1.00 and a minimum quantity of 1.
                If IsDBNull(row("ContractNo")) Then
                    row("ContractNo") = ""
                End If
                If IsDBNull(row("ItemNumber")) Then
                    row("ItemNumber") = ""
                End If
                If IsDBNull(row("Description")) Then
                    row("Description") = ""
                End If
                If IsDBNull(row("UnitPrice")) Then
                    row("UnitPrice") = "1.00"
                End If
                If IsDBNull(row("MinQty")) Then
                    row("MinQty") = "1"
                End If

                ' The lead time box applies to every row and overrides any lead time in the file;
                ' blank gives 1.
                If txtLeadTimeBuy.Text = "" Then
                    row("LeadTime") = 1
                Else
                    row("LeadTime") = txtLeadTimeBuy.Text
                End If


                row("EffectiveFrom") = defaultEffectiveFrom
                row("EffectiveTill") = ""
                row("Status") = defaultStatus
                row("StatusID") = defaultStatusID.ToString
                row("Notes") = ""
                row("DefaultContract") = primarySupplierIndex
                dtTemp.Clear()
                ' An item number the server does not return is marked invalid; otherwise the row's
                ' Unit comes from the first returned row's Units.
                dtTemp = remoteObjectVerifyItem.verifyItemNumber(row("ItemNumber"), My.Settings.UserID, m_UserS).Copy
                If dtTemp.Rows.Count = 0 Then
                    row.SetColumnError("ItemNumber", "Item not valid")
                Else
                    row("Unit") = dtTemp.Rows(0)("Units")
                End If
                ' SetColumnError replaces any earlier message for the same column, so an item that
                ' is both unknown and contains white space shows only the white-space message.
                If verifyWhiteSpace.hasNoWhiteSpace(row("ItemNumber")) = False Then
                    row.SetColumnError("ItemNumber", "White space is not permitted")
                End If
                If verifyDecimal.valid(row("UnitPrice")) = False Then
                    row.SetColumnError("UnitPrice", "Price must be in ##.00 format")

                End If

                If WholeNumber.valid(row("MinQty")) = False Then
                    row.SetColumnError("MinQty", "Min Qty must be a whole number")
                End If

            Next

        Catch e As Exception
            Dim exErr As String = "Unable to read file. Check if used by another application. "
            ErrorMsgWrite.WriteMsg(exErr, e.Message, True)
            ' The rows were not all checked, so the preview is not kept for editing or saving.
            dtRecords.Clear()
            dgContractCaptionText()
            Exit Sub
        End Try

        ' Rebinds to dtRecords and shows the error counts; writing the counts also changes the
        ' label text that the edit buttons check.
        bmbSelectContract = Me.BindingContext(dtRecords)
        dgContractCaptionText()
        setErrorStatus()

    End Sub

    Private Sub TabControl1_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.Click
        ' The import and management tabs each show their own toolbar; clicking either tab swaps
        ' which one is visible.
        If TabControl1.SelectedTab.Name = "TabPageImportPL" Then
            ToolStrip3.Visible = False
            ToolStripImport.Visible = True
        ElseIf TabControl1.SelectedTab.Name = "TabPageMgt" Then
            ToolStripImport.Visible = False
            ToolStrip3.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Sends every imported row to the server in one insertContract call with the account id. It
    ''' refuses to send if any row still has a column error or if the table is empty.
    ''' </summary>
    Private Sub cmdSaveImport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveNewItems.Click
        Dim MsgText As String
        MsgText = MsgBox("Save new price data?", MsgBoxStyle.OkCancel, Me.Text)
        If MsgText = MsgBoxResult.Ok Then
            If dtRecords.HasErrors Then
                MsgBox("Errors must be cleared before saving", , Me.Text)
                Exit Sub
            ElseIf dtRecords.Rows.Count = 0 Then
                MsgBox("No new records have been imported", , Me.Text)
                Exit Sub
            End If
            ' Commits the preview rows locally before a copy of the whole table is sent.
            dtRecords.AcceptChanges()
            DialogResult = DialogResult.OK
            If DialogResult = Windows.Forms.DialogResult.OK Then
                Cursor.Current = Cursors.WaitCursor
                Try

                    Dim remoteObject As IadminCustomer = _
                          CType(Activator.GetObject(GetType(IadminCustomer), locationURI), IadminCustomer)

                    Dim dsParam2 As New dtDSParameters
                    dsParam2.AccountID = m_AccountID
                    dsParam2.strEntity = "PL"

                    dsParam2.GeneralPurpose = dtRecords.Copy

                    Dim intTransaction2 As Integer = remoteObject.insertContract(dsParam2, My.Settings.UserID, m_UserS).intEntity
                    setErrorStatus()
                    dgContractCaptionText()
                    ' The imported rows stay in the grid after saving; the label marks them as
                    ' saved.
                    lblImportRecordsStatus.Text = "Saved"

                Catch ex As Exception
                    Dim exErr As String = Me.Text + " , Error  - unable to import new Contracts "
                    ErrorMsgWrite.WriteMsg(exErr, ex.Message, True)
                    DialogResult = DialogResult.None
                    Exit Sub
                End Try

                DialogResult = DialogResult.None
            End If
        End If
    End Sub

    Private Sub dgCurrentContracts_Navigate(ByVal sender As Object, ByVal ne As System.Windows.Forms.NavigateEventArgs) Handles dgCurrentContracts.Navigate

    End Sub

    ''' <summary>
    ''' Empties the preview and writes back the label text that the update, new and delete handlers
    ''' require.
    ''' </summary>
    Private Sub cmdClear_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        dtRecords.Clear()
        dgContractCaptionText()
        lblImportStatus.Text = "Import Error Status"
    End Sub

    Private Sub cmdTemplateExcelUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim excelData As New pmsPrintFunctions.ExcelPrintData
        Dim i As Integer
        Dim aryVersions As New System.Collections.ArrayList

        For i = 0 To dtTemplate.Columns.Count - 1
            If dtTemplate.Columns(i).ColumnMapping <>
            System.Data.MappingType.Hidden Then
                aryVersions.Add(dtTemplate.Columns(i).ColumnName)
            End If
        Next

        excelData.ImportTemplate(aryVersions)

    End Sub

    ''' <summary>
    ''' Counts rows with any error, and rows with errors in each checked column. For example, one
    ''' row with ItemNumber and UnitPrice errors and another with a MinQty error give "Error lines:
    ''' 2", then 1, 1 and 1.
    ''' </summary>
    Private Sub setErrorStatus()
        Dim i As Integer = 0
        Dim errLine As Integer = 0
        Dim colErrorItemNumber As Integer = 0
        Dim colErrorUnitPrice As Integer = 0
        Dim colErrorMinQty As Integer = 0
        For i = 0 To dtRecords.Rows.Count - 1
            If dtRecords.Rows(i).HasErrors Then
                errLine += 1
                ' GetColumnError returns an empty string when the column has no error, so a
                ' non-empty message counts as one error.
                If dtRecords.Rows(i).GetColumnError("ItemNumber") > "" Then
                    colErrorItemNumber += 1
                End If

                If dtRecords.Rows(i).GetColumnError("UnitPrice") > "" Then
                    colErrorUnitPrice += 1
                End If
                If dtRecords.Rows(i).GetColumnError("MinQty") > "" Then
                    colErrorMinQty += 1
                End If
            End If
        Next
        lblImportStatus.Text = "Error lines:  " + errLine.ToString + "   Column Errors - ItemNumber: " + colErrorItemNumber.ToString + "   Unit Price: " + colErrorUnitPrice.ToString + "   Min Qty: " + colErrorMinQty.ToString
    End Sub

    ''' <summary>
    ''' Deletes every contract of the account on the server by sending AccountID instead of the
    ''' TransactionID that a single delete sends. It is not limited by the import-status label, and
    ''' the local table is cleared only after the call succeeds.
    ''' </summary>
    Private Sub cmdDeleteAllContracts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDeleteAllContracts.Click
        If Per.verifyPermission("SADMINC2") = False Then Exit Sub
        Dim MsgText As String
        MsgText = MsgBox("Delete all existing contracts?", MsgBoxStyle.OkCancel, Me.Text)
        If MsgText = MsgBoxResult.Ok Then
            Cursor.Current = Cursors.WaitCursor

            Try

                Dim remoteObject As IadminCustomer = _
                  CType(Activator.GetObject(GetType(IadminCustomer), locationURI), IadminCustomer)

                Dim dsParam As New glExtTransactionsdata
                dsParam.AccountID = m_AccountID
                dsParam.strEntity = "PL"
                remoteObject.deleteContract(dsParam, My.Settings.UserID, m_UserS)

                dtRecords.Clear()

            Catch ex As Exception
                Dim exErr As String = Me.Text + " , Error  - unable to delete selected Contract. "
                ErrorMsgWrite.WriteMsg(exErr, ex.Message, True)
                Exit Sub
            End Try

            dgContractCaptionText()
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Removes the grid's current row from the import preview locally, with no server call, and
    ''' recounts the errors so the save check sees the change.
    ''' </summary>
    Private Sub cmdRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnremoveImport.Click
        If dtRecords.Rows.Count = 0 Then
            Exit Sub
        End If
        Dim index As Integer = dgCurrentContracts.CurrentRowIndex
        If index < 0 Then
            Exit Sub
        End If
        dtRecords.Rows(index).Delete()
        dtRecords.AcceptChanges()
        setErrorStatus()
        dgContractCaptionText()
    End Sub

    ''' <summary>
    ''' The help window is modeless and owned by this form, so it closes with it.
    ''' </summary>
    Private Sub HelpToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpToolStripButton.Click
        Dim frmHelp As New frmHelpDLG
        frmHelp.Show()
        AddOwnedForm(frmHelp)
    End Sub

    ''' <summary>
    ''' Closes with OK; the caller can then read dtRecords in its edited state.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
