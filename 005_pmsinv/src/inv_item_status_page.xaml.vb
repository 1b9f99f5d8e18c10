' Drives an inventory item status page: it looks up items through a remote item-index service,
' shows matching rows in a Windows Forms grid, and lets the user step through them while the
' selected tab is reloaded. On load the page restores a search history from a text file beside the
' executable and loads item attribute ranges from a local XML cache or from a remote
' administration service. It then reads a stop-search option from the current user's registry and
' runs a first search with the newest history entry. Remote calls use Activator.GetObject against
' one URI built from settings, and every search path funnels into findItem, which refreshes the
' grid, the history list and the current tab. Most handlers catch exceptions and pass a message to
' ErrorMsgWrite instead of letting them escape.
Imports System.IO
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Navigation
Imports System.Windows.Forms
Imports rc2
Imports rem_gen

Partial Public Class inv_item_status_page
    Inherits System.Windows.Controls.Page
    Implements System.Windows.Markup.IComponentConnector

    Dim dsDetails As New DataSet
    Dim dsAssy As New DataSet
    Dim dsProdCache As New DataSet
    Dim dtImageIndex As New DataTable
    Dim imageCache As String = ""
    Dim logCache As String = ""
    Dim orderCache As String = ""
    ''' <summary>
    ''' Filled by loadValueRanges, either from inv_attributes.xml or from the server, and handed as
    ''' a copy to the additional search dialog.
    ''' </summary>
    Public dsAttributesCache As New DataSet
    Dim dsOrdersCache As New DataSet
    Dim sf As Integer
    Dim sa As Integer
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    Dim dgvLocationsStyles As Boolean = True
    Dim dtPrint As New DataTable

    ''' <summary>
    ''' The stored value goes with My.Settings.UserID into each remote call, so it must be set
    ''' before the page loads for the initial attribute load and search to carry it.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' The history is read first so the combo has an entry for the initial search; if attribute
    ''' ranges cannot be loaded, the rest, including that search, is skipped.
    ''' </summary>
    Private Sub ItemStatusPage_Loaded(sender As Object, e As System.EventArgs)
        statBarSettings()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        loadSearchHistory()
        If loadValueRanges() = False Then Exit Sub
        setdgvIndex_Style()
        Dim fi As String = ""
        Try
            Dim regKey99 As Microsoft.Win32.RegistryKey
            ' The key is opened read-only; a missing key leaves the checkbox as declared, and any
            ' registry error is swallowed.
            regKey99 = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\InvStatus", False)
            If Not regKey99 Is Nothing Then
                ' Defaults to 1 when the value is absent, and is assigned to IsChecked through
                ' late-bound conversion.
                Dim searchBM As Object = regKey99.GetValue("searchBM", 1)
                regKey99.Close()
                chkStopSearch.IsChecked = searchBM
            End If
        Catch ex As Exception

        End Try
        ' With an empty history fi stays empty, so the first search runs with an empty item
        ' number.
        If cmbSearchIndex.Items.Count > 0 Then fi = cmbSearchIndex.Items(0).ToString
        ' Set before findItem, which returns at once while lf is 0.
        lf = 1
        findItem(fi)
        toolTips()
    End Sub
    Private Sub statBarSettings()
        Try
        Catch ex As Exception
            Dim strError As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuConnect_Click(sender As System.Object, e As System.EventArgs)
        Dim cInfo As New frmAdmin
        If cInfo.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
        End If
        cInfo.Dispose()
    End Sub
    ''' <summary>
    ''' Goes back in the navigation journal, or to HomePage.xaml when the page was opened with no
    ''' history behind it.
    ''' </summary>
    Private Sub mnuClose_Click(sender As System.Object, e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim nav As NavigationService = NavigationService.GetNavigationService(Me)
                nav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub
    Private Sub mnuExit_Click(sender As System.Object, e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(sender As System.Object, e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(sender As System.Object, e As System.EventArgs)
        Dim inf As New frmAbout
        inf.Show()
    End Sub
    Private Sub btnHelp_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Opens the manual URL from settings in the page's navigation host; a malformed or unreachable
    ''' URL is logged rather than thrown.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim nav As NavigationService = NavigationService.GetNavigationService(Me)
            nav.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strError As String = Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Same close behaviour as mnuClose_Click.
    ''' </summary>
    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim nav As NavigationService = NavigationService.GetNavigationService(Me)
                nav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strError As String = Title & " , Error  - unable to close company details "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Resets four text boxes to a white background with empty tooltips.
    ''' </summary>
    Private Sub toolTips()
        txtWeight.Background = System.Windows.Media.Brushes.White
        txtReOrderLevel.Background = System.Windows.Media.Brushes.White
        txtReOrderQty.Background = System.Windows.Media.Brushes.White
        txtBaseUnit.Background = System.Windows.Media.Brushes.White
        txtWeight.ToolTip = ""
        txtReOrderLevel.ToolTip = ""
        txtReOrderQty.ToolTip = ""
        txtBaseUnit.ToolTip = ""
    End Sub
    ''' <summary>
    ''' Each line of the file named from the page's Name plus "index99.txt" becomes one history
    ''' entry in file order; on a read error it returns False and any lines already added stay in
    ''' the list.
    ''' </summary>
    Private Function loadSearchHistory() As Boolean
        Try
            Dim currentLine As String
            Dim strStream As New StreamReader(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", True)
            While strStream.Peek() <> -1
                currentLine = strStream.ReadLine
                cmbSearchIndex.Items.Add(currentLine)
            End While
            strStream.Close()
        Catch ex As Exception
            Dim strError As String = Title & " , Error  - Unable to read saved index values "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, False)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Prefers the local XML cache; if the file is missing or reading it throws, it falls back to
    ''' the server, which also rewrites the cache, so a first run fetches remotely and later runs
    ''' read the file.
    ''' </summary>
    Private Function loadValueRanges() As Boolean
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Try
                If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\inv_attributes.xml") Then
                    dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml")
                Else
                    If getItemValueRangesDB() = False Then Return False
                End If
            Catch ex As Exception
                Dim strError As String = Title & " , Error  - unable to read attributes file  "
                ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
                If getItemValueRangesDB() = False Then Return False
            End Try
        Catch ex As Exception
            Dim strError As String = Title & " , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Clears and then replaces the dataset with a copy of the server result; saving it with its
    ''' schema is best effort, since a write failure is logged and the function still returns True,
    ''' and only a failed server call returns False.
    ''' </summary>
    Private Function getItemValueRangesDB() As Boolean
        Try
            dsAttributesCache.Clear()
            Dim itemRangesinf As Iadministration = CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
            dsAttributesCache = itemRangesinf.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy
            Try
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath & "\inv_attributes.xml", XmlWriteMode.WriteSchema)
            Catch ex As Exception
                Dim strError As String = "Refresh , Error  - unable to save attributes locally  "
                ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            End Try
        Catch ex As Exception
            Dim strError As String = "Refresh , Error  - unable to load attributes"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    Private Sub DataGridView1_DataError(sender As Object, e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DataGridView1.DataError
        System.Windows.Forms.MessageBox.Show("Data entry error ", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    ''' <summary>
    ''' Starts at "Row 0 of 0" so the label is right when nothing is selected; with Row 3 and Count
    ''' 12 in the selected row it shows "Row 3 of 12".
    ''' </summary>
    Private Function indexBindings() As Boolean
        Try
            lblRowCount.Text = "Row 0 of 0"
            If DataGridView1.SelectedRows.Count = 0 Then Exit Function
            lblRowCount.Text = ("Row " & DataGridView1.SelectedRows(0).Cells("Row").Value.ToString & " of " & DataGridView1.SelectedRows(0).Cells("Count").Value.ToString)
            lblSelectedItem.Text = "Selected Item: " + DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
        Catch ex As Exception
            Dim strError As String = Title & " , Error  - Unable to read index "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Moves the current cell one row up in the ItemNumber column; on the first row it calls
    ''' getNext(0) instead, and either way the current tab is reloaded by its Name. Nothing happens
    ''' without a selected row.
    ''' </summary>
    Private Sub btnPrevious_Click(sender As System.Object, e As System.EventArgs)
        If DataGridView1.SelectedRows.Count > 0 Then
            If DataGridView1.SelectedRows(0).Index > 0 Then
                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.CurrentCell.RowIndex - 1).Cells("ItemNumber")
            ElseIf DataGridView1.SelectedRows(0).Index = 0 Then
                getNext(0)
            End If
            Dim currentTab As System.Windows.Controls.TabItem = CType(TabControl1.SelectedItem, System.Windows.Controls.TabItem)
            loadPage(currentTab.Name.ToString)
        End If
    End Sub
    ''' <summary>
    ''' Mirror of btnPrevious_Click: with 5 grid rows, a selection at index 4 equals Rows.Count - 1,
    ''' so getNext(1) runs instead of moving down.
    ''' </summary>
    Private Sub btnNext_Click(sender As System.Object, e As System.EventArgs)
        If DataGridView1.SelectedRows.Count > 0 Then
            If DataGridView1.SelectedRows(0).Index < DataGridView1.Rows.Count - 1 Then
                DataGridView1.CurrentCell = DataGridView1.Rows(DataGridView1.CurrentCell.RowIndex + 1).Cells("ItemNumber")
            ElseIf DataGridView1.SelectedRows(0).Index = DataGridView1.Rows.Count - 1 Then
                getNext(1)
            End If
            Dim currentTab As System.Windows.Controls.TabItem = CType(TabControl1.SelectedItem, System.Windows.Controls.TabItem)
            loadPage(currentTab.Name.ToString)
        End If
    End Sub
    ''' <summary>
    ''' Enter (or Escape) searches for the typed text and marks the key handled so it goes no
    ''' further.
    ''' </summary>
    Private Sub cmbSearchIndex_Keydown(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Enter Then
            findItem(cmbSearchIndex.Text)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Choosing a history entry searches for it, except while lf is 0, which findItem sets while it
    ''' rearranges the list.
    ''' </summary>
    Private Sub cmbSearchIndex_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        If lf = 0 Then Exit Sub
        If e.AddedItems.Count > 0 Then findItem(e.AddedItems(0).ToString)
        e.Handled = True
    End Sub
    Private Sub btnFind_Click(sender As System.Object, e As System.EventArgs)
        findItem(cmbSearchIndex.Text)
    End Sub
    Private Sub btnViewAdditionalSearch_Click(sender As System.Object, e As System.EventArgs)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' The dialog gets a copy of the attributes, so its changes do not reach the page's cache;
        ' Using disposes it even when Exit Sub leaves early.
        Using f2 As New frmInvSearch1
        f2.UserS = m_UserS
        f2.UserID = My.Settings.UserID
        f2.dsAttributesCache = dsAttributesCache.Copy
        f2.ShowDialog()
        If f2.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If f2.Cancel = True Then
                Exit Sub
            End If
            If f2.find = True Then
                ' The filter is reset to index 0 so the returned value is searched as an item
                ' number.
                cmbItemFilter.SelectedIndex = 0
                findItem(f2.findItem)
            End If
        End If
        End Using
    End Sub
    ''' <summary>
    ''' The filter index picks the argument slot for itemno: 0 puts it third, 1 fourth and 2 fifth,
    ''' with the same index passed sixth. Any other index leaves the table empty, which reports
    ''' "Item not found".
    ''' </summary>
    Sub findItem(itemno As String)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If lf = 0 Then Exit Sub
        Try
            Dim itemFilterinf As IitemIndex = CType(Activator.GetObject(GetType(IitemIndex), locationURI), IitemIndex)
            Dim dtInvStat As New DataTable
            If cmbItemFilter.SelectedIndex = 0 Then
                dtInvStat = itemFilterinf.loadItemIndex(My.Settings.UserID, m_UserS, itemno, "", "", 0, 1, 0, 1).Copy
            ElseIf cmbItemFilter.SelectedIndex = 1 Then
                dtInvStat = itemFilterinf.loadItemIndex(My.Settings.UserID, m_UserS, "", itemno, "", 1, 1, 0, 1).Copy
            ElseIf cmbItemFilter.SelectedIndex = 2 Then
                dtInvStat = itemFilterinf.loadItemIndex(My.Settings.UserID, m_UserS, "", "", itemno, 2, 1, 0, 1).Copy
            End If
            If dtInvStat.Rows.Count > 0 Then
                DataGridView1.DataSource = Nothing
                ' While lf is 0, cmbSearchIndex_SelectionChanged returns early, so editing the
                ' list here cannot start a nested search.
                lf = 0
                ' Only a non-empty search is recorded, moved to the top without duplicates, e.g.
                ' history A, B, C searching B gives B, A, C.
                If itemno > "" Then
                    If cmbSearchIndex.Items.Contains(itemno) Then cmbSearchIndex.Items.Remove(itemno)
                    cmbSearchIndex.Items.Insert(0, itemno)
                End If
                lf = 1
                ' These five columns stay in the table after their ColumnMapping changes, so
                ' indexBindings can still read Row and Count from the grid cells.
                dtInvStat.Columns("ProcessID").ColumnMapping = MappingType.Hidden
                dtInvStat.Columns("Discontinued").ColumnMapping = MappingType.Hidden
                dtInvStat.Columns("NonStock").ColumnMapping = MappingType.Hidden
                dtInvStat.Columns("Row").ColumnMapping = MappingType.Hidden
                dtInvStat.Columns("Count").ColumnMapping = MappingType.Hidden
                DataGridView1.DataSource = dtInvStat
                ' Selects the first result row, then reloads whichever tab is open by its Name.
                DataGridView1.CurrentCell = DataGridView1.Rows(0).Cells("ItemNumber")
                Dim currentTab As System.Windows.Controls.TabItem = CType(TabControl1.SelectedItem, System.Windows.Controls.TabItem)
                loadPage(currentTab.Name.ToString)
            Else
                System.Windows.Forms.MessageBox.Show("Item not found.", "Inventory Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            Dim strError As String = Title & " , Error  - unable to find item "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
End Class
