' Shows a modal picker for browsing and searching a general-ledger account index, and hands the
' chosen account's AccountID and AccountName back to the caller. On load it fetches the
' account-type list and the index from a remote service unless the caller has already filled them.
' It then restores the last cursor position from the registry and, if asked, jumps to the first
' account in a startID..stopID range. Navigating, sorting and searching all work the same way:
' they move bmbIndex.Position, then call initialiseIndexBindings to copy that row into the
' controls. On close it re-sorts by number, saves the position to the registry and writes the
' combo's search history to a text file.
Imports SharedFunctions
Public Class frmSelectGLAccountDialog
    ''' <summary>
    ''' The caller may fill this before showing the form, because load only fetches the index when
    ''' it has no rows. Rows are addressed by position and read through the AccountID, AccountName
    ''' and AccountTypeID columns.
    ''' </summary>
    Public dtIndex As New DataTable
    ''' <summary>
    ''' A currency manager over dtIndex whose Position is the current row for every handler. It must
    ''' be fetched again whenever dtIndex is replaced by a new table object.
    ''' </summary>
    Private WithEvents bmbIndex As BindingManagerBase
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    Public AccountID As Integer
    Public AccountName As String
    Private m_UserS As String
    Private m_UserID As Integer
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            Me.m_UserS = Value
        End Set
    End Property
    Public WriteOnly Property UserID() As Integer
        Set(ByVal Value As Integer)
            Me.m_UserID = Value
        End Set
    End Property
    ''' <summary>
    ''' Tables(0) feeds the account-type combo and is copied into the full index form. A caller can
    ''' pass in an already filled set so the service is not called again.
    ''' </summary>
    Public dsGLAttributesCache As New DataSet
    ''' <summary>
    ''' Cancel also closes with DialogResult.OK, so callers must test this flag to tell a cancel
    ''' from a selection.
    ''' </summary>
    Public cancel As Boolean = False
    ''' <summary>
    ''' The jump on load happens only when this is True and startID is greater than 0.
    ''' </summary>
    Public UseStartPosition As Boolean = False
    Public startID As Integer
    Public stopID As Integer
    ''' <summary>
    ''' Stays 0 while code changes the combo, so cmbAccountID_SelectedIndexChanged ignores those
    ''' changes. As an Integer it starts at 0, so events raised during load are ignored until load
    ''' sets it to 1.
    ''' </summary>
    Private lf As Integer
    Private Sub frmSelectGLAccountDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        ' History is loaded first so the combo items exist before any binding sets its Text.
        loadSearchHistory()
        Try
            loadTypeandCurrency()
            If dtIndex.Rows.Count = 0 Then Me.loadAccountIndex()
            ' This must come after loadAccountIndex, because that call replaces dtIndex with a new
            ' table.
            bmbIndex = Me.BindingContext.Item(dtIndex)
            Try
                Dim regKey_bmbIndex As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\AccountsGLIndex", False)
                If Not regKey_bmbIndex Is Nothing Then
                    Try
                        ' A CurrencyManager clamps Position into range. A stored 500 on a 40-row
                        ' index therefore lands on row 39.
                        bmbIndex.Position = regKey_bmbIndex.GetValue("Position", 0)
                    Finally
                        regKey_bmbIndex.Close()
                    End Try
                End If
            Catch ex As Exception
                ' Any registry failure falls back to the first row.
                bmbIndex.Position = 0
            End Try
            Me.initialiseIndexBindings()
            If Me.UseStartPosition And Me.startID > 0 Then
                Me.getstartPosition(Me.startID, Me.stopID)
            End If
            ' Only from here on do user selections in the combo trigger a search.
            lf = 1
            Me.tooltips()
        Catch ex As Exception
            Dim strError As String = Me.Text & "  ,  Error - unable to load form.   "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
#Region " ToolTips "
    Private Sub tooltips()
        Dim xTip As New ToolTip
        xTip.ShowAlways = True
        xTip.AutoPopDelay = 5000
        xTip.InitialDelay = 500
        xTip.SetToolTip(Me.cmdPrevious, "Previous")
        xTip.SetToolTip(Me.cmdNext, "Next")
        xTip.SetToolTip(Me.cmdFind, "Find")
        xTip.SetToolTip(Me.cmdOK, "OK")
        xTip.SetToolTip(Me.cmdCancel, "Cancel")
        xTip.SetToolTip(Me.cmdSaveIndexAsFile, "View GL Accounts")
    End Sub
#End Region
    Private Sub loadSearchHistory()
        Try
            ' Holds one AccountID per line, most recent first, because findIndex inserts at index
            ' 0. If the file is missing the error is reported and the combo stays empty.
            Dim historyReader As New System.IO.StreamReader(My.Application.Info.DirectoryPath & "\gl_acc_index99.txt", True)
            Me.cmbAccountID.BeginUpdate()
            Do While historyReader.Peek <> -1
                Me.cmbAccountID.Items.Add(historyReader.ReadLine)
            Loop
            Me.cmbAccountID.EndUpdate()
            historyReader.Close()
        Catch ex As Exception
            Dim strError As String = Me.Text & " , Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Scans the current order for the first row with startID &lt;= AccountID &lt;= StopID. With
    ''' rows 100, 200, 300, start 150 and stop 250 give bmb = 1. With no match the loop ends with
    ''' bmb = Rows.Count and the position is left alone. With StopID &lt;= 0, bmb stays 0 and the
    ''' first row is selected.
    ''' </summary>
    Private Sub getstartPosition(ByVal startID As Integer, ByVal StopID As Integer)
        Dim bmb As Integer
        If StopID > 0 Then
            For bmb = 0 To dtIndex.Rows.Count - 1
                If dtIndex.Rows(bmb)("AccountID") >= startID And dtIndex.Rows(bmb)("AccountID") <= StopID Then
                    Exit For
                End If
            Next
        End If
        If bmb < dtIndex.Rows.Count Then
            bmbIndex.Position = bmb
        End If
        Me.initialiseIndexBindings()
    End Sub
    Private Sub loadTypeandCurrency()
        Try
            ' The service is called only when the cache is empty.
            If dsGLAttributesCache.Tables.Count = 0 Then
                Cursor.Current = Cursors.WaitCursor
                Dim myService3 As rem_gen.IglAccountsform = CType(Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)
                dsGLAttributesCache = myService3.loadGLTypeandCurrency(My.Settings.UserID, Me.m_UserS).Copy()
            End If
            ' DisplayMember and ValueMember are set before DataSource so the binding picks them up
            ' when it attaches.
            Me.cmbAccountType.DisplayMember = "TypeDesc"
            Me.cmbAccountType.ValueMember = "TypeID"
            Me.cmbAccountType.DataSource = dsGLAttributesCache.Tables(0)
        Catch ex As Exception
            Dim strError As String = Me.Text & " ,  Error - unable to read attributes "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub
    Private Sub initialiseIndexBindings()
        Dim intAnyID As Integer
        intAnyID = Me.bmbIndex.Position
        ' A negative position means the index is empty, so there is no row to show.
        If intAnyID < 0 Then Exit Sub
        Try

            ' Setting Text can select a matching history item and raise SelectedIndexChanged. This
            ' is why callers clear lf around this method.
            Me.cmbAccountID.Text = dtIndex.Rows(intAnyID)("AccountID")
            Me.txtAccountName.Text = dtIndex.Rows(intAnyID)("AccountName")
            Me.cmbAccountType.SelectedValue = dtIndex.Rows(intAnyID)("AccountTypeID")
            Me.indexFocus()
        Catch ex As Exception
            Dim strError As String = Me.Text & " ,  Error - unable to load index .   "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub

    Private Sub loadAccountIndex()
        Try

            Cursor.Current = Cursors.WaitCursor
            Dim myService As rem_gen.IglAccountsform = CType(Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)
            Me.dtIndex = myService.loadAccountIndex1(0, My.Settings.UserID, Me.m_UserS).Copy()

        Catch ex As Exception
            Dim strError As String = Me.Text & " ,  Error - unable to read index"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub RadioNumber_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioNumber.Click
        ' A Cornsilk background marks the field already active for this sort mode, so clicking the
        ' current mode does nothing.
        If Me.cmbAccountID.BackColor = Color.Cornsilk Then Exit Sub
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Me.indexFocus()
        IndexSort()
    End Sub
    Private Sub RadioName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioName.Click
        If Me.txtAccountName.BackColor = Color.Cornsilk Then Exit Sub
        Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Me.indexFocus()
        IndexSort()
    End Sub
    ''' <summary>
    ''' Remembers the current row's key (number or name), sorts with type 0 for number or 1 for
    ''' name, then scans for that key to keep the same account selected. With duplicate names the
    ''' first match wins. If nothing matches, the position becomes Rows.Count and is clamped to the
    ''' last row.
    ''' </summary>
    Private Sub IndexSort()
        Dim intSortType As Integer
        Dim intAnyID As Integer
        intAnyID = bmbIndex.Position
        If intAnyID < 0 Then Exit Sub

        Dim intAnyLID As Integer
        Dim strAnyName As String = ""
        If Me.RadioNumber.Checked Then
            intSortType = 0
            intAnyLID = dtIndex.Rows(intAnyID)("AccountID")
        ElseIf Me.RadioName.Checked Then
            intSortType = 1
            strAnyName = dtIndex.Rows(intAnyID)("AccountName")
        End If
        Me.dtIndex = tableSort.SortTable(Me.dtIndex, intSortType, True, Nothing).Copy()
        If Me.RadioName.Checked Then
            For intAnyID = 0 To dtIndex.Rows.Count - 1
                If dtIndex.Rows(intAnyID)("AccountName") = strAnyName Then Exit For
            Next
        ElseIf Me.RadioNumber.Checked Then
            For intAnyID = 0 To dtIndex.Rows.Count - 1
                If dtIndex.Rows(intAnyID)("AccountID") = intAnyLID Then Exit For
            Next
        End If
        ' SortTable returns a new table, so the binding manager must be fetched again or it would
        ' keep tracking the old one.
        Me.bmbIndex = Me.BindingContext(dtIndex)
        bmbIndex.Position = intAnyID
        Me.initialiseIndexBindings()

    End Sub
    Private Sub indexFocus()
        If Me.RadioNumber.Checked Then
            Me.cmbAccountID.BackColor = Color.Cornsilk
            Me.txtAccountName.BackColor = SystemColors.Window
            Me.cmbAccountID.Focus()
            Me.cmbAccountID.SelectionLength = 0
        ElseIf Me.RadioName.Checked Then
            Me.cmbAccountID.BackColor = SystemColors.Window
            Me.txtAccountName.BackColor = Color.Cornsilk
            Me.txtAccountName.Focus()
            Me.txtAccountName.SelectionLength = 0
        End If
    End Sub

    Private Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click
        Me.lf = 0
        ' Position is clamped, so Previous on row 0 stays on row 0 and Next on the last row stays
        ' there.
        Me.bmbIndex.Position -= 1
        Me.initialiseIndexBindings()
        Me.lf = 1
    End Sub
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        Me.lf = 0
        Me.bmbIndex.Position += 1
        Me.initialiseIndexBindings()
        Me.lf = 1
    End Sub
    Private Sub frmSelectGLAccountDialog_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Switching back to number order first means the saved position always indexes the
        ' number-sorted order, never the name order.
        If Me.RadioName.Checked Then
            Me.RadioNumber.Checked = True
            Me.IndexSort()
        End If
        Try
            ' Creates Software\Beltevex\AccountsGLIndex under the current user if it is absent.
            ' Any registry error is ignored so closing never fails.
            Dim regKey_bmbIndex As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\AccountsGLIndex", True)
            If Not regKey_bmbIndex Is Nothing Then
                regKey_bmbIndex.SetValue("Position", bmbIndex.Position)
                regKey_bmbIndex.Close()
            Else
                Dim regKey1 As Microsoft.Win32.RegistryKey
                Dim regKey2 As Microsoft.Win32.RegistryKey
                regKey1 = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                regKey2 = regKey1.CreateSubKey("Beltevex")
                regKey1.Close()
                regKey1 = regKey2.CreateSubKey("AccountsGLIndex")
                regKey2.Close()
                regKey1.SetValue("Position", bmbIndex.Position)
                regKey1.Close()
            End If
        Catch ex As Exception

        End Try
        Try
            If Me.cmbAccountID.Items.Count > 0 Then
                ' False overwrites the file. Only non-empty entries are written, so blanks never
                ' come back on the next load.
                Dim historyWriter As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\gl_acc_index99.txt", False)
                Dim anyString As String
                For Each anyString In Me.cmbAccountID.Items
                    If anyString > "" Then
                        historyWriter.WriteLine(anyString)
                    End If
                Next
                historyWriter.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Only the format of the typed text is checked. The returned values come from the current
        ' row, not from the text.
        If SharedFunctions.WholeNumber.valid(Me.cmbAccountID.Text) Then
            Dim intAnyID As Integer
            intAnyID = bmbIndex.Position
            If intAnyID < 0 Then Exit Sub
            Me.AccountID = Me.dtIndex.Rows(intAnyID)("AccountID")
            Me.AccountName = Me.dtIndex.Rows(intAnyID)("AccountName")
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            MsgBox("AccountID is not in a correct format.", MsgBoxStyle.OkOnly, Me.Text)
        End If
    End Sub

    Private Sub cmbAccountID_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAccountID.SelectedIndexChanged
        ' Ignores selection changes made by code. A user pick from the history switches to number
        ' mode and searches for that ID.
        If Me.lf = 0 Then Exit Sub
        Me.RadioNumber.Checked = True
        Me.cmbAccountID.BackColor = Color.Cornsilk
        Me.txtAccountName.BackColor = SystemColors.Window
        Me.findIndex(True)
    End Sub

    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Me.findIndex(False)
        Me.indexFocus()
    End Sub
    Private Sub cmbAccountID_Keydown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbAccountID.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.findIndex(False)
        End If
        ' Every key is marked handled, not only Enter.
        e.Handled = True
    End Sub
    Private Sub txtAccountName_Keydown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtAccountName.KeyDown
        If e.KeyCode = Keys.Enter Then
            Me.findIndex(False)
        End If
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Picks the search text and type from the active mode and searches starting from the current
    ''' position. On a hit, the found AccountID moves to the top of the history: duplicates are
    ''' removed and the last item is dropped when more than 25 remain, so the list holds at most 26.
    ''' On a miss, the previous row is shown again, which also replaces the typed text.
    ''' </summary>
    Private Sub findIndex(ByVal fromIndex As Boolean)
        Dim strSearch As String = ""
        Dim intsearchType As Integer
        If Me.RadioName.Checked Then
            strSearch = Me.txtAccountName.Text
            intsearchType = 1
        ElseIf Me.RadioNumber.Checked Then

            ' An invalid number leaves the position and the controls unchanged.
            If Not WholeNumber.valid(Me.cmbAccountID.Text) Then
                Exit Sub
            Else
                strSearch = Me.cmbAccountID.Text
                intsearchType = 0
            End If
        End If

        Dim intAnyID As Integer
        intAnyID = Me.bmbIndex.Position
        Dim anyIndex As Integer
        anyIndex = IndexSearch.indexSearch(strSearch, Me.dtIndex, Me.bmbIndex.Position, intsearchType)
        If anyIndex >= 0 Then
            Me.lf = 0
            Me.cmbAccountID.BeginUpdate()
            Dim anyCombo As Integer
            Dim strAnyCombo As String = Me.dtIndex.Rows(anyIndex)("AccountID").ToString
            ' Walking backwards keeps RemoveAt from shifting items that have not yet been checked.
            For anyCombo = Me.cmbAccountID.Items.Count - 1 To 0 Step -1
                If Me.cmbAccountID.Items.Item(anyCombo).ToString = strAnyCombo Then
                    Me.cmbAccountID.Items.RemoveAt(anyCombo)
                End If
            Next
            If Me.cmbAccountID.Items.Count > 25 Then
                Me.cmbAccountID.Items.RemoveAt(Me.cmbAccountID.Items.Count - 1)
            End If
            Me.cmbAccountID.Items.Insert(0, dtIndex.Rows(anyIndex)("AccountID"))
            Me.cmbAccountID.EndUpdate()
            bmbIndex.Position = anyIndex
            Me.initialiseIndexBindings()
            Me.lf = 1
        Else
            Me.lf = 0
            bmbIndex.Position = intAnyID
            Me.initialiseIndexBindings()
            Me.lf = 1
        End If
    End Sub
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.cancel = True
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdSaveIndexAsFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveIndexAsFile.Click
        Dim frmGLIndex As New frmGeneralLedgerIndex
        ' Copies are passed so nothing done in the index form changes this dialog's tables.
        frmGLIndex.dtTypes = dsGLAttributesCache.Tables(0).Copy()
        frmGLIndex.dtGLIndex = dtIndex.Copy()
        frmGLIndex.ShowDialog()
        If frmGLIndex.DialogResult = Windows.Forms.DialogResult.OK Then
            If Not Me.RadioNumber.Checked Then
                Me.RadioNumber.Checked = True
                Me.IndexSort()
            End If
            Me.AccountID = frmGLIndex.AccountID
            Me.AccountName = frmGLIndex.AccountName
            ' An Integer argument selects the findIndex(Integer) overload, which matches by exact
            ' AccountID.
            Me.findIndex(frmGLIndex.AccountID)
        End If
        frmGLIndex.Dispose()
    End Sub
    ''' <summary>
    ''' Selects the first row with this AccountID. If none matches, the position and the controls
    ''' stay as they were.
    ''' </summary>
    Private Sub findIndex(ByVal AccountID As Integer)
        Dim anyID As Integer
        For anyID = 0 To dtIndex.Rows.Count - 1
            If AccountID = dtIndex.Rows(anyID)("AccountID") Then
                Me.bmbIndex.Position = anyID
                initialiseIndexBindings()
                Exit Sub
            End If
        Next
    End Sub

End Class
