' Runs the page's stock-transfer debit log, its branch list upkeep and the saving of page state
' when the page unloads. Every log control handler reloads the active tab through loadPage,
' passing the tab's Name, and the lf flag stops loads and branch handling while it is 0. The page
' keeps dtBranchIndex in step with cmbBranchName and cmbBranchIndexLog, so a combo index is also a
' row index in dtBranchIndex. Branch inserts and deletes go to the remote service first and change
' local state only once that call succeeds. On unload, the preview tables go to XML, the recent
' item numbers go to text files and other settings go to the current user's registry.
Imports System.Data.SqlClient
Imports System.Web
Imports Microsoft.Win32
Imports System.IO
Imports Siberix.Utils
Imports Siberix.PDF
Imports System.Windows.Forms
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Drawing = System.Drawing
Imports SharedFunctions

Partial Public Class stock_transfer_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Fetches the debit log for the chosen day or month and branch, binds it to dgvDebitLog and
    ''' builds the caption. A failed remote call is reported and leaves the grid as it was.
    ''' </summary>
    Private Sub loadDebitsHistory()
        ' While lf is 0 the method returns before any query, grid or caption work.
        If lf = 0 Then Exit Sub
        cmbBranchIndexLog.Background = Brushes.White
        cmbBranchIndexLog.ToolTip = ""
        ' A missing branch only flags the combo with yellow and a tooltip. The query still runs,
        ' with AccountID 0 set below.
        If cmbBranchIndexLog.SelectedIndex < 0 Then
            cmbBranchIndexLog.ToolTip = "Branch must be selected"
            cmbBranchIndexLog.Background = Brushes.Yellow
        End If

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Dim st As DateTime
        Dim ed As DateTime
        ' Day mode covers the picked day from 00:00:00 to 23:59:59. Month mode covers the whole
        ' month of the picked date.
        If ChkMonth.IsChecked = False Then
            st = New DateTime(wfDateTimeSched.Value.Year, wfDateTimeSched.Value.Month, wfDateTimeSched.Value.Day, 0, 0, 0)
            ed = New DateTime(wfDateTimeSched.Value.Year, wfDateTimeSched.Value.Month, wfDateTimeSched.Value.Day, 23, 59, 59)

        Else
            Dim intMonth As Integer
            Dim intYear As Integer
            Dim intDay As Integer
            intYear = wfDateTimeSched.Value.Year
            intMonth = wfDateTimeSched.Value.Month
            ' For a 30-day month, DaysInMonth returns 30, so the range runs from day 1 at 00:00:00
            ' to day 30 at 23:59:59.
            st = New DateTime(intYear, intMonth, 1, 0, 0, 0)
            intDay = Date.DaysInMonth(intYear, intMonth)
            ed = New DateTime(intYear, intMonth, intDay, 23, 59, 59)
        End If

        Dim params = New rem_gen.dtDSParameters
        params.Date1 = st
        params.Date2 = ed
        ' The count checkbox selects "count" instead of "items" for the server query and also
        ' selects the caption form below.
        If chkItemLogCount.IsChecked = False Then
            params.strEntity = "items"
        Else
            params.strEntity = "count"
        End If
        params.strEntity2 = "Debit"
        If cmbBranchIndexLog.SelectedIndex >= 0 Then
            ' This works because combo items are appended and removed in the same order as
            ' dtBranchIndex rows.
            params.AccountID = dtBranchIndex.Rows(cmbBranchIndexLog.SelectedIndex).Item("AccountID")
        Else
            params.AccountID = 0
        End If

        Dim dt As New DataTable
        Dim loc As rem_gen.IinvReports
        Try
            ' Activator.GetObject only builds a remoting proxy at locationURI. The network call
            ' happens in loadStockTransferLog, so a failure at either line lands in the Catch.
            loc = DirectCast(Activator.GetObject(GetType(rem_gen.IinvReports), locationURI), rem_gen.IinvReports)
            dt = loc.loadStockTransferLog(params, My.Settings.UserID, m_UserS)
        Catch ex As Exception
            ' The cursor is reset here because the early exit returns before the grid is bound.
            System.Windows.Forms.Cursor.Current = Cursors.Default
            ErrorMsgWrite.WriteMsg(Title + " , Error  - Unable to load stock transfer log", ex.Message, True)
            Exit Sub
        End Try

        dgvDebitLog.DataSource = dt

        With dgvDebitLog
            .EditMode = DataGridViewEditMode.EditOnEnter
            .BorderStyle = BorderStyle.None
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Drawing.Color.Black
            .BackgroundColor = Drawing.SystemColors.Window
            .ForeColor = Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            .ReadOnly = True
            .RowHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue

            .ColumnHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver


        End With
        ' In items mode the caption adds the summed UnitValue of all returned rows. For example,
        ' rows of 2.50 and 3.25 give 5.75.
        If chkItemLogCount.IsChecked = False Then
            Dim intRE As Integer
            Dim decTValue As Decimal = 0.0
            For intRE = 0 To dt.Rows.Count - 1
                decTValue += dt.Rows(intRE).Item("UnitValue")
            Next
            If ChkMonth.IsChecked = False Then
                ' The "####.00" pattern always shows two decimals. 1234.5 becomes "1234.50", and
                ' 0.5 becomes ".50" because # drops the leading zero.
                txtCaptionText.Text = "Branch: " + cmbBranchName.Text + "  Filter:  " + wfDateTimeSched.Value.ToShortDateString() + _
                                        "   Total Items: " & dt.Rows.Count.ToString & "  Value: " & Format(decTValue, "####.00")
            Else
                txtCaptionText.Text = "Branch: " + cmbBranchName.Text + "  Filter:  " + glPeriods.returnMonthName(wfDateTimeSched.Value.Month) + " " + _
                                       wfDateTimeSched.Value.Year.ToString & "   Total Items: " & dt.Rows.Count.ToString & "  Value: " & Format(decTValue, "####.00")
            End If
        Else
            ' Count mode shows only the row count with no value total, and in day mode it uses the
            ' long date form.
            If ChkMonth.IsChecked = False Then
                txtCaptionText.Text = "Branch: " + cmbBranchName.Text + "  Filter:  " + wfDateTimeSched.Value.ToLongDateString() + _
                                        "   Total Items: " & dt.Rows.Count.ToString
            Else
                txtCaptionText.Text = "Branch: " + cmbBranchName.Text + "  Filter:  " + glPeriods.returnMonthName(wfDateTimeSched.Value.Month) + " " + _
                                       wfDateTimeSched.Value.Year.ToString & "   Total Items: " & dt.Rows.Count.ToString
            End If

        End If

    End Sub

    Private Sub cmbBranchIndexLog_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        ' The active tab's Name chooses what loadPage reloads, so this reloads whichever tab is
        ' shown, not only the log.
        Dim myTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(myTab.Name.ToString)
        ' Marking the routed event handled stops it from bubbling to parent elements.
        e.Handled = True

    End Sub

    Private Sub wfDateTimeSched_ValueChanged(sender As Object, e As EventArgs) Handles wfDateTimeSched.ValueChanged
        ' Date changes are ignored while lf is 0, so setting the picker at that stage does not
        ' trigger a load.
        If lf = 0 Then Exit Sub
        Dim myTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(myTab.Name.ToString)
    End Sub

    Private Sub btnPreviousLog_Click(sender As Object, e As EventArgs)
        ' The step is always one day, even in month mode. Stepping back from the 1st moves to the
        ' previous month, which changes the range.
        wfDateTimeSched.Value = (wfDateTimeSched.Value).AddDays(-1)
        Dim myTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(myTab.Name.ToString)
    End Sub

    Private Sub btnNextLog_Click(sender As Object, e As EventArgs)
        wfDateTimeSched.Value = (wfDateTimeSched.Value).AddDays(1)
        Dim myTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(myTab.Name.ToString)
    End Sub

    Private Sub chkMonth_Click(sender As Object, e As EventArgs)
        Dim myTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(myTab.Name.ToString)
    End Sub

    Private Sub chkItemLogCount_Click(sender As Object, e As EventArgs)
        Dim myTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(myTab.Name.ToString)
    End Sub

    Private Sub btnInsertNewBranchName_Click(sender As Object, e As EventArgs)
        Try
            Dim intBR As Integer
            ' Only an empty string is rejected, so a name made only of spaces passes.
            If txtNewBranchName.Text = "" Then
                MessageBox.Show("Branch name must be entered", Title, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Exit Sub
            End If
            ' Duplicates are found by comparing the new text with each AccountName in
            ' dtBranchIndex.
            For intBR = 0 To dtBranchIndex.Rows.Count - 1
                If txtNewBranchName.Text = dtBranchIndex.Rows(intBR).Item("AccountName") Then
                    MessageBox.Show("Branch name already used", Title, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Exit Sub
                End If
            Next
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim loc As rem_gen.IBse
            Dim drBR As DataRow
            loc = DirectCast(Activator.GetObject(GetType(rem_gen.IBse), locationURI), rem_gen.IBse)
            drBR = dtBranchIndex.NewRow
            ' The new AccountID comes from the remote insert. If that call throws, no row or combo
            ' item is added.
            drBR.Item("AccountID") = loc.insertBrName(txtNewBranchName.Text, My.Settings.UserID, m_UserS)
            drBR.Item("AccountName") = txtNewBranchName.Text
            drBR.Item("LastUpdated") = Now
            dtBranchIndex.Rows.Add(drBR)
            ' AcceptChanges marks the new row as unchanged, so the table holds no pending edit for
            ' it.
            dtBranchIndex.AcceptChanges()
            ' The name is appended to both combos right after the row, which keeps the index
            ' alignment that loadDebitsHistory and the delete handler rely on.
            cmbBranchName.Items.Add(txtNewBranchName.Text)
            cmbBranchIndexLog.Items.Add(txtNewBranchName.Text)
        Catch ex As Exception
            Dim strMessage As String = Title + " , Error  - Unable to save new branch record"
            ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
        End Try


    End Sub

    Private Sub btnDeleteBranch_Click(sender As Object, e As EventArgs)
        ' An empty list returns before the prompt. Items with nothing selected give SelectedIndex
        ' -1, and the Rows(-1) lookup below then throws into the Catch.
        If cmbBranchName.Items.Count = 0 Then Exit Sub
        Dim resultYN As String = Windows.Forms.MessageBox.Show("Delete selected branch record?", Title, System.Windows.Forms.MessageBoxButtons.OKCancel)
        ' The remote update runs before the row and both combo items are removed, so a failed
        ' call leaves them as they were.
        If resultYN = DialogResult.OK Then
            Try
                Windows.Forms.Cursor.Current = Cursors.WaitCursor
                Dim loc As rem_gen.IBse
                loc = DirectCast(Activator.GetObject(GetType(rem_gen.IBse), locationURI), rem_gen.IBse)
                loc.updateBR(dtBranchIndex.Rows(cmbBranchName.SelectedIndex).Item("AccountID"), "", 2, My.Settings.UserID, m_UserS)
                dtBranchIndex.Rows.RemoveAt(cmbBranchName.SelectedIndex)
                ' cmbBranchName is changed last because removing its selected item changes its
                ' SelectedIndex, which the two earlier removals still read.
                cmbBranchIndexLog.Items.RemoveAt(cmbBranchName.SelectedIndex)
                cmbBranchName.Items.RemoveAt(cmbBranchName.SelectedIndex)
            Catch ex As Exception
                Dim strMessage As String = Title + " , Error  - Unable to delete branch record"
                ErrorMsgWrite.WriteMsg(strMessage, ex.Message, True)
            End Try
        End If
    End Sub

    Private Sub cmbBranchName_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        ' The selection is only marked handled, so picking a branch here does not reload the log.
        If lf = 0 Then Exit Sub
        e.Handled = True
    End Sub

    Private Sub BackKey_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' Backspace is marked handled so it is not processed further along the event route.
        If e.Key = System.Windows.Input.Key.Back Then
            e.Handled = True
        End If
    End Sub

    Private Sub Page_UnLoaded(sender As Object, e As EventArgs)
        ' Data tables are saved before indexes and registry settings. Each prompt in saveData can
        ' hold up the unload until answered.
        saveData()
        saveIndexes()
    End Sub

    Private Sub saveData()
        ' Cancel clears the rows but the write still happens, so the file is overwritten with the
        ' schema and no rows. OK keeps the rows.
        If dtDebits.Rows.Count > 0 Then
            Dim resultYN As String = MessageBox.Show("Save stock debits preview?", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If resultYN = DialogResult.Cancel Then
                dtDebits.Clear()
            End If
            ' WriteSchema stores column definitions with the rows, so the file can be read back
            ' with its column types.
            dtDebits.WriteXml(My.Application.Info.DirectoryPath + "\stock_debits.xml", XmlWriteMode.WriteSchema)
        End If
        If dtCredits.Rows.Count > 0 Then
            Dim resultYN As String = MessageBox.Show("Save stock credits preview?", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
            If resultYN = DialogResult.Cancel Then
                dtCredits.Clear()
            End If
            dtCredits.WriteXml(My.Application.Info.DirectoryPath + "\stock_credits.xml", XmlWriteMode.WriteSchema)
        End If
    End Sub

    Private Sub saveIndexes()
        Try
            Dim intI As Integer
            If cmbItemNoDebits.Items.Count > 0 Then
                Dim str As String
                ' Passing False overwrites the file each time instead of appending. The file name
                ' starts with the page's Name.
                Dim file As New System.IO.StreamWriter(My.Application.Info.DirectoryPath + "\" + Me.Name + "dr_index99.txt", False)
                For Each str In cmbItemNoDebits.Items
                    If str > "" Then
                        file.WriteLine(str)
                    End If
                    ' The counter also counts skipped empty items, so at most the first 25 combo
                    ' items are checked and fewer lines may be written.
                    intI = intI + 1
                    If intI = 25 Then Exit For
                Next
                file.Close()
            End If
        Catch ex As Exception

        End Try
        Try
            Dim intI As Integer
            If cmbItemNoImport.Items.Count > 0 Then
                Dim str As String
                Dim file As New System.IO.StreamWriter(My.Application.Info.DirectoryPath + "\" + Me.Name + "cr_index99.txt", False)
                For Each str In cmbItemNoImport.Items
                    If str > "" Then
                        file.WriteLine(str)
                    End If
                    intI = intI + 1
                    If intI = 25 Then Exit For
                Next
                file.Close()
            End If
        Catch ex As Exception

        End Try
        Try
            ' The key opens writable under HKEY_CURRENT_USER. Each setting below is saved in its
            ' own Try, so one failure does not skip the rest.
            Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\Trs", True)
            If reg IsNot Nothing Then
                reg.SetValue("value", txtNotes.Text)
                reg.Close()
            Else
                ' When the key is missing, the two subkeys are created under Software.
                ' CreateSubKey also opens a subkey that already exists, and registry paths ignore
                ' case.
                Dim reg1 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim reg2 As RegistryKey = reg1.CreateSubKey("Beltevex")
                Dim reg3 As RegistryKey = reg2.CreateSubKey("Trs")
                reg3.SetValue("value", txtNotes.Text)
                reg3.Close()
                reg2.Close()
                reg1.Close()
            End If

        Catch ex As Exception

        End Try
        Try
            Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\Trs", True)
            If reg IsNot Nothing Then
                reg.SetValue("filepath", filepath)
                reg.Close()
            Else
                Dim reg1 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim reg2 As RegistryKey = reg1.CreateSubKey("Beltevex")
                Dim reg3 As RegistryKey = reg2.CreateSubKey("Trs")
                reg3.SetValue("filepath", filepath)
                reg3.Close()
                reg2.Close()
                reg1.Close()
            End If
        Catch ex As Exception

        End Try
        Try
            Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\Trs", True)
            If reg IsNot Nothing Then
                ' SelectedIndex is saved as an integer and is -1 when nothing is selected.
                reg.SetValue("Position", cmbPrintAcrobatDebit.SelectedIndex)
                reg.Close()
            Else
                Dim reg1 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim reg2 As RegistryKey = reg1.CreateSubKey("Beltevex")
                Dim reg3 As RegistryKey = reg2.CreateSubKey("Trs")
                reg3.SetValue("Position", cmbPrintAcrobatDebit.SelectedIndex)
                reg3.Close()
                reg2.Close()
                reg1.Close()
            End If
        Catch ex As Exception

        End Try
        Try
            Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\Trs", True)
            If reg IsNot Nothing Then
                reg.SetValue("positionimport", cmbPrintAcrobatCredit.SelectedIndex)
                reg.Close()
            Else
                Dim reg1 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim reg2 As RegistryKey = reg1.CreateSubKey("Beltevex")
                Dim reg3 As RegistryKey = reg2.CreateSubKey("Trs")
                reg3.SetValue("positionimport", cmbPrintAcrobatCredit.SelectedIndex)
                reg3.Close()
                reg2.Close()
                reg1.Close()
            End If
        Catch ex As Exception

        End Try
        Try
            Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\Trs", True)
            If reg IsNot Nothing Then
                ' IsChecked is a nullable Boolean. A true or false value is stored in its string
                ' form, and an unset value makes SetValue throw into the empty Catch.
                reg.SetValue("showcosts", chkShowCosts.IsChecked)
                reg.Close()
            Else
                Dim reg1 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim reg2 As RegistryKey = reg1.CreateSubKey("Beltevex")
                Dim reg3 As RegistryKey = reg2.CreateSubKey("Trs")
                reg3.SetValue("showcosts", chkShowCosts.IsChecked)
                reg3.Close()
                reg2.Close()
                reg1.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
