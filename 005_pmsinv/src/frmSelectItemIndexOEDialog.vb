' A modal item picker that searches the inventory index through remote service objects, lets the
' user step through pages of results, and on OK copies the current row's fields into public
' members for the caller to read. dtIndex holds the current result rows and bmbIndex tracks the
' current row. indexBindings copies that row into the controls and loadpage fills the detail list
' for the active tab. A caller may fill dtIndex before showing the form; otherwise Load searches
' with the restored item number. On close, the last item number, the details checkbox and the
' recent-search list are saved for the next opening.
Imports System.Drawing.Color
Imports Microsoft.Win32

Public Class frmSelectItemIndexOEDialog

    ''' <summary>
    ''' Current result rows. Searches replace this object rather than refill it, so bmbIndex must be
    ''' fetched again from BindingContext after each replacement.
    ''' </summary>
    Public dtIndex As New DataTable
    ''' <summary>
    ''' ItemNo through TaxCodeID are filled by cmdLoadItem_Click from the current dtIndex row when
    ''' OK is pressed, for the caller to read after the dialog closes.
    ''' </summary>
    Public ItemNo As String
    Public ItemDesc As String
    Public LevelsID As Integer
    Public NonStock As Boolean
    Public BuildBuy As String = ""
    Public CategoryID As Integer
    ''' <summary>
    ''' Set only when OK is pressed with the stock details tab active and a location line selected;
    ''' loadpage resets StoreName and StoreLocation to empty on every call.
    ''' </summary>
    Public StoreName As String
    Public StoreLocation As String
    Public LotReference As String
    Public ProcessID As String
    Private locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    Private m_UserID As Integer
    ''' <summary>
    ''' Item categories: table 0 feeds cmbCategory. Loaded from the local XML copy when present,
    ''' otherwise from the server.
    ''' </summary>
    Public dsAttributesCache As New DataSet
    ''' <summary>
    ''' Ready flag. indexBindings and findItem set it to 0 while they write to controls, so the
    ''' cmbItemNo and cmbCategory change handlers exit early instead of starting a new search, then
    ''' set it back to 1.
    ''' </summary>
    Private lf As Integer
    ''' <summary>
    ''' Stock analysis for one item: table 0 holds the item, table 1 its child items and table 2
    ''' similar items. The first row's ItemNumber tells loadStockAnalysis which item is cached.
    ''' </summary>
    Private dsStockAnalysisCache As New DataSet
    Public Unit As Integer
    Public UnitDesc As String
    Public LotSizeLower As Integer
    Public TaxCodeID As Integer
    ''' <summary>
    ''' Location rows for the current item. Each row matches the ListBoxItems line at the same
    ''' index, and cmdLoadItem_Click relies on that.
    ''' </summary>
    Private dtLoc As New DataTable
    ''' <summary>
    ''' Cancel also sets DialogResult to OK, so this flag is the only way a caller can tell a cancel
    ''' from a selection.
    ''' </summary>
    Public cancel As Boolean = False
    Private m_UserS As String
    Private viewDetails As Integer

    ''' <summary>
    ''' m_UserS is passed as the second argument of each remote call here.
    ''' </summary>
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

    ''' <summary>
    ''' Order matters: the history list is loaded before the saved item number is restored, and the
    ''' attributes before loadValueRanges binds their table 0.
    ''' </summary>
    Private Sub frmSelectItemIndexOEDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The / operator yields a Double, which is rounded on assignment: a 1920 wide screen and
        ' an 805 wide form give 557.5, which becomes 558.
        Left = (Screen.PrimaryScreen.Bounds.Width - Width) / 2
        Top = (Screen.PrimaryScreen.Bounds.Height - Height) / 2
        loadSearchHistory() ' get most recently selected searched for items
        loadAttributes()
        loadValueRanges() 'value ranges for Stock Item Index
        Dim OERegkey As Microsoft.Win32.RegistryKey
        ' The saved item number is used only when the caller has not already put text in the box.
        ' If the key exists but has no ItemNumber value, the default 0 becomes the text "0".
        If cmbItemNo.Text = "" Then
            Try
                OERegkey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\InvItemIndexOE", False)  'not within using code block as need the key value to persist after registry if closed
                If Not OERegkey Is Nothing Then
                    cmbItemNo.Text = CType(OERegkey.GetValue("ItemNumber", 0), String) 'start item number
                End If
                OERegkey.Close()
            Catch ex As Exception
                ' Reached when the key cannot be read, so the search starts from empty text.
                cmbItemNo.Text = "" 'start item number
            End Try
        End If
        Dim OEPositionRegkey As Microsoft.Win32.RegistryKey
        Dim restorePosition As Integer 'view details position
        Try
            OEPositionRegkey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\InvItemIndexOE", False)  'not within using code block as need the key value to persist after registry if closed
            If Not OEPositionRegkey Is Nothing Then
                ' savePosition stores CInt of a Boolean as a string, so "-1" reads back as -1, and
                ' any nonzero Integer assigned to Checked gives True.
                restorePosition = CType(OEPositionRegkey.GetValue("Position", 0), Integer) 'Details position
                CheckAdditionalDetails.Checked = restorePosition
            End If
            OEPositionRegkey.Close()
        Catch ex As Exception
            viewDetails = 0 'default Details position
        End Try
        ' The caller supplied rows. Find returns -1 when the text is not among the sorted item
        ' numbers, which sends the position to 0.
        If dtIndex.Rows.Count > 0 Then 'table returned from other form 
            bmbIndex = Me.BindingContext(dtIndex)
            Dim dtView As New DataView(dtIndex)  'get view of returned table ( may have receieved first item on received table from other form )
            dtView.Sort = "ItemNumber"  'sort on item number
            If dtView.Find(cmbItemNo.Text) < 0 Then
                bmbIndex.Position = 0 'in case item number text box has not been cleared
            Else
                bmbIndex.Position = dtView.Find(cmbItemNo.Text)
            End If
        Else
            ' No rows were supplied, so the server is searched. bmbIndex is still Nothing if that
            ' search found nothing or failed, which is why it is bound here.
            findItem(False)
            setInvFocus()
            If bmbIndex Is Nothing Then bmbIndex = Me.BindingContext(dtIndex)
        End If
        indexBindings() 'load item specific details
        If CheckAdditionalDetails.Checked Then 'load additional item details if selected
            loadpage()
        End If
        setInvFocus() 'set focus on appropriate item specifier 
        ' indexBindings may already have set this during the search above; here it is set
        ' unconditionally once loading ends.
        lf = 1 'flag to indicate form fully loaded
        toolTips()
    End Sub
    ''' <summary>
    ''' The local XML file is preferred. If it is missing or unreadable, the server copy is fetched
    ''' and the file is rewritten, so deleting the file forces a refresh.
    ''' </summary>
    Private Sub loadAttributes()
        Cursor.Current = Cursors.WaitCursor
        Try
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\inv_attributes.xml") Then
                dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml")
            Else
                getItemValueRangesDB()
            End If
        Catch ex As Exception
            Dim MsgTxt As String = Me.Text & " , Error  - unable to read attributes file  "
            ErrorMsgWrite.WriteMsg(MsgTxt, ex.Message, True)
            getItemValueRangesDB()
        End Try
    End Sub
    ''' <summary>
    ''' Replaces the category cache with the server's copy and saves it with its schema, so the next
    ''' ReadXml restores the same tables and column types. A failed save is logged and the in-memory
    ''' copy is kept.
    ''' </summary>
    Private Sub getItemValueRangesDB()
        Try
            dsAttributesCache.Clear()
            Dim IAdmin As rem_gen.Iadministration = CType(Activator.GetObject(GetType(rem_gen.Iadministration), locationURI), rem_gen.Iadministration)
            dsAttributesCache = IAdmin.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy
            Try
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml", XmlWriteMode.WriteSchema)
            Catch ex As Exception
                Dim MsgText As String = "Refresh , Error  - unable to save attributes locally  "
                ErrorMsgWrite.WriteMsg(MsgText, ex.Message, True)
            End Try
        Catch ex As Exception
            Dim MsgText As String = "Refresh , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(MsgText, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' A new ToolTip component is created on each call; Load calls this once, as its last step.
    ''' </summary>
    Private Sub toolTips()
        Dim toolTip1 As New ToolTip()
        toolTip1.ShowAlways = True ' Set up the ToolTip text for the object.
        toolTip1.AutoPopDelay = 5000 ' Set up the delays for the ToolTip.
        toolTip1.InitialDelay = 500
        toolTip1.SetToolTip(cmdFind, "Find")
        toolTip1.SetToolTip(cmdPrevious, "Previous")
        toolTip1.SetToolTip(cmdNext, "Next")
        toolTip1.SetToolTip(cmdOK, "OK")
        toolTip1.SetToolTip(cmdCancel, "Cancel")
    End Sub
    ''' <summary>
    ''' Each line of the history file becomes one dropdown entry in file order, which savePosition
    ''' writes most recent first.
    ''' </summary>
    Private Sub loadSearchHistory()
        Try
            Dim sr As New IO.StreamReader(My.Application.Info.DirectoryPath & "\OE99.txt", True) 'open file, true - detect byte order marks
            cmbItemNo.BeginUpdate()
            While sr.Peek() <> -1 'is there any data to read?
                cmbItemNo.Items.Add(sr.ReadLine()) ' read until next line - crLf
            End While
            cmbItemNo.EndUpdate()
            sr.Close()
        Catch ex As Exception
            'error on first run - OE99.txt file does not exist
        End Try
    End Sub
    ''' <summary>
    ''' DataSource is assigned after DisplayMember and ValueMember so the binding picks up both. If
    ''' the cache has no tables, Tables(0) throws, and the error is logged with False returned.
    ''' </summary>
    Private Function loadValueRanges() As Boolean
        Try
            cmbCategory.DisplayMember = "ItemType"
            cmbCategory.ValueMember = "ItemTypeID"
            cmbCategory.DataSource = dsAttributesCache.Tables(0)
        Catch ex As Exception
            Dim MsgText As String = Me.Text & " , Error  - unable to load attributes "
            ErrorMsgWrite.WriteMsg(MsgText, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Copies the current row into the search and detail controls, then refreshes the tab list.
    ''' With a negative position nothing changes and the function returns its default False.
    ''' </summary>
    Private Function indexBindings() As Boolean
        Dim li_pos As Integer = bmbIndex.Position
        If Not li_pos < 0 Then
            Try
                lf = 0
                ' Changing the category raises cmbCategory_SelectedIndexChanged; because lf is 0
                ' here, that handler does not clear the fields and search again.
                cmbCategory.SelectedValue = dtIndex.Rows(li_pos)("ItemTypeID")
                ' Cleared first so a non-assembly row does not keep the previous row's tick.
                CheckIsAssembly.Checked = False 'set details
                cmbItemNo.Text = dtIndex.Rows(li_pos)("ItemNumber")
                txtItemDesc.Text = dtIndex.Rows(li_pos)("ItemDesc")
                txtSupplierDesc.Text = dtIndex.Rows(li_pos)("SupplierDesc")
                CheckBoxDiscontinued.Checked = dtIndex.Rows(li_pos)("Discontinued")
                chkServiceItem.Checked = dtIndex.Rows(li_pos)("NonStock")
                ' BuildBuyID is used directly as a list index, so the combo's entries must be in
                ' id order: an id of 1 selects the second entry.
                cmbBuildBuy.SelectedIndex = dtIndex.Rows(li_pos)("BuildBuyID")
                If dtIndex.Rows(li_pos)("LevelsID") = 0 Then 'its an assembly
                    CheckIsAssembly.Checked = True 'set details
                End If
                lf = 1
            Catch ex As Exception
                Dim MsgTxt As String = Me.Text & " , Error  - Unable to read Item Index Details  "
                ErrorMsgWrite.WriteMsg(MsgTxt, ex.Message, True)
                ' lf is restored on the error path too; otherwise both change handlers would stay
                ' disabled.
                lf = 1
                Return False
            End Try
            loadpage() 'active tab with additional sub form
            Return True
        End If
    End Function
    ''' <summary>
    ''' Each sort radio marks itself, re-sorts the rows on its column while keeping the same record
    ''' current, then refreshes the controls and focus.
    ''' </summary>
    Private Sub RadioItemNumber_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioItemNumber.Click
        RadioItemNumber.Checked = True
        IndexSort()
        indexBindings()
        setInvFocus()
    End Sub
    Private Sub RadioDesc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioDesc.Click
        RadioDesc.Checked = True
        IndexSort()
        indexBindings()
        setInvFocus()
    End Sub
    Private Sub RadioSupplier_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioSupplier.Click
        RadioSupplier.Checked = True
        IndexSort()
        indexBindings()
        setInvFocus()
    End Sub
    ''' <summary>
    ''' BindingContext returns a separate manager for each data source object, so this is reassigned
    ''' wherever dtIndex is replaced.
    ''' </summary>
    Private WithEvents bmbIndex As BindingManagerBase
    ''' <summary>
    ''' Remembers the current row's value in the newly chosen column, sorts a copy of the table,
    ''' then makes the first row with that value current. With two rows sharing a description, the
    ''' one that sorts first becomes current.
    ''' </summary>
    Private Sub IndexSort()
        If bmbIndex Is Nothing Then
            Exit Sub
        End If
        Dim position As Integer
        Dim li_pos As Integer
        li_pos = bmbIndex.Position
        If li_pos < 0 Then
            Exit Sub
        End If
        Dim colValue As String = ""
        If RadioItemNumber.Checked = True Then
            position = 0
            colValue = CType(dtIndex.Rows(li_pos)("ItemNumber"), String)
        ElseIf RadioDesc.Checked = True Then
            position = 1
            colValue = CType(dtIndex.Rows(li_pos)("ItemDesc"), String)
        ElseIf RadioSupplier.Checked = True Then
            position = 2
            colValue = CType(dtIndex.Rows(li_pos)("SupplierDesc"), String)
        End If
        ' SortTable gets 0, 1 or 2, matching the checked radio.
        dtIndex = SharedFunctions.tableSort.SortTable(dtIndex, position, True, Nothing).Copy
        ' If no row matches, the For loop ends with li_pos equal to the row count; for 10 rows
        ' that is 10.
        For li_pos = 0 To dtIndex.Rows.Count - 1
            If RadioItemNumber.Checked = True Then
                If dtIndex.Rows(li_pos)("ItemNumber") = colValue Then
                    Exit For
                End If
            ElseIf RadioDesc.Checked = True Then
                If dtIndex.Rows(li_pos)("ItemDesc") = colValue Then
                    Exit For
                End If
            ElseIf RadioSupplier.Checked = True Then
                If dtIndex.Rows(li_pos)("SupplierDesc") = colValue Then
                    Exit For
                End If
            End If
        Next
        bmbIndex = Me.BindingContext(dtIndex)
        bmbIndex.Position = li_pos
        setInvFocus()
    End Sub
    ''' <summary>
    ''' At the first row, the server is asked for the previous page, with direction 0; otherwise the
    ''' handler just steps back.
    ''' </summary>
    Private Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        If bmbIndex.Position = 0 Then
            getNext(0)
        Else
            bmbIndex.Position -= 1
        End If
        indexBindings()
        setInvFocus()
    End Sub
    Private Sub cmdMoveForward_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        ' For 20 rows, position 19 equals Count - 1, so the next page is fetched with direction 1.
        If bmbIndex.Position = bmbIndex.Count - 1 Then
            getNext(1)
        Else
            bmbIndex.Position += 1
        End If
        indexBindings()
        setInvFocus()
    End Sub
    Private Sub cmbItemNo_Keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbItemNo.KeyDown
        If e.KeyCode = Keys.Enter Then
            findItem(False)
            setInvFocus()
        End If
    End Sub
    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        findItem(False)
        setInvFocus()
    End Sub
    ''' <summary>
    ''' A history entry picked from the dropdown switches to item number search. The handler does
    ''' nothing while lf is 0, because the text is being set in code.
    ''' </summary>
    Private Sub cmbItemNo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbItemNo.SelectedIndexChanged
        If cmbItemNo.Items.Count = 0 Then
            Exit Sub
        End If
        If lf = 0 Then 'form not fully loaded
            Exit Sub
        End If
        RadioItemNumber.Checked = True
        findItem(True)
    End Sub
    ''' <summary>
    ''' Searches the server on the field that matches the checked radio. With rows found, it
    ''' replaces dtIndex, makes row 0 current and moves the search text to the top of the history.
    ''' With none, it shows a message and leaves the index as it was. On an exception, it logs and
    ''' returns before resetting focus.
    ''' </summary>
    Private Sub findItem(ByVal fromIndex As Boolean)
        Cursor.Current = Cursors.WaitCursor
        Dim dtRecord As New DataTable
        Try
            Dim IInventory As rem_gen.IitemIndex = CType(Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI), rem_gen.IitemIndex)
            If RadioItemNumber.Checked = True Then
                dtRecord = IInventory.loadItemIndex(My.Settings.UserID, m_UserS, cmbItemNo.Text, "", "", 0, 1, 0, 1).Copy 'find
            ElseIf RadioDesc.Checked = True Then
                dtRecord = IInventory.loadItemIndex(My.Settings.UserID, m_UserS, "", txtItemDesc.Text, "", 1, 1, 0, 1).Copy
            ElseIf RadioSupplier.Checked = True Then
                dtRecord = IInventory.loadItemIndex(My.Settings.UserID, m_UserS, "", "", txtSupplierDesc.Text, 2, 1, 0, 1).Copy
            End If
        Catch ex As Exception
            Dim MsgTxt As String = Me.Text & " , Error  - Unable to load Item Index Details "
            ErrorMsgWrite.WriteMsg(MsgTxt, ex.Message, True)
            Exit Sub
        End Try
        If dtRecord.Rows.Count > 0 Then
            dtIndex.Clear()
            dtIndex = dtRecord.Copy
            bmbIndex = Me.BindingContext(dtIndex)
            bmbIndex.Position = 0
            lf = 0
            'make selected item, first item of item no textbox drop down list 25 max items
            Dim lastText As String = cmbItemNo.Text
            cmbItemNo.BeginUpdate()
            ' Only an entry that is currently selected is removed before the text is inserted at
            ' the top; typed text is inserted without removing a matching entry.
            If cmbItemNo.SelectedItem = lastText Then 'first item from other form finding item on index form  - is same as item in drop down list
                cmbItemNo.Items.Remove(lastText) 'restore item order
            End If
            cmbItemNo.Items.Insert(0, lastText)  'item most recent searched for first item in list
            ' At 25 entries an insert makes 26, and the last one is dropped; only one entry is
            ' removed per insert.
            If cmbItemNo.Items.Count > 25 Then
                cmbItemNo.Items.RemoveAt(cmbItemNo.Items.Count - 1) 'get rid of last one
            End If
            cmbItemNo.EndUpdate()
            indexBindings() 'load item details 
            lf = 1
        Else
            MessageBox.Show("Item not found.", "Inventory Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        setInvFocus()
    End Sub
    ''' <summary>
    ''' Highlights the search field for the active radio, gives the others the window colour and
    ''' focuses it with no text selected. If no radio is checked, nothing changes.
    ''' </summary>
    Private Sub setInvFocus()
        If RadioItemNumber.Checked = True Then
            cmbItemNo.BackColor = Color.Cornsilk
            txtItemDesc.BackColor = SystemColors.Window
            txtSupplierDesc.BackColor = SystemColors.Window
            cmbItemNo.Focus()
            cmbItemNo.SelectionLength = 0
        ElseIf RadioDesc.Checked = True Then
            cmbItemNo.BackColor = SystemColors.Window
            txtItemDesc.BackColor = Color.Cornsilk
            txtSupplierDesc.BackColor = SystemColors.Window
            txtItemDesc.Focus()
            txtItemDesc.SelectionLength = 0
        ElseIf RadioSupplier.Checked = True Then
            cmbItemNo.BackColor = SystemColors.Window
            txtItemDesc.BackColor = SystemColors.Window
            txtSupplierDesc.BackColor = Color.Cornsilk
            txtSupplierDesc.Focus()
            txtSupplierDesc.SelectionLength = 0
        End If
    End Sub
    ''' <summary>
    ''' Empties the item number and description before indexBindings refills them from the new page.
    ''' </summary>
    Private Sub clear_fields()
        cmbItemNo.Text = ""
        txtItemDesc.Clear()
    End Sub
    ''' <summary>
    ''' Fetches a page of rows next to the current search text: dir 1 moves forward and makes the
    ''' first row current, dir 0 moves back and makes the last row current. If nothing comes back
    ''' and the index is already empty, as after a category change, the empty table is bound so
    ''' bmbIndex is never left unset.
    ''' </summary>
    Private Sub getNext(ByVal dir As Integer)
        Cursor.Current = Cursors.WaitCursor
        Try
            Dim IInventory As rem_gen.IitemIndex = CType(Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI), rem_gen.IitemIndex)
            Dim findResults As New DataTable
            If RadioItemNumber.Checked = True Then
                ' The mode argument 0, 1 or 2 follows the checked radio, as in findItem.
                findResults = IInventory.loadItemIndex(My.Settings.UserID, m_UserS, cmbItemNo.Text, "", "", 0, dir, 0, 0).Copy 'find
            ElseIf RadioDesc.Checked = True Then
                findResults = IInventory.loadItemIndex(My.Settings.UserID, m_UserS, "", txtItemDesc.Text, "", 1, dir, 0, 0).Copy
            ElseIf RadioSupplier.Checked = True Then
                findResults = IInventory.loadItemIndex(My.Settings.UserID, m_UserS, "", "", txtSupplierDesc.Text, 2, dir, 0, 0).Copy
            End If
            If findResults.Rows.Count > 0 Then
                dtIndex.Clear()
                dtIndex = findResults.Copy
                clear_fields()
                bmbIndex = Me.BindingContext(dtIndex)
                indexBindings()
                If dir = 1 Then ' forwards
                    bmbIndex.Position = 0
                ElseIf dir = 0 Then ' backwards
                    bmbIndex.Position = bmbIndex.Count - 1
                End If
            Else
                If dtIndex.Rows.Count = 0 Then
                    bmbIndex = Me.BindingContext(dtIndex)
                    If dir = 0 Then ' backwards
                        bmbIndex.Position = 0
                    ElseIf dir = 1 Then ' forwards
                        bmbIndex.Position = bmbIndex.Count - 1
                    End If
                End If
            End If
        Catch ex As Exception
            Dim MsgTxt As String = Me.Text & " , Error  - Unable to load Item Index Details "
            ErrorMsgWrite.WriteMsg(MsgTxt, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' A click on the tab strip reloads the list for whichever tab is now selected.
    ''' </summary>
    Private Sub TabControl1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.Click
        loadpage()
    End Sub
    ''' <summary>
    ''' Clears the shared list and the store fields on every call, even when details are off. It
    ''' then fills the list by tab name: similar items are bound to table 2, child items are added
    ''' as plain lines from table 1, and stock details come from loadStoreLocations.
    ''' </summary>
    Private Sub loadpage()
        Cursor.Current = Cursors.WaitCursor
        StoreName = ""
        StoreLocation = ""
        ' The DataSource is removed first because the items of a bound ListBox cannot be cleared
        ' directly.
        ListBoxItems.DataSource = Nothing
        ListBoxItems.Items.Clear()
        If Not CheckAdditionalDetails.Checked Then
            Exit Sub
        End If
        If TabControl1.SelectedTab.Name = "TabPageSimilar" Then 'Similar items tab is active
            loadStockAnalysis()
            ListBoxItems.DisplayMember = "SimilarDesc"
            ListBoxItems.ValueMember = "Similar"
            ' The table-count checks guard against a cache that lacks these tables after a failed
            ' load.
            If dsStockAnalysisCache.Tables.Count > 2 Then
                ListBoxItems.DataSource = dsStockAnalysisCache.Tables(2)
            End If
        ElseIf TabControl1.SelectedTab.Name = "TabPageChildItems" Then 'Child items tab is active
            loadStockAnalysis()
            ListBoxItems.BeginUpdate()
            If dsStockAnalysisCache.Tables.Count > 1 Then
                For rw As Integer = 0 To dsStockAnalysisCache.Tables(1).Rows.Count - 1
                    ' Each line reads as child, four spaces, description, " :  ", then quantity,
                    ' for example "A100    Bracket :  4".
                    ListBoxItems.Items.Add(dsStockAnalysisCache.Tables(1).Rows(rw)("ChildItem") + "    " + dsStockAnalysisCache.Tables(1).Rows(rw)("Description") + " :  " + dsStockAnalysisCache.Tables(1).Rows(rw)("Qty").ToString)
                Next
            End If
            ListBoxItems.EndUpdate()
            If ListBoxItems.Items.Count > 0 Then
                ListBoxItems.SelectedIndex = 0
            End If
        ElseIf TabControl1.SelectedTab.Name = "TabPageStockDetails" Then 'Stock details tab is active
            loadStoreLocations()
        End If
    End Sub
    ''' <summary>
    ''' Reuses the cache when it already holds the current item, so switching between the similar
    ''' and child tabs does not fetch again. After a failed fetch, Clear has left the tables without
    ''' rows, so the lists come out empty and the next call retries.
    ''' </summary>
    Private Sub loadStockAnalysis()
        Dim li_pos As Integer = bmbIndex.Position
        If li_pos < 0 Then
            Exit Sub
        End If
        If dsStockAnalysisCache.Tables.Count > 0 Then
            If dsStockAnalysisCache.Tables(0).Rows.Count > 0 Then
                If dsStockAnalysisCache.Tables(0).Rows(0)("ItemNumber") = dtIndex.Rows(li_pos)("ItemNumber") Then
                    Exit Sub 'already got in cache
                End If
            End If
        End If
        dsStockAnalysisCache.Clear()
        Try
            Dim Iform As rem_gen.IInventoryForm = CType(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)
            dsStockAnalysisCache = Iform.stockAnalysis(dtIndex.Rows(li_pos)("ItemNumber"), My.Settings.UserID, m_UserS).Copy
        Catch ex As Exception
            Dim MsgTxt As String = Me.Text & " , Error  - unable to load Item Stock Analysis data "
            ErrorMsgWrite.WriteMsg(MsgTxt, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' A user change of category clears the search fields and rows, then fetches forward with empty
    ''' search text.
    ''' </summary>
    Private Sub cmbCategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCategory.SelectedIndexChanged
        If lf = 0 Then 'form not loaded
            Exit Sub
        End If
        cmbItemNo.Text = ""
        txtItemDesc.Text = ""
        dtIndex.Clear()
        getNext(1)
        indexBindings()
        setInvFocus()
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        cancel = True
        ' Setting DialogResult closes the modal form, which raises Closed, so the state is saved
        ' on cancel too.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
    Private Sub CheckAdditionalDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckAdditionalDetails.Click
        indexBindings() 'load item specific details
        setInvFocus()
    End Sub
    ''' <summary>
    ''' Copies the current row into the public members. If there is no current row, the dialog stays
    ''' open.
    ''' </summary>
    Private Sub cmdLoadItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim li_pos As Integer = bmbIndex.Position
        If li_pos < 0 Then
            Exit Sub
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ItemNo = dtIndex.Rows(li_pos)("ItemNumber")
        ItemDesc = dtIndex.Rows(li_pos)("ItemDesc")
        LevelsID = dtIndex.Rows(li_pos)("LevelsID")
        ProcessID = dtIndex.Rows(li_pos)("ProcessID")
        LotSizeLower = dtIndex.Rows(li_pos)("ReOrderLevel")
        Unit = dtIndex.Rows(li_pos)("Unit")
        CategoryID = dtIndex.Rows(li_pos)("ItemTypeID")
        UnitDesc = dtIndex.Rows(li_pos)("UnitDesc")
        NonStock = dtIndex.Rows(li_pos)("NonStock")
        TaxCodeID = dtIndex.Rows(li_pos)("ItemTaxCodeID")
        ' BuildBuy comes from the combo's selected entry, which indexBindings set from BuildBuyID.
        BuildBuy = cmbBuildBuy.SelectedItem
        ' Location fields are returned only when the stock tab is active; the selected line's
        ' index is the matching dtLoc row.
        If ListBoxItems.SelectedIndex >= 0 And TabControl1.SelectedTab.Name = "TabPageStockDetails" Then
            Dim ind As Integer = ListBoxItems.SelectedIndex
            StoreName = dtLoc.Rows(ind)("PlantName")
            StoreLocation = dtLoc.Rows(ind)("Location")
            LotReference = dtLoc.Rows(ind)("LotReference")
        End If
        Me.Close()
    End Sub
    ''' <summary>
    ''' Fetches the current item's store locations and lists each as plant, location, code and
    ''' quantity. The first line is selected so OK returns that location unless the user picks
    ''' another.
    ''' </summary>
    Private Sub loadStoreLocations()
        Try
            Dim li_pos As Integer = bmbIndex.Position
            If li_pos < 0 Then
                Exit Sub
            End If
            ListBoxItems.DataSource = Nothing
            dtLoc.Clear()
            ListBoxItems.Items.Clear()
            Dim IItem As rem_gen.IInventoryForm = CType(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)
            Dim locationDetail As Integer = 1
            dtLoc = IItem.loadLocations(My.Settings.UserID, m_UserS, dtIndex.Rows(li_pos)("ItemNumber"), locationDetail, 0, 0, 0)
            For loc As Integer = 0 To dtLoc.Rows.Count - 1
                ListBoxItems.Items.Add(dtLoc.Rows(loc)("PlantName") + "  -  " + dtLoc.Rows(loc)("Location") + " " + dtLoc.Rows(loc)("LocationCode") + "  -  " + dtLoc.Rows(loc)("Qty").ToString)
            Next
            If ListBoxItems.Items.Count > 0 Then
                ListBoxItems.SelectedIndex = 0
            End If
        Catch ex As Exception
            Dim MsgTxt As String = Me.Text & " , Error  - unable to store locations for then selected item  "
            ErrorMsgWrite.WriteMsg(MsgTxt, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Runs however the dialog closes, OK or cancel.
    ''' </summary>
    Private Sub frmSelectItemIndexDialogOE_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        savePosition()
    End Sub
    ''' <summary>
    ''' Two independent Try blocks, so a failure saving the item number does not stop the details
    ''' flag and history from being saved. Any missing key path is created under Software, and
    ''' errors are swallowed.
    ''' </summary>
    Private Sub savePosition()
        Try 'remember this position
            Dim OERegkey As Microsoft.Win32.RegistryKey
            OERegkey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\InvItemIndexOE", True)
            If Not OERegkey Is Nothing Then
                OERegkey.SetValue("ItemNumber", cmbItemNo.Text)
                OERegkey.Close()
            Else
                Dim newReg As Microsoft.Win32.RegistryKey
                Dim newKey As Microsoft.Win32.RegistryKey
                'can not write to: hkey_local_machine - so hkey_current_user
                newReg = Registry.CurrentUser.OpenSubKey("Software", True)
                newKey = newReg.CreateSubKey("Beltevex")
                OERegkey = newKey.CreateSubKey("InvItemIndexOE")
                OERegkey.SetValue("ItemNumber", cmbItemNo.Text)
                OERegkey.Close()
                newKey.Close()
                newReg.Close()
            End If
        Catch ex As Exception
        End Try
        Try
            Dim OEPositionRegkey As Microsoft.Win32.RegistryKey
            ' CInt(True) is -1, so "-1" or "0" is stored, which Load reads back with CType to
            ' Integer.
            Dim saveValue As String = CInt(CheckAdditionalDetails.Checked)  'Details position
            OEPositionRegkey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\InvItemIndexOE", True)
            If Not OEPositionRegkey Is Nothing Then
                OEPositionRegkey.SetValue("Position", saveValue)
                OEPositionRegkey.Close()
            Else
                Dim newPositionReg As Microsoft.Win32.RegistryKey
                Dim newPositionKey As Microsoft.Win32.RegistryKey
                'can not write to: hkey_local_machine - so hkey_current_user
                newPositionReg = Registry.CurrentUser.OpenSubKey("Software", True)
                newPositionKey = newPositionReg.CreateSubKey("Beltevex")
                OEPositionRegkey = newPositionKey.CreateSubKey("InvItemIndexOE")
                OEPositionRegkey.SetValue("Position", saveValue)
                OEPositionRegkey.Close()
                newPositionKey.Close()
                newPositionReg.Close()
            End If
            ' The file is overwritten from the dropdown in its current order, most recent first.
            ' When the list is empty, the existing file is left as it is.
            If cmbItemNo.Items.Count > 0 Then 'write item numbers to file for next time
                Dim st As String
                Dim sw As New IO.StreamWriter(My.Application.Info.DirectoryPath & "\OE99.txt", False) 'open for writing and overwriting
                For Each st In cmbItemNo.Items
                    ' An empty string is not greater than "", so blank entries are skipped while
                    ' any non-empty text is written.
                    If st > "" Then
                        sw.WriteLine(st)
                    End If
                Next
                sw.Close()
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Clicking a similar or child item loads it as the current item by putting its number in the
    ''' search box and searching again.
    ''' </summary>
    Private Sub ListBoxItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBoxItems.Click
        If TabControl1.SelectedTab.Name = "TabPageSimilar" Then 'similar tab is active
            Dim ind As Integer = ListBoxItems.SelectedIndex
            If ind < 0 Then
                Exit Sub
            End If
            cmbItemNo.Text = ListBoxItems.SelectedValue
            findItem(False)
        ElseIf TabControl1.SelectedTab.Name = "TabPageChildItems" Then 'Child items tab is active
            Dim ind As Integer = ListBoxItems.SelectedIndex
            If ind < 0 Then
                Exit Sub
            End If
            ' The child list is unbound, so its lines were added in table 1 row order and the
            ' clicked index selects the matching row.
            cmbItemNo.Text = dsStockAnalysisCache.Tables(1).Rows(ind)("ChildItem")
            findItem(False)
        End If
    End Sub

End Class
