' Dialog for viewing and maintaining the item contracts of one customer account, with all data
' read and written through remoted IadminCustomer and IitemIndex proxies built from locationURI.
' Load fills dtRecords from the server and binds it to the grid through the bmbSelectContract
' currency manager, whose Position decides which row setContractTextPosition copies into the edit
' fields. Add, update and delete call the server first and then mirror the change into dtRecords;
' add and update use DialogResult as a pass/fail flag and reset it to None so the modal form stays
' open. The import path replaces dtRecords with rows read from a CSV file or worksheet, marks bad
' fields with column errors, summarises them in lblImportStatus, and saves the whole table in one
' insertContract call only when no row carries an error. Because setErrorStatus rewrites
' lblImportStatus, the single-contract buttons refuse to run after an import until cmdClear_Click
' restores its starting text.
Option Explicit On 

Imports System.Data.SqlClient
Imports System.Security.Principal
Imports pmsPrintFunctions.CopyToClipBoard
Imports rem_gen
Public Class frmcuContractsDLG
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Account whose contracts are loaded, added or bulk-deleted; it must be set before the form
    ''' loads, because Load fetches contracts by this value.
    ''' </summary>
    Private m_AccountID As Integer
    ''' <summary>
    ''' Passed with every server call, next to My.Settings.UserID.
    ''' </summary>
    Private m_UserS As String
    ''' <summary>
    ''' Item the next new contract is created for. It comes from the ItemNumber property or one of
    ''' the two item pickers, and it is cleared after an import save; while it is Nothing or empty,
    ''' the add button refuses to run.
    ''' </summary>
    Public m_ItemNumber As String
    Public m_ItemDesc As String
    ''' <summary>
    ''' Used only to load permissions and to seed the search form; the server calls send
    ''' My.Settings.UserID instead.
    ''' </summary>
    Private m_UserID As Integer
    ''' <summary>
    ''' Unit written into the local grid row of a new contract; the insert row sent to the server
    ''' does not carry it.
    ''' </summary>
    Private m_Unit As Integer
    ''' <summary>
    ''' Column list for the template export buttons; only columns whose mapping is not Hidden are
    ''' exported, and templateSchema defines five string columns for it.
    ''' </summary>
    Dim dtTemplate As New DataTable
    ''' <summary>
    ''' Permission holder: loadUserPer fills it, and verifyPermission is checked before each edit or
    ''' delete.
    ''' </summary>
    Dim Per As New Permissions
    Private locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    ''' <summary>
    ''' Row the grid's currency manager is moved to at load; 0 selects the first contract.
    ''' </summary>
    Public Pos As Integer = 0
    ''' <summary>
    ''' Appended to the unit price label so the user sees which currency the price is entered in.
    ''' </summary>
    Public CurrencySymbol As String
    ''' <summary>
    ''' The write-only properties below only store their value; the form reads the fields when it
    ''' loads or when the user acts.
    ''' </summary>
    Public WriteOnly Property UserID() As Integer
        Set(ByVal Value As Integer)
            Me.m_UserID = Value
        End Set
    End Property
    ''' <summary>
    ''' Read by loadContracts at load time, so setting it after the form is shown does not reload
    ''' the list.
    ''' </summary>
    Public WriteOnly Property AccountID() As Integer

		Set(ByVal Value As Integer)
			Me.m_AccountID = Value
		End Set
	End Property
    Public WriteOnly Property ItemNumber() As String
        Set(ByVal Value As String)
            Me.m_ItemNumber = Value
        End Set
    End Property
    Public WriteOnly Property ItemDesc() As String
        Set(ByVal Value As String)
            Me.m_ItemDesc = Value
        End Set
    End Property
    Public WriteOnly Property ItemUnit() As Integer
        Set(ByVal Value As Integer)
            Me.m_Unit = Value
        End Set
    End Property
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            Me.m_UserS = Value
        End Set
    End Property
    ''' <summary>
    ''' Centres the form on the primary screen; for example, a 1920x1080 screen and an 800x600 form
    ''' give Left = 560 and Top = 240.
    ''' </summary>
    Private Sub frmcuContractsDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Left = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        Try
            ' Hides the date pickers and the import toolbar so the form opens on the editing view.
            Me.defaultFormConfig()
            ' Contracts are fetched only when dtRecords is still empty, so a table that already
            ' holds rows is kept as it is.
            If Me.dtRecords.Rows.Count = 0 Then
                loadContracts()
            End If

            Me.dgCurrentContracts.DataSource = Me.dtRecords
            ' The table style is built only once. Its MappingName must equal the table name, or
            ' the DataGrid ignores the style and shows the raw columns.
            If Me.dgCurrentContracts.TableStyles.Count = 0 Then
                Dim dgTableStyle As New DataGridTableStyle
                dgTableStyle.MappingName = Me.dtRecords.TableName.ToString
                Dim dgColContractNo As New DataGridTextBoxColumn
                dgColContractNo.MappingName = "ContractNo"
                dgColContractNo.HeaderText = "ContractNo"
                dgColContractNo.Width = 75
                dgTableStyle.GridColumnStyles.Add(dgColContractNo)


                Dim dgColItem As New DataGridTextBoxColumn
                dgColItem.MappingName = "ItemNumber"
                dgColItem.HeaderText = "ItemNumber"
                dgColItem.Width = 95
                dgTableStyle.GridColumnStyles.Add(dgColItem)

                Dim dgColDesc As New DataGridTextBoxColumn
                dgColDesc.MappingName = "Description"
                dgColDesc.HeaderText = "Description"
                dgColDesc.Width = 105
                dgTableStyle.GridColumnStyles.Add(dgColDesc)

                Dim dgColUnitPrice As New DataGridTextBoxColumn
                dgColUnitPrice.MappingName = "UnitPrice"
                dgColUnitPrice.HeaderText = "UnitPrice"
                dgColUnitPrice.Width = 75
                dgTableStyle.GridColumnStyles.Add(dgColUnitPrice)

                Dim dgColUnit As New DataGridTextBoxColumn
                dgColUnit.MappingName = "Unit"
                dgColUnit.HeaderText = "Unit"
                dgColUnit.Width = 55
                dgTableStyle.GridColumnStyles.Add(dgColUnit)

                Dim dgColLead As New DataGridTextBoxColumn
                dgColLead.MappingName = "LeadTime"
                dgColLead.HeaderText = "LeadTime"
                dgColLead.Width = 65
                dgTableStyle.GridColumnStyles.Add(dgColLead)

                Dim dgColEffectiveFrom As New DataGridTextBoxColumn
                dgColEffectiveFrom.MappingName = "EffectiveFrom"
                dgColEffectiveFrom.HeaderText = "Effective From"
                ' Only EffectiveFrom gets the culture's short date pattern; EffectiveTill has no
                ' Format and shows its stored value as is.
                dgColEffectiveFrom.Format = System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern
                dgColEffectiveFrom.Width = 90
                dgTableStyle.GridColumnStyles.Add(dgColEffectiveFrom)

                Dim dgColEffectiveTill As New DataGridTextBoxColumn
                dgColEffectiveTill.MappingName = "EffectiveTill"
                dgColEffectiveTill.HeaderText = "Effective Till"
                dgColEffectiveTill.Width = 90
                dgTableStyle.GridColumnStyles.Add(dgColEffectiveTill)
                Dim dgColMinQty As New DataGridTextBoxColumn
                dgColMinQty.MappingName = "MinQty"
                dgColMinQty.HeaderText = "MinQty"
                dgColMinQty.Width = 60
                dgTableStyle.GridColumnStyles.Add(dgColMinQty)

                Dim dgColNotes As New DataGridTextBoxColumn
                dgColNotes.MappingName = "Notes"
                dgColNotes.HeaderText = "Notes"
                dgColNotes.Width = 125
                dgTableStyle.GridColumnStyles.Add(dgColNotes)

                Dim dgColStatus As New DataGridTextBoxColumn
                dgColStatus.MappingName = "Status"
                dgColStatus.HeaderText = "Status"
                dgColStatus.Width = 70
                dgTableStyle.GridColumnStyles.Add(dgColStatus)
                dgTableStyle.AlternatingBackColor = Color.LightBlue
                dgTableStyle.SelectionBackColor = Color.Blue
                dgTableStyle.SelectionForeColor = Color.White
                Me.dgCurrentContracts.TableStyles.Add(dgTableStyle)
            End If
            ' The grid is bound to the same table through the form's BindingContext, so this
            ' currency manager is shared with the grid: moving Position moves the grid's current
            ' row, and the grid's CurrentRowIndex moves Position. It must be fetched after
            ' DataSource is set.
            Me.bmbSelectContract = Me.BindingContext(Me.dtRecords)
            Me.bmbSelectContract.Position = Pos
            Me.lblUnitPrice.Text = "Unit Price  " + Me.CurrencySymbol
            setContractTextPosition()
            tooltips()
            ' Runs after the first row is shown, so a matching contract found for the preset item
            ' replaces that display.
            setNewItem()
            ' A non-empty item number compares greater than the empty string, while Nothing
            ' compares equal to it in VB, so with no item set the caption is not overwritten.
            If Me.m_ItemNumber > "" Then NewItemCaptionText()
        Catch ex As Exception
            Dim message As String = Me.Text + " , Error  - unable to load contract edits. "
            SharedFunctions.ErrorMsgWrite.WriteMsg(message, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Warns when the preset item already has a contract and moves to the first row for that item,
    ''' then puts the new item into the grid caption and the label.
    ''' </summary>
    Private Sub setNewItem()
        For i As Integer = 0 To Me.dtRecords.Rows.Count - 1
            If Me.m_ItemNumber = Me.dtRecords.Rows(i).Item("ItemNumber") Then
                MessageBox.Show("A contract for this item already exists", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Setting CurrentRowIndex moves the shared currency manager, so
                ' setContractTextPosition then reads that same row.
                Me.dgCurrentContracts.CurrentRowIndex = i
                setContractTextPosition()
                Exit For
            End If
        Next
        If Me.m_ItemNumber > "" Then
            Me.dgCurrentContracts.CaptionText = "New Item Contract: " + Me.m_ItemNumber + "   " + Me.m_ItemDesc
            Me.lblNewItem.Text = "New Item: " + Me.m_ItemNumber + "   " + Me.m_ItemDesc
        End If
    End Sub
    ''' <summary>
    ''' Asks the server for the account's contracts under entity code "SL" and keeps a detached copy
    ''' of the result as dtRecords. On failure the error is reported and dtRecords is left as it
    ''' was.
    ''' </summary>
    Private Sub loadContracts()
        Try
            Cursor.Current = Cursors.WaitCursor
            Dim objServerObject As IadminCustomer
            objServerObject = CType(Activator.GetObject( _
                                GetType(IadminCustomer), locationURI), _
                                IadminCustomer)
            Dim record As New glExtTransactionsdata()
            record.AccountID = Me.m_AccountID
            record.strEntity = "SL"
            Me.dtRecords = objServerObject.loadContracts(record, My.Settings.UserID, Me.m_UserS).Copy
            ' These columns stay in each row for the update and delete calls, but are hidden from
            ' the grid.
            Me.dtRecords.Columns("DefaultContract").ColumnMapping = MappingType.Hidden
            Me.dtRecords.Columns("TransactionID").ColumnMapping = MappingType.Hidden
            Me.dtRecords.Columns("StatusID").ColumnMapping = MappingType.Hidden
        Catch ex As Exception
            Dim message As String = Me.Text + " , Error  - unable to load customer contracts. " + ex.Message
            SharedFunctions.ErrorMsgWrite.WriteMsg(message, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' TabPage1 shows the single-contract toolbar and TabPage2 shows the import toolbar; any other
    ''' tab name leaves both as they are.
    ''' </summary>
    Private Sub TabControl1_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.Click
        If Me.TabControl1.SelectedTab.Name = "TabPage1" Then
            Me.ToolStripImport.Visible = False
            Me.ToolStrip3.Visible = True
        ElseIf Me.TabControl1.SelectedTab.Name = "TabPage2" Then
            Me.ToolStrip3.Visible = False
            Me.ToolStripImport.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' A later SetToolTip on the same control replaces the earlier text, so lblMinQty ends up with
    ''' "Optional - default 1" and lblStatus with "Required". The defaults named here match the add
    ''' path, which fills MinQty with 1 and LeadTime with 5.
    ''' </summary>
    Private Sub tooltips()
        Dim tips As New ToolTip
        tips.ShowAlways = True
        tips.AutoPopDelay = 5000
        tips.InitialDelay = 500
        tips.SetToolTip(Me.lblSelectedContract, "Required - must be unique")
        tips.SetToolTip(Me.txtUnitPrice, "Required - in customer currency")
        tips.SetToolTip(Me.lblMinQty, "Required - default 1")
        tips.SetToolTip(Me.lblStatus, "Required - default 'Active'")

        tips.SetToolTip(Me.lblSelectedContract, "Required - must be unique")
        tips.SetToolTip(Me.lblUnitPrice, "Required")
        tips.SetToolTip(Me.lblMinQty, "Optional - default 1")
        tips.SetToolTip(Me.lblStatus, "Required")

        tips.SetToolTip(Me.lblEffectiveFrom, "Optional - default is date record first created")
        tips.SetToolTip(Me.Label2, "Lead time in days Optional - default 5")
        tips.SetToolTip(Me.lblEffectiveTill, "Optional - default unspecified")
        tips.SetToolTip(Me.lblNotes, "Optional")
       
    End Sub
    ''' <summary>
    ''' Highlights the current grid row and writes "Row n of m" into the caption. An empty table has
    ''' CurrentRowIndex -1, giving "Row 0 of 0" with nothing selected.
    ''' </summary>
    Private Sub dgContractCaptionText()
        Dim currentRow As Integer = Me.dgCurrentContracts.CurrentRowIndex
        If currentRow >= 0 Then
            Me.dgCurrentContracts.Select(currentRow)
        End If
        Me.dgCurrentContracts.CaptionText = "Row " + (currentRow + 1).ToString + " of " + Me.dtRecords.Rows.Count.ToString
    End Sub
    ''' <summary>
    ''' Hovering over the form's background closes the date pickers opened by clicking the date text
    ''' boxes; through defaultFormConfig it also hides the import toolbar.
    ''' </summary>
    Private Sub frmcuContractsDLG_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseHover
        Me.defaultFormConfig()
        Me.DateTimeEffectiveFrom.Visible = False
        Me.DateTimeEffectiveTill.Visible = False

    End Sub
    ''' <summary>
    ''' Returns whatever Per.loadPermissions reports for this user and form id; an exception becomes
    ''' False, so a failed lookup reads as no permission.
    ''' </summary>
    Function loadUserPer(ByVal form_ID As Integer) As Boolean
        Try
            Return Me.Per.loadPermissions(Me.m_UserID, form_ID)
        Catch ex As Exception
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Shared reset used at load and on hover: both date pickers and the import toolbar are hidden.
    ''' </summary>
    Private Sub defaultFormConfig()

        Me.DateTimeEffectiveFrom.Visible = False
        Me.DateTimeEffectiveTill.Visible = False

        Me.ToolStripImport.Visible = False
    End Sub
    Private Sub GroupBox1_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupBox1.MouseHover
        Me.defaultFormConfig()
    End Sub
    ''' <summary>
    ''' The highlight is removed first, because dgContractCaptionText selects the new row and the
    ''' old one would otherwise stay highlighted.
    ''' </summary>
    Private Sub cmdContractPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevious.Click

        Dim currentRow As Integer = Me.dgCurrentContracts.CurrentRowIndex
        If currentRow >= 0 Then
            Me.dgCurrentContracts.UnSelect(currentRow)
        End If

        ' The currency manager clamps Position to the row range, so pressing Previous on row 0
        ' stays on row 0 and pressing Next on the last row stays there.
        Me.bmbSelectContract.Position -= 1
        setContractTextPosition()
    End Sub
    Private Sub cmdContractNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click

        Dim currentRow As Integer = Me.dgCurrentContracts.CurrentRowIndex
        If currentRow >= 0 Then
            Me.dgCurrentContracts.UnSelect(currentRow)
        End If

        Me.bmbSelectContract.Position += 1
        setContractTextPosition()

    End Sub
    Private Sub dgCurrentContracts_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgCurrentContracts.Click
        setContractTextPosition()
    End Sub
    ''' <summary>
    ''' Refreshes the edit fields from the row at the shared Position. The fields are cleared and
    ''' the status combo set to its first entry before anything is read, so an empty table (Position
    ''' -1) shows blank fields and "Row 0 of 0".
    ''' </summary>
    Private Sub setContractTextPosition()
        Dim rowNumber As Integer = Me.bmbSelectContract.Position
        clearContract()
        cmbContractStatus.SelectedIndex = 0
        lblRow.Text = "Row " + (rowNumber + 1).ToString + " of " + Me.dtRecords.Rows.Count.ToString
        If rowNumber >= 0 Then
            Try
                ' CStr of a DBNull value throws, which ends the copy early: for example, a null
                ' EffectiveTill leaves Notes and LeadTime blank and skips the caption update.
                Me.txtSelectedContractNo.Text = CStr(Me.dtRecords.Rows(rowNumber).Item("ContractNo"))
                Me.txtMinQty.Text = CStr(Me.dtRecords.Rows(rowNumber).Item("MinQty"))
                Me.txtEffectiveFrom.Text = CStr(Me.dtRecords.Rows(rowNumber).Item("EffectiveFrom"))
                Me.txtUnitPrice.Text = CStr(Me.dtRecords.Rows(rowNumber).Item("UnitPrice"))
                Me.txtEffectiveTill.Text = CStr(Me.dtRecords.Rows(rowNumber).Item("EffectiveTill"))
                Me.txtNotes.Text = CStr(Me.dtRecords.Rows(rowNumber).Item("Notes"))
                Me.txtLeadtime.Text = CStr(Me.dtRecords.Rows(rowNumber).Item("LeadTime"))
                ' The combo is matched by its stored Status text; a value that is not in the list
                ' leaves the first entry selected.
                Me.cmbContractStatus.SelectedItem = Me.dtRecords.Rows(rowNumber).Item("Status")
            Catch ex As Exception
                Dim message As String = Me.Text + " , Error  - unable to read Contract Details   "
                SharedFunctions.ErrorMsgWrite.WriteMsg(message, ex.Message, True)
                Exit Sub
            End Try

        End If
        dgContractCaptionText()
        Me.txtSelectedContractNo.Focus()
    End Sub
    ''' <summary>
    ''' Validates the edit fields and, if they pass, inserts one contract for m_ItemNumber on the
    ''' server and then at the top of the local grid.
    ''' </summary>
    Private Sub cmdNewContract_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNewcontract.Click
        ' The single-contract buttons work only while the import status label still holds its
        ' starting text; after an import, setErrorStatus replaces that text.
        If lblImportStatus.Text <> "Import Error Status" Then
            MsgBox("This is in Import Status", MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        If Not Per.verifyPermission("CADMINC2") Then Exit Sub
        If Me.m_ItemNumber Is Nothing Then
            MsgBox("Select Item Number")
            Exit Sub
        ElseIf Me.m_ItemNumber = "" Then
            MsgBox("Select Item Number")
            Exit Sub
        End If

        ' DialogResult serves as a running pass flag. Every check below runs, each failure sets
        ' None, and so all error icons appear at once instead of only the first.
        Me.DialogResult = Windows.Forms.DialogResult.OK

        Me.ErrorProvider1.SetError(Me.txtSelectedContractNo, "")
        Me.ErrorProvider1.SetError(Me.txtUnitPrice, "")
        Me.ErrorProvider1.SetError(Me.txtMinQty, "")
        Me.ErrorProvider1.SetError(Me.txtNotes, "")
        Me.ErrorProvider1.SetError(Me.txtLeadtime, "")

        ' Both this check and the empty check below set the error on the same box; the later call
        ' replaces the message, so an empty number shows "A Contract No must be entered."
        If Not SharedFunctions.verifyWhiteSpace.hasNoWhiteSpace(Me.txtSelectedContractNo.Text) Then
            Me.ErrorProvider1.SetError(Me.txtSelectedContractNo, "White space is not allowed in the Contract No.")
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If


        If Me.txtSelectedContractNo.Text = "" Then
            Me.ErrorProvider1.SetError(Me.txtSelectedContractNo, "A Contract No must be entered.")
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If

        If Not SharedFunctions.verifyDecimal.valid(Me.txtUnitPrice.Text) Then
            Me.ErrorProvider1.SetError(Me.txtUnitPrice, "A unit price must be assigned, in a ##.00 format.")
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If
        If Me.txtNotes.Text.Length > 250 Then
            Me.ErrorProvider1.SetError(Me.txtNotes, "Notes cannot exceed 250 characters")
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If
        ' Empty fields are filled with their defaults before validation, so a blank MinQty becomes
        ' 1 and a blank lead time becomes 5, and both pass.
        If Me.txtMinQty.Text = "" Then
            Me.txtMinQty.Text = "1"
        End If
        If Not SharedFunctions.WholeNumber.valid(Me.txtMinQty.Text) Then
            Me.ErrorProvider1.SetError(Me.txtMinQty, "Enter a whole number. e.g.(1,2,3..)")
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If
        If Me.txtLeadtime.Text = "" Then
            Me.txtLeadtime.Text = "5"
        End If
        If Not SharedFunctions.WholeNumber.valid(Me.txtLeadtime.Text) Then
            Me.ErrorProvider1.SetError(Me.txtLeadtime, "Enter a whole number. e.g.(1,2,3..)")
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If

        Dim dtContracts As New DataTable
        Dim objServerObject As IadminCustomer
        objServerObject = CType(Activator.GetObject( _
                            GetType(IadminCustomer), locationURI), _
                            IadminCustomer)
        Try
            dtContracts.Clear()
            ' The number is checked against the server even when local checks have already failed;
            ' any returned row means the number is taken, and a failed lookup aborts the add.
            dtContracts = objServerObject.verifyContractNo(Me.txtSelectedContractNo.Text, My.Settings.UserID, Me.m_UserS).Copy
        Catch ex As Exception
            Me.DialogResult = Windows.Forms.DialogResult.None
            Dim message As String = Me.Text + " , Error  - unable to verify new contract "
            SharedFunctions.ErrorMsgWrite.WriteMsg(message, ex.Message, True)
            Exit Sub
        End Try
        If dtContracts.Rows.Count > 0 Then
            Me.ErrorProvider1.SetError(Me.txtSelectedContractNo, "Contract No exists")
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If
        ' A blank start date becomes today's short date, both in the text box and in the stored
        ' row.
        If Me.txtEffectiveFrom.Text = "" Then Me.txtEffectiveFrom.Text = Date.Now.ToShortDateString

        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            Try
                Dim record As New dtDSParameters
                record.AccountID = Me.m_AccountID


                Dim dtInsert As New DataTable

                ' Clone copies the schema without rows, so the one-row table sent as
                ' GeneralPurpose has the same columns as the grid table.
                dtInsert = Me.dtRecords.Clone
                Dim rowInsertContract As DataRow
                rowInsertContract = dtInsert.NewRow()
                rowInsertContract("ContractNo") = Me.txtSelectedContractNo.Text
                rowInsertContract("ItemNumber") = Me.m_ItemNumber
                rowInsertContract("MinQty") = Me.txtMinQty.Text
                rowInsertContract("EffectiveFrom") = Me.txtEffectiveFrom.Text
                rowInsertContract("EffectiveTill") = Me.txtEffectiveTill.Text
                rowInsertContract("UnitPrice") = Me.txtUnitPrice.Text
                rowInsertContract("Notes") = Me.txtNotes.Text
                rowInsertContract("Status") = Me.cmbContractStatus.SelectedItem
                ' Active maps to StatusID 22 and InActive to 23; any other selection leaves
                ' StatusID null in the row.
                If Me.cmbContractStatus.SelectedItem = "Active" Then
                    rowInsertContract("StatusID") = 22
                ElseIf Me.cmbContractStatus.SelectedItem = "InActive" Then
                    rowInsertContract("StatusID") = 23
                End If
                rowInsertContract("Leadtime") = Me.txtLeadtime.Text
                rowInsertContract("DefaultContract") = 0
                dtInsert.Rows.Add(rowInsertContract)
                ' Marks the single row Unchanged before the copy is sent.
                dtInsert.AcceptChanges()
                record.strEntity = "SL"
                record.GeneralPurpose = dtInsert.Copy
                Dim ContractData As dtDSParameters
                Dim ContractID As Integer
                ContractData = objServerObject.insertContract(record, My.Settings.UserID, Me.m_UserS)
                ' The id returned in intEntity becomes the local row's TransactionID, which a
                ' later update or delete of this row depends on.
                ContractID = ContractData.intEntity

                ' The local row also takes Description and Unit from the item picker, which the
                ' server insert row does not carry, so the grid shows them without a reload.
                Dim newRow As DataRow = Me.dtRecords.NewRow
                newRow("DefaultContract") = 0
                newRow("TransactionID") = ContractID
                newRow("ContractNo") = Me.txtSelectedContractNo.Text
                newRow("ItemNumber") = Me.m_ItemNumber
                newRow("Description") = Me.m_ItemDesc
                newRow("MinQty") = Me.txtMinQty.Text
                newRow("Unit") = Me.m_Unit
                newRow("EffectiveFrom") = Me.txtEffectiveFrom.Text
                newRow("EffectiveTill") = Me.txtEffectiveTill.Text
                newRow("UnitPrice") = Me.txtUnitPrice.Text
                newRow("Notes") = Me.txtNotes.Text
                newRow("Status") = Me.cmbContractStatus.SelectedItem
                If Me.cmbContractStatus.SelectedItem = "Active" Then
                    newRow("StatusID") = 22
                ElseIf Me.cmbContractStatus.SelectedItem = "InActive" Then
                    newRow("StatusID") = 23
                End If
                newRow("LeadTime") = Me.txtLeadtime.Text
                ' Inserting at index 0 and moving Position to 0 puts the new contract at the top
                ' of the grid as the current row.
                Me.dtRecords.Rows.InsertAt(newRow, 0)
                Me.dtRecords.AcceptChanges()
                Me.bmbSelectContract.Position = 0
            Catch ex As Exception
                Me.DialogResult = Windows.Forms.DialogResult.None
                Dim message As String = Me.Text + " , Error  - unable to insert new contract "
                SharedFunctions.ErrorMsgWrite.WriteMsg(message, ex.Message, True)
                Exit Sub
            End Try
        End If


        dgContractCaptionText()
        ' On a modal form a DialogResult other than None closes it when the handler returns, so it
        ' is reset here to keep the dialog open.
        Me.DialogResult = Windows.Forms.DialogResult.None
    End Sub
    ''' <summary>
    ''' Clicking a date text box shows its picker; defaultFormConfig hides it again on hover.
    ''' </summary>
    Private Sub txtEffectiveFrom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEffectiveFrom.Click
        Me.DateTimeEffectiveFrom.Visible = True
    End Sub
    Private Sub txtEffectiveTill_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEffectiveTill.Click
        Me.DateTimeEffectiveTill.Visible = True
    End Sub
    Private Sub DateTimeEffectiveFrom_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateTimeEffectiveFrom.ValueChanged
        ' Any date picked replaces the text box contents with the short date string, which is what
        ' gets stored.
        Me.txtEffectiveFrom.Text = Me.DateTimeEffectiveFrom.Value.ToShortDateString
    End Sub
    Private Sub DateTimeEffectiveTill_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DateTimeEffectiveTill.ValueChanged
        If Me.DateTimeEffectiveTill.Value = Date.Now Then Exit Sub
        Me.txtEffectiveTill.Text = Me.DateTimeEffectiveTill.Value.ToShortDateString
    End Sub
    ''' <summary>
    ''' Saves the edit fields back to the contract at the current Position. ContractNo and
    ''' TransactionID come from the stored row, so the contract number cannot be changed here.
    ''' </summary>
    Private Sub cmdUpdateContract_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdateContract.Click
        If lblImportStatus.Text <> "Import Error Status" Then
            MsgBox("This is in Import Status", MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        If Not Per.verifyPermission("CADMINC2") Then Exit Sub
        Me.DialogResult = Windows.Forms.DialogResult.OK

        Me.ErrorProvider1.SetError(Me.txtUnitPrice, "")
        Me.ErrorProvider1.SetError(Me.txtMinQty, "")
        Me.ErrorProvider1.SetError(Me.txtNotes, "")
        Me.ErrorProvider1.SetError(Me.txtLeadtime, "")

        Dim rowNumber As Integer = Me.bmbSelectContract.Position
        ' No current row (an empty table) aborts before any validation.
        If rowNumber < 0 Then Me.DialogResult = Windows.Forms.DialogResult.None : Exit Sub

        If Not SharedFunctions.verifyDecimal.valid(Me.txtUnitPrice.Text) Then
            Me.ErrorProvider1.SetError(Me.txtUnitPrice, "A unit price must be assigned, in a ##.00 format.")
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If
        If Me.txtNotes.Text.Length > 250 Then
            Me.ErrorProvider1.SetError(Me.txtNotes, "Notes cannot exceed 250 characters")
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If
        If Me.txtMinQty.Text = "" Then
            Me.txtMinQty.Text = "1"
        End If
        If Not SharedFunctions.WholeNumber.valid(Me.txtMinQty.Text) Then
            Me.ErrorProvider1.SetError(Me.txtMinQty, "Enter a whole number. e.g.(1,2,3..)")
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If
        ' On this path an empty lead time becomes 1, while the add path uses 5.
        If Me.txtLeadtime.Text = "" Then
            Me.txtLeadtime.Text = "1"
        End If
        If Not SharedFunctions.WholeNumber.valid(Me.txtLeadtime.Text) Then
            Me.ErrorProvider1.SetError(Me.txtLeadtime, "Enter a whole number. e.g.(1,2,3..)")
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If
        If Me.txtEffectiveFrom.Text = "" Then Me.txtEffectiveFrom.Text = Date.Now.ToShortDateString

        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            Try
                Dim objServerObject As IadminCustomer
                objServerObject = CType(Activator.GetObject( _
                                    GetType(IadminCustomer), locationURI), _
                                    IadminCustomer)
                Dim record As New dtDSParameters
                record.strEntity = "SL"


                Dim dtInsert As New DataTable
                dtInsert = Me.dtRecords.Clone
                Dim rowInsertContract As DataRow
                rowInsertContract = dtInsert.NewRow()
                ' TransactionID identifies the contract to the server; ItemNumber, Description and
                ' Unit are not part of the update row.
                rowInsertContract("TransactionID") = Me.dtRecords.Rows(rowNumber).Item("TransactionID")
                rowInsertContract("ContractNo") = Me.dtRecords.Rows(rowNumber).Item("ContractNo")
                rowInsertContract("MinQty") = Me.txtMinQty.Text
                rowInsertContract("EffectiveFrom") = Me.txtEffectiveFrom.Text
                rowInsertContract("EffectiveTill") = Me.txtEffectiveTill.Text
                rowInsertContract("UnitPrice") = Me.txtUnitPrice.Text
                rowInsertContract("Notes") = Me.txtNotes.Text
                rowInsertContract("Status") = Me.cmbContractStatus.SelectedItem
                If Me.cmbContractStatus.SelectedItem = "Active" Then
                    rowInsertContract("StatusID") = 22
                ElseIf Me.cmbContractStatus.SelectedItem = "InActive" Then
                    rowInsertContract("StatusID") = 23
                End If
                rowInsertContract("Leadtime") = Me.txtLeadtime.Text
                rowInsertContract("DefaultContract") = 0
                dtInsert.Rows.Add(rowInsertContract)
                dtInsert.AcceptChanges()
                record.GeneralPurpose = dtInsert.Copy
                objServerObject.updateContract(record, My.Settings.UserID, Me.m_UserS)

                Me.dtRecords.Rows(rowNumber).Item("ContractNo") = Me.dtRecords.Rows(rowNumber).Item("ContractNo")
                Me.dtRecords.Rows(rowNumber).Item("ItemNumber") = Me.dtRecords.Rows(rowNumber).Item("ItemNumber")
                ' After the server call succeeds, the local row is updated from the same text box
                ' values and accepted, so the grid matches without reloading.
                Me.dtRecords.Rows(rowNumber).Item("MinQty") = Me.txtMinQty.Text
                Me.dtRecords.Rows(rowNumber).Item("EffectiveFrom") = Me.txtEffectiveFrom.Text
                Me.dtRecords.Rows(rowNumber).Item("EffectiveTill") = Me.txtEffectiveTill.Text
                Me.dtRecords.Rows(rowNumber).Item("UnitPrice") = Me.txtUnitPrice.Text
                Me.dtRecords.Rows(rowNumber).Item("Notes") = Me.txtNotes.Text
                Me.dtRecords.Rows(rowNumber).Item("Status") = Me.cmbContractStatus.SelectedItem
                If Me.cmbContractStatus.SelectedItem = "Active" Then
                    Me.dtRecords.Rows(rowNumber).Item("StatusID") = 22
                ElseIf Me.cmbContractStatus.SelectedItem = "InActive" Then
                    Me.dtRecords.Rows(rowNumber).Item("StatusID") = 23
                End If
                Me.dtRecords.Rows(rowNumber).Item("Leadtime") = Me.txtLeadtime.Text

                Me.dtRecords.AcceptChanges()
                Me.DateTimeEffectiveFrom.Visible = False
                Me.DateTimeEffectiveTill.Visible = False


            Catch ex As Exception
                Me.DialogResult = Windows.Forms.DialogResult.None
                Dim message As String = Me.Text + " , Error  - unable to update contract  "
                SharedFunctions.ErrorMsgWrite.WriteMsg(message, ex.Message, True)
                Exit Sub
            End Try
            ' Restores the position and re-reads the row, so the fields show the stored values,
            ' including the filled-in defaults.
            Me.bmbSelectContract.Position = rowNumber
            setContractTextPosition()
        End If
        Me.DialogResult = Windows.Forms.DialogResult.None
    End Sub
    ''' <summary>
    ''' Deletes the current contract on the server by its TransactionID after an OK/Cancel prompt,
    ''' then removes it locally.
    ''' </summary>
    Private Sub cmdDeleteContract_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeleteContract.Click
        If lblImportStatus.Text <> "Import Error Status" Then
            MsgBox("This is in Import Status", MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If
        If Not Per.verifyPermission("CADMINC2") Then Exit Sub
        ' MsgBox returns a MsgBoxResult, and CStr makes it a digit string such as "1" for OK; with
        ' Option Strict off, the comparison below converts it back to a number.
        Dim response As String = CStr(MsgBox("Ok to delete contract?", _
                    MsgBoxStyle.OkCancel, _
                    Me.Text))
        Try
            If response = MsgBoxResult.Ok Then
                Dim rowNumber As Integer = Me.bmbSelectContract.Position
                If rowNumber < 0 Then Exit Sub
                Dim objServerObject As IadminCustomer
                objServerObject = CType(Activator.GetObject( _
                            GetType(IadminCustomer), locationURI), _
                 IadminCustomer)
                Dim record As New glExtTransactionsdata()
                record.intEntity = CInt(Me.dtRecords.Rows(rowNumber).Item("TransactionID"))
                record.strEntity = "SL"
                objServerObject.deleteContract(record, My.Settings.UserID, Me.m_UserS)
                ' Delete followed by AcceptChanges removes the row from Rows, so the next row
                ' moves into this Position and setContractTextPosition shows it.
                Me.dtRecords.Rows(rowNumber).Delete()
                Me.dtRecords.AcceptChanges()
                setContractTextPosition()
            End If
        Catch ex As Exception
            Me.DialogResult = Windows.Forms.DialogResult.None
            Dim message As String = Me.Text + " , Error  - delete contract "
            SharedFunctions.ErrorMsgWrite.WriteMsg(message, ex.Message, True)
            Exit Sub
        End Try
        Me.txtSelectedContractNo.Focus()
        Me.DialogResult = Windows.Forms.DialogResult.None
    End Sub
    Private Sub cmdClearContract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        clearContract()
    End Sub
    ''' <summary>
    ''' Clears only the text boxes; the status combo keeps its selection.
    ''' </summary>
    Private Sub clearContract()
        Me.txtSelectedContractNo.Clear()
        Me.txtMinQty.Clear()
        Me.txtEffectiveFrom.Clear()
        Me.txtUnitPrice.Clear()
        Me.txtEffectiveTill.Clear()
        Me.txtNotes.Clear()
        Me.txtLeadtime.Clear()
    End Sub
    ''' <summary>
    ''' Opens the item picker. Only an OK result without its cancel flag replaces the item,
    ''' description and unit used by the next new contract.
    ''' </summary>
    Private Sub lblAddNewItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddNewItem.Click
        Dim frmSelectItem As New frmSelectItemIndexOEDialog
        frmSelectItem.ShowDialog()
        If frmSelectItem.DialogResult = Windows.Forms.DialogResult.OK Then
            ' This early exit skips the DialogResult reset at the end of the method.
            If frmSelectItem.cancel = True Then frmSelectItem.Dispose() : Exit Sub
            Me.m_ItemNumber = frmSelectItem.ItemNo
            Me.m_ItemDesc = frmSelectItem.ItemDesc
            Me.m_Unit = frmSelectItem.Unit
            Me.lblNewItem.Text = "New Item: " + Me.m_ItemNumber + "   " + Me.m_ItemDesc
            NewItemCaptionText()
        End If
        frmSelectItem.Dispose()
        Me.DialogResult = Windows.Forms.DialogResult.None
    End Sub
    ''' <summary>
    ''' Caption shown while a new item is waiting for its contract.
    ''' </summary>
    Sub NewItemCaptionText()
        Me.dgCurrentContracts.CaptionText = "New Contract Item  " + Me.m_ItemNumber + "  " + Me.m_ItemDesc
    End Sub
    ''' <summary>
    ''' Same purpose as the item picker above, but uses the search form, which is given this user's
    ''' id and UserS.
    ''' </summary>
    Private Sub cmdViewAdditionalSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdditionalSearch.Click
        Cursor.Current = Cursors.WaitCursor
        Dim find As New frmInvSearch1
        find.UserID = Me.m_UserID
        find.UserS = Me.m_UserS
        find.ShowDialog()
        If find.DialogResult = Windows.Forms.DialogResult.OK Then
            If find.Cancel = True Then find.Dispose() : Exit Sub
            Me.m_ItemNumber = find.findItem
            Me.m_ItemDesc = find.ItemDesc
            Me.m_Unit = find.itemUnit
            Me.dgCurrentContracts.CaptionText = "New Item Contract: " + Me.m_ItemNumber + "   " + Me.m_ItemDesc
            Me.lblNewItem.Text = "New Item: " + Me.m_ItemNumber + "   " + Me.m_ItemDesc

        End If
        find.Dispose()
        Me.DialogResult = Windows.Forms.DialogResult.None
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        Dim copyObject As New pmsPrintFunctions.CopyToClipBoard
        ' Copies the grid's bound table in the CopyToClipBoard format; the True argument keeps the
        ' data on the clipboard after the application exits.
        Clipboard.SetDataObject(copyObject.CopyToClipBoard(CType(dgCurrentContracts.DataSource, DataTable)), True)
        Exit Sub
    End Sub
    ''' <summary>
    ''' Builds a blank import template from dtTemplate's visible column names and hands it to the
    ''' worksheet printer.
    ''' </summary>
    Private Sub cmdTemplateExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim excelTemplate As New pmsPrintFunctions.ExcelPrintData
        Dim i As Integer
        Dim templateDetails As New ArrayList
        For i = 0 To dtTemplate.Columns.Count - 1
            If Me.dtTemplate.Columns(i).ColumnMapping <> MappingType.Hidden Then
                templateDetails.Add(dtTemplate.Columns(i).ColumnName)
            End If
        Next
        excelTemplate.ImportTemplate(templateDetails)
    End Sub
    ''' <summary>
    ''' Same column list as the worksheet template, but placed on the clipboard in the
    ''' CopyToClipBoard import format.
    ''' </summary>
    Private Sub cmdTemplateCSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim copyObject As New pmsPrintFunctions.CopyToClipBoard
        Dim i As Integer
        Dim templateDetails As New ArrayList
        For i = 0 To dtTemplate.Columns.Count - 1
            If Me.dtTemplate.Columns(i).ColumnMapping <> MappingType.Hidden Then
                templateDetails.Add(dtTemplate.Columns(i).ColumnName)
            End If
        Next
        Clipboard.SetDataObject(copyObject.importTemplate(templateDetails), True)
        Exit Sub

    End Sub
    ''' <summary>
    ''' Defines the template columns as text: ContractNo, ItemNumber, Description, UnitPrice and
    ''' MinQty.
    ''' </summary>
    Private Sub templateSchema()
        dtTemplate.Columns.Add("ContractNo", GetType(System.String))
        dtTemplate.Columns.Add("ItemNumber", GetType(System.String))
        dtTemplate.Columns.Add("Description", GetType(System.String))
        dtTemplate.Columns.Add("UnitPrice", GetType(System.String))
        dtTemplate.Columns.Add("MinQty", GetType(System.String))
    End Sub
	''' <summary>
	''' CSV import needs no sheet name; the worksheet import below refuses to run without one.
	''' </summary>
	Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        selectfileImport("csv")
    End Sub
	Private Sub ToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem2.Click
        If Me.txtWorkSheetName.Text = "" Then
            MessageBox.Show("Work sheet name must be specified", "Excel Import", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        selectfileImport("xls")
    End Sub
    ''' <summary>
    ''' Replaces dtRecords with rows from the chosen file, fills the fields the file does not supply
    ''' from the edit controls, and then checks each row against the server and the format rules,
    ''' recording problems as column errors rather than rejecting rows.
    ''' </summary>
    Private Sub selectfileImport(ByVal filetype As String)
        Cursor.Current = Cursors.WaitCursor
        Dim dtContract As New DataTable
        Dim Status As String = ""
        Dim StatusID As Integer
        Try
            Dim expireDate As Date
            Try
                ' Any text CDate cannot parse, an empty box included, falls back to the current
                ' date and time; every imported row gets this value as EffectiveFrom.
                expireDate = CDate(Me.txtEffectiveFrom.Text)
            Catch
                expireDate = Now
            End Try

            Status = ""
            ' The status chosen in the combo is stamped on every imported row, so a selection is
            ' required before any file is read.
            If Me.cmbContractStatus.SelectedIndex < 0 Then
                MsgBox("Contract Status Default must be specified first.")
                Exit Sub
            Else
                Status = CType(Me.cmbContractStatus.SelectedItem, String)
                If Me.cmbContractStatus.SelectedItem.ToString = "Active" Then
                    StatusID = 22
                ElseIf Me.cmbContractStatus.SelectedItem.ToString = "InActive" Then
                    StatusID = 23
                End If
            End If
            ' The table is cleared before the file dialog opens, so cancelling the dialog leaves
            ' an empty grid and an error summary of zero lines.
            Me.dtRecords.Clear()
            dgContractCaptionText()
           
            If filetype = "csv" Then

                Dim dlg As New OpenFileDialog
                dlg.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                dlg.FilterIndex = 2
                If dlg.ShowDialog() = DialogResult.OK Then
                    Dim myRead As System.IO.StreamReader = New System.IO.StreamReader(dlg.OpenFile)
                    If myRead Is Nothing Then
                        MessageBox.Show("No data loaded", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    Else
                        Dim data As String = myRead.ReadToEnd
                        myRead.Close()
                        Me.dtRecords.BeginLoadData()
                        Dim verifyDataPackets As New System.Text.RegularExpressions.Regex("^([^,]+),([^,]\s*)$")
                        ' Multiline makes ^ and $ match at each line, so a line is taken only when
                        ' it has exactly five comma-separated fields with a non-empty second
                        ' field; lines with a different field count are skipped.
                        Dim pattern As String = "^([^,]*),([^,]+),([^,]*),([^,]*),([^,]*)$"
                        Dim dataPacketElement As System.Text.RegularExpressions.Match
                        ' A file with no line of the five-field shape is rejected as a whole.
                        If System.Text.RegularExpressions.Regex.Matches(data, pattern, System.Text.RegularExpressions.RegexOptions.Multiline).Count = 0 Then
                            MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            Me.dtRecords.EndLoadData()
                            Exit Sub
                        End If
                        For Each dataPacketElement In System.Text.RegularExpressions.Regex.Matches(data, pattern, System.Text.RegularExpressions.RegexOptions.Multiline)
                            ' A line whose second field is literally ItemNumber is treated as the
                            ' header and skipped.
                            If dataPacketElement.Groups(2).Value.ToString <> "ItemNumber" Then
                                Dim rowValues() As Object
                                ' LoadDataRow fills columns by position, so these seven values (a
                                ' leading 0, the five fields with a fixed 1 before the last one)
                                ' land in dtRecords' first seven columns in the server table's
                                ' column order. TrimEnd removes trailing spaces and the carriage
                                ' return that $ leaves in the last field: "C1,IT1,Bolt,2.50,10\r"
                                ' gives 10.
                                rowValues = New Object() {0, _
                                                  dataPacketElement.Groups(1).Value.ToString, _
                                                  dataPacketElement.Groups(2).Value.ToString.TrimEnd, _
                                                  dataPacketElement.Groups(3).Value.TrimEnd, _
                                                  dataPacketElement.Groups(4).Value.TrimEnd, _
                                                  1, _
                                                  dataPacketElement.Groups(5).Value.TrimEnd}

                                ' With False the rows stay in the Added state rather than being
                                ' accepted.
                                Me.dtRecords.LoadDataRow(rowValues, False)
                            End If
                        Next
                        ' Any exception from ending the load mode is ignored, so the rows already
                        ' loaded stay in the table.
                        Try
                            Me.dtRecords.EndLoadData()
                        Catch
                        End Try
                    End If
                End If
            ElseIf filetype = "xls" Then
                Dim dlg As New OpenFileDialog
                dlg.Filter = "All files (*.*)|*.*|Excel files (*.xls)|*.xls"
                dlg.FilterIndex = 2
                If dlg.ShowDialog() = DialogResult.OK Then
                    ' HDR=YES makes the sheet's first row the column names, and Fill matches data
                    ' to dtRecords by those names, so the headers must match the grid's column
                    ' names; MAXSCANROWS=16 limits how many rows are scanned to guess column
                    ' types.
                    Dim ConnectionString As String = "Provider=Microsoft.Jet.OLEDB.4.0;" + "Data Source=" + dlg.FileName + ";Extended Properties=""Excel 8.0;HDR=YES;MAXSCANROWS=16;"";"
                    Dim objConn As New System.Data.OleDb.OleDbConnection(ConnectionString)
                    ' Any "]" is removed from the sheet name before "$" is appended inside the
                    ' brackets; for example, Prices becomes [Prices$].
                    Dim excelAdapter As New System.Data.OleDb.OleDbDataAdapter("Select * from [" + Me.txtWorkSheetName.Text.Replace("]", "") + "$]", ConnectionString)
                    objConn.Open()
                    Try
                        ' Fill appends the sheet rows to the already cleared dtRecords; Finally
                        ' closes the connection whether or not the fill succeeds.
                        excelAdapter.Fill(Me.dtRecords)
                    Finally
                        objConn.Close()
                    End Try
                End If


            End If
            ' Two proxies on the same URI: IitemIndex for item lookups and IadminCustomer for
            ' contract-number lookups.
            Dim objServerObject As IitemIndex
            objServerObject = CType(Activator.GetObject( _
                                GetType(IitemIndex), locationURI), _
                                IitemIndex)
            Dim dtItemGrid As New DataTable
            ' Select with no filter returns a snapshot array of the rows, so the loop works over a
            ' fixed list while it edits them.
            Dim importedRows() As DataRow = Me.dtRecords.Select
            Dim importedRow As DataRow
            Dim objSrvrId As IadminCustomer
            objSrvrId = CType(Activator.GetObject( _
                            GetType(IadminCustomer), locationURI), _
                            IadminCustomer)


            For Each importedRow In importedRows

                ' Missing values become defaults, so a blank price is checked as 1.00 and a blank
                ' minimum quantity as 1.
                If IsDBNull(importedRow("ContractNo")) Then importedRow("ContractNo") = ""
                If IsDBNull(importedRow("ItemNumber")) Then importedRow("ItemNumber") = ""
                If IsDBNull(importedRow("Description")) Then importedRow("Description") = ""
                If IsDBNull(importedRow("UnitPrice")) Then importedRow("UnitPrice") = "1.00"
                If IsDBNull(importedRow("MinQty")) Then importedRow("MinQty") = "1"

                ' Lead time is taken from the edit box for every row, or 1 when the box is empty.
                If Me.txtLeadtime.Text = "" Then
                    importedRow("LeadTime") = 1
                Else
                    importedRow("LeadTime") = Me.txtLeadtime.Text
                End If
                importedRow("EffectiveFrom") = expireDate
                importedRow("EffectiveTill") = ""
                importedRow("Status") = Status
                importedRow("StatusID") = StatusID.ToString
                importedRow("Notes") = ""

                dtItemGrid.Clear()
                ' No matching item marks the row; otherwise the item's Units value fills the row's
                ' Unit.
                dtItemGrid = objServerObject.verifyItemNumber( _
                                CType(importedRow("ItemNumber"), String), My.Settings.UserID, Me.m_UserS).Copy
                If dtItemGrid.Rows.Count = 0 Then
                    importedRow.SetColumnError("ItemNumber", "Item not valid")
                Else
                    importedRow("Unit") = dtItemGrid.Rows(0).Item("Units")
                End If

                ' SetColumnError replaces any earlier message for the same column: an item that is
                ' not found and contains a space ends up showing only the white space message.
                If Not SharedFunctions.verifyWhiteSpace.hasNoWhiteSpace(CType(importedRow("ItemNumber"), String)) Then
                    importedRow.SetColumnError("ItemNumber", "White space is not permitted")
                End If

                If Not SharedFunctions.verifyDecimal.valid(CType(importedRow("UnitPrice"), String)) Then
                    importedRow.SetColumnError("UnitPrice", "Price must be in ##.00 format")
                End If

                If Not SharedFunctions.WholeNumber.valid(CType(importedRow("MinQty"), String)) Then
                    importedRow.SetColumnError("MinQty", "Min Qty must be a whole number")
                End If


                Try
                    'erase previous attempt
                    dtContract.Clear()
                    ' Any returned row means the contract number is already used on the server.
                    dtContract = objSrvrId.verifyContractNo(CType(importedRow("ContractNo"), String), My.Settings.UserID, Me.m_UserS).Copy
                Catch ex As Exception
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Dim message As String = Me.Text + " , Error  - unable to verify new contract "
                    SharedFunctions.ErrorMsgWrite.WriteMsg(message, ex.Message, True)
                    ' A lookup failure marks this row's ContractNo as unverified, and the pass
                    ' continues with the next row.
                    importedRow.SetColumnError("ContractNo", "Contract no could not be verified")
                    Continue For
                End Try
                If dtContract.Rows.Count > 0 Then
                    importedRow.SetColumnError("ContractNo", "Contract no exists")
                End If
                ' Checked last, so an empty number shows "must be specified" even if the lookup
                ' above set another message.
                If importedRow("ContractNo") = "" Then
                    importedRow.SetColumnError("ContractNo", "Contract no must be specified")

                End If
            Next
        Catch ex As Exception
            ' Reached when reading the file or any lookup outside the per-row contract check
            ' throws.
            Dim message As String = "Unable to read file. Check if used by another application. "
            SharedFunctions.ErrorMsgWrite.WriteMsg(message, ex.Message, True)
            ' The rows were not all checked, so the preview is not kept for editing or saving.
            Me.dtRecords.Clear()
            dgContractCaptionText()
            Exit Sub
        End Try
        ' Re-fetches the currency manager for dtRecords so navigation follows the new rows.
        Me.bmbSelectContract = Me.BindingContext(Me.dtRecords)

        dgContractCaptionText()
        ' Writes the error summary into lblImportStatus, which also blocks the single-contract
        ' buttons until the import is cleared.
        setErrorStatus()
    End Sub
    ''' <summary>
    ''' Sends the whole imported table to insertContract in one call, after confirmation, and only
    ''' when no row carries a column error.
    ''' </summary>
    Private Sub cmdSaveImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveNewItems.Click
        Dim response As String = CStr(MsgBox("Save new price data?", _
                     MsgBoxStyle.OkCancel, _
                     Me.Text))
        If response = MsgBoxResult.Ok Then
            ' HasErrors is true while any row has a column error; rows can be removed with the
            ' remove button, or the import cleared, before trying again.
            If Me.dtRecords.HasErrors Then
                MsgBox("Errors must be cleared before saving", MsgBoxStyle.OkOnly, Me.Text)
                Exit Sub
            Else
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
            If Me.DialogResult = Windows.Forms.DialogResult.OK Then
                Cursor.Current = Cursors.WaitCursor
                Try
                    Dim objServerObject As IadminCustomer
                    objServerObject = CType(Activator.GetObject( _
                        GetType(IadminCustomer), locationURI), IadminCustomer)


                        Dim record As New dtDSParameters

                        record.AccountID = Me.m_AccountID
                        record.strEntity = "SL"
                        ' A copy of the full table goes as GeneralPurpose, the same parameter the
                        ' single add uses for its one-row table.
                        record.GeneralPurpose = Me.dtRecords.Copy
                        Dim ItemPriceID As Integer
                        Dim itempricedata As dtDSParameters
                        itempricedata = objServerObject.insertContract(record, My.Settings.UserID, Me.m_UserS)
                        ItemPriceID = itempricedata.intEntity
                        ' After saving, the item is cleared so a new single contract needs a fresh
                        ' item pick, and the emptied table is summarised as zero error lines.
                        Me.m_ItemNumber = ""
                        Me.dtRecords.Clear()
                        setErrorStatus()
                        dgContractCaptionText()
                        Me.lblImportRecordsStatus.Text = "Saved"

                Catch ex As Exception
                    Dim Message As String = Me.Text + " , Error  - unable to insert new Contracts "
                    SharedFunctions.ErrorMsgWrite.WriteMsg(Message, ex.Message, True)
                    Me.DialogResult = Windows.Forms.DialogResult.None
                    Exit Sub
                End Try
                Me.DialogResult = Windows.Forms.DialogResult.None
            End If
        End If
    End Sub
    ''' <summary>
    ''' Empties the grid and restores the starting status text, which re-enables the single-contract
    ''' add, update and delete buttons.
    ''' </summary>
    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.dtRecords.Clear()
        dgContractCaptionText()
		Me.lblImportStatus.Text = "Import Error Status"
	End Sub
    Private Sub cmdTemplateExcelUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim excelTemplate As New pmsPrintFunctions.ExcelPrintData
        Dim i As Integer
        Dim templateDetails As New ArrayList
        For i = 0 To dtTemplate.Columns.Count - 1
            If Me.dtTemplate.Columns(i).ColumnMapping <> MappingType.Hidden Then
                templateDetails.Add(dtTemplate.Columns(i).ColumnName)
            End If
        Next
        excelTemplate.ImportTemplate(templateDetails)
    End Sub
    ''' <summary>
    ''' Counts rows with any error and, separately, rows with ItemNumber, UnitPrice and MinQty
    ''' errors. ContractNo errors count only toward the total: one row with item and price errors
    ''' plus one with only a contract error gives "Error lines: 2", ItemNumber 1, Unit Price 1, Min
    ''' Qty 0.
    ''' </summary>
    Private Sub setErrorStatus()
        Dim row As Integer = 0
        Dim errorTotal As Integer = 0
        Dim ItemErrors As Integer = 0
        Dim UnitPriceErrors As Integer = 0
        Dim MinQtyErrors As Integer = 0
        For row = 0 To Me.dtRecords.Rows.Count - 1
            If Me.dtRecords.Rows(row).HasErrors Then
                errorTotal = errorTotal + 1
                ' GetColumnError returns an empty string when the column has no error, so any
                ' message compares greater than "".
                If Me.dtRecords.Rows(row).GetColumnError("ItemNumber") > "" Then ItemErrors = ItemErrors + 1
                If Me.dtRecords.Rows(row).GetColumnError("UnitPrice") > "" Then UnitPriceErrors = UnitPriceErrors + 1
                If Me.dtRecords.Rows(row).GetColumnError("MinQty") > "" Then MinQtyErrors = MinQtyErrors + 1

            End If
        Next
        Me.lblImportStatus.Text = "Error lines:  " + errorTotal.ToString + "   Column Errors - ItemNumber: " + ItemErrors.ToString + "   Unit Price: " + UnitPriceErrors.ToString + "   Min Qty: " + MinQtyErrors.ToString
    End Sub
    ''' <summary>
    ''' Uses its own permission code and is not blocked by the import status. The request carries
    ''' the AccountID and no TransactionID, and the local table is emptied once the server call
    ''' returns.
    ''' </summary>
    Private Sub cmdDeleteAllContracts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteAllContracts.Click
        If Not Per.verifyPermission("SADMINC2") Then Exit Sub
        Dim response As String = CStr(MsgBox("Delete all existing contracts?", _
                         MsgBoxStyle.OkCancel, _
                         Me.Text))
        If response = MsgBoxResult.Ok Then
            Cursor.Current = Cursors.WaitCursor
            Try

                Dim objServerObject As IadminCustomer
                objServerObject = CType(Activator.GetObject( _
                                    GetType(IadminCustomer), locationURI), _
                                    IadminCustomer)
                Dim record As New glExtTransactionsdata()
                record.AccountID = Me.m_AccountID
                record.strEntity = "SL"
                objServerObject.deleteContract(record, My.Settings.UserID, Me.m_UserS)
                Me.dtRecords.Clear()
            Catch ex As Exception
                Dim Message As String = Me.Text + " , Error  - unable to delete selected Contract. "
                SharedFunctions.ErrorMsgWrite.WriteMsg(Message, ex.Message, True)
                Exit Sub
            End Try
            dgContractCaptionText()
        End If
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    ''' <summary>
    ''' Drops the grid's current row from the table, for example an error row from an import, and
    ''' then recounts the errors so the summary and HasErrors follow.
    ''' </summary>
    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnremoveImport.Click
        If Me.dtRecords.Rows.Count = 0 Then Exit Sub

        Dim currentRow As Integer = Me.dgCurrentContracts.CurrentRowIndex
        If currentRow < 0 Then Exit Sub
        ' AcceptChanges after Delete removes the row from Rows, so it is not sent with a later
        ' save.
        Me.dtRecords.Rows(currentRow).Delete()
        Me.dtRecords.AcceptChanges()
        setErrorStatus()
        dgContractCaptionText()
    End Sub
    ''' <summary>
    ''' The help form is shown modeless and owned by this form, so it stays above this form and
    ''' closes with it.
    ''' </summary>
    Private Sub HelpToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripButton.Click
        Dim frmHelpSBL As New frmHelpDLG
        frmHelpSBL.Show()
        Me.AddOwnedForm(frmHelpSBL)
    End Sub
    ''' <summary>
    ''' Returns OK to the caller and closes the dialog.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
