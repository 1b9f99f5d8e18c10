' Shows the general ledger accounts of a remote accounting service on a WPF page: an account
' selector, a statement grid, a monthly trend chart, a list of account defaults and a form for new
' accounts. loadIndex fills dtIndex once and adds one cmbAccountIDs item per row in the same
' order, so the handlers use the combo's SelectedIndex directly as a row index into dtIndex.
' Choosing an account runs indexBinding for the header fields and loadPage for the open tab, which
' calls loadJournalDetails, loadChartData, loadGLDefaults or loadTypeandCurrency. The lf field
' gates this chain: code that changes a combo selection itself sets lf to 0 first so the change
' handlers return early, then sets it back to 1. The search history file and the search-by
' registry value are read when the page loads and written when it unloads.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms

Imports Microsoft.Win32

Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Media

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports System.Windows.Media.Imaging
Imports SharedFunctions
Imports pms_inv.cmbStringFormat

Partial Public Class acc_general_ledger_page

    ''' <summary>
    ''' Working copy of the account index from the service. Row n must stay paired with
    ''' cmbAccountIDs item n: sorting, deleting, updating and creating all rebuild or edit both
    ''' together to keep that pairing.
    ''' </summary>
    Private dtIndex As DataTable
    ''' <summary>
    ''' Passed with My.Settings.UserID as the last arguments of every remote call on this page, so
    ''' it is read by the first calls made in Page_Loaded.
    ''' </summary>
    Private m_UserS As String
    'vars for enterp. Services
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    'vars for chart
    Private dtChartData As New DataTable
    ''' <summary>
    ''' Event gate. While it is 0, the account, search and filter change handlers, loadPage and
    ''' loadChartData return without doing anything. It starts at 0 as an Integer default, so
    ''' selection events raised while Page_Loaded fills the controls do not load data before the
    ''' index exists.
    ''' </summary>
    Private lf As Integer
    'for combo and text
    Private dsDefaults As New DataSet
    ''' <summary>
    ''' Date range for the statement tab. The dates come either from the selected ledger period or
    ''' from the Select Dates dialog; loadChartData declares locals with the same names and does not
    ''' use these fields.
    ''' </summary>
    Private fromDate As Date
    Private tillDate As Date
    ''' <summary>
    ''' True while the statement follows cmbSelectedPeriod. The dates dialog sets it to False so
    ''' that reloads keep the custom range, and the next period change sets it back to True.
    ''' </summary>
    Private usePeriodDate As Boolean
    ''' <summary>
    ''' Ledger periods with an extra "This Day" row at index 0, so each row index equals the
    ''' matching cmbSelectedPeriod index.
    ''' </summary>
    Private dtAccountPeriods As New DataTable
    ''' <summary>
    ''' Cache of account types for the create form, filled once by loadTypeandCurrency. Table 0 row
    ''' n matches cmbAccountTypeNew item n and carries LowerLimit and UpperLimit for that type.
    ''' </summary>
    Private dsAttributesCache As New DataSet
    'vars for printing
    Dim lp As Integer
    ''' <summary>
    ''' Print state kept across PrintPage calls: lp is the next grid row to print and pc is the last
    ''' page number printed. Both are reset before each print job.
    ''' </summary>
    Dim pc As Integer

    ''' <summary>
    ''' Write-only; the page reads the value only through m_UserS.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    ''' <summary>
    ''' Order matters here. The grid style and the periods load first, the search history fills
    ''' cmbSearchIndex before a default search text is chosen, and lf becomes 1 only after the index
    ''' is loaded. Because of this, the events raised during setup are ignored until the first
    ''' findIndex.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)

        statBarSettings()
        setdgvJournal_Style()

        ' Selecting period 0 inside loadLedgerPeriods raises cmbSelectedPeriod_SelectionChanged.
        ' loadJournalDetails then returns at once because no account is selected yet.
        loadLedgerPeriods()
        ' This raises ValueChanged while lf is still 0, so loadPage ignores it. The chart's
        ' default range therefore starts six months back.
        wfdateTimeFromPicker.Value = Now.AddMonths(-6)

        loadSearchHistory()

        If loadIndex() = True Then
            Try
                Dim rkey1 As Microsoft.Win32.RegistryKey
                Dim sRegIndex As Integer


                Try
                    ' The key is opened writable under the current user and is named after the
                    ' page. When the key is missing, rkey1 is Nothing and the checkbox keeps its
                    ' XAML state.
                    rkey1 = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + Me.Name, True)

                    If Not (rkey1 Is Nothing) Then
                        ' saveIndexes writes CInt(IsChecked), which is -1 for True and 0 for
                        ' False. CBool turns -1 back into True; for example, a stored "-1"
                        ' restores search by name.
                        sRegIndex = CInt(rkey1.GetValue("filter", 0))
                        rkey1.Close()
                        chkSearchBy.IsChecked = CBool(sRegIndex)
                    End If
                Catch ex As Exception

                End Try

                ' The first history line is the most recently used search, because saveIndexes
                ' writes the newest entry first. With an empty history, the search starts at
                ' account "0".
                Dim sIndex As String = "0"

                If cmbSearchIndex.Items.Count > 0 Then
                    sIndex = cmbSearchIndex.Items(0).ToString
                End If
                cmbSearchIndex.Text = sIndex

                ' Enabling the gate here lets findIndex's loadPage run, so the opening tab shows
                ' data for the account that was found.
                lf = 1                                    'Load cmbAccountIDs with most recent account ID
                findIndex(False)

                ' When the search found nothing, this still fills lblRowCount, for example "Row 0
                ' of 40", and then exits because no account is selected.
                indexBinding(False)

            Catch ex As Exception
                Dim s As String = Title + " , Error  - unable to load form  "
                ErrorMsgWrite.WriteMsg(s, ex.Message, True)
            End Try
        End If

    End Sub
    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            Dim s As String = Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(s, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim admindlg As New frmAdmin()
        If admindlg.ShowDialog = Windows.Forms.DialogResult.OK Then
        End If
        admindlg.Dispose()
    End Sub
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            ' Returns to the previous journal entry when there is one. Otherwise it goes to
            ' HomePage.xaml, so the page never closes to a blank frame.
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim NavService As NavigationService = NavigationService.GetNavigationService(Me)
                NavService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try


    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub


    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim adminAbout As New frmAbout()
        adminAbout.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    Private Sub getHelpFile()
        Try

            Dim objNav As NavigationService = NavigationService.GetNavigationService(Me)
            ' The second argument fills Navigate's navigationState parameter. The True value asks
            ' the navigation service to sandbox the external help content.
            objNav.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)

        Catch ex As Exception
            Dim s As String = Title + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(s, ex.Message, True)
        End Try

    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim NavService As NavigationService = NavigationService.GetNavigationService(Me)
                NavService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            Dim s As String = Title + " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(s, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False after reporting the error, so Page_Loaded skips all further setup and leaves
    ''' the page without an index.
    ''' </summary>
    Private Function loadIndex() As Boolean
        Dim i As Integer
        Dim ot As rem_gen.IglAccountsform
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' Activator.GetObject only builds a remoting proxy for the URI from the settings. No
            ' connection is made until the first method call, so a server that cannot be reached
            ' fails on loadAccountIndex1 and lands in the Catch.
            ot = DirectCast(System.Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)

            ' The copy detaches the table from the proxy's result. Each combo item is built by
            ' getItem from the row number, ID and name, in row order, which creates the
            ' combo-to-row pairing the rest of the page relies on.
            dtIndex = ot.loadAccountIndex1(0, My.Settings.UserID, m_UserS).Copy
            For i = 0 To dtIndex.Rows.Count - 1
                cmbAccountIDs.Items.Add(getItem(i, dtIndex.Rows(i).Item("AccountID"), dtIndex.Rows(i).Item("AccountName"), ""))
            Next
            Return True

        Catch ex As Exception
            Dim s As String = Title + ",  Error - unable to load index "
            ErrorMsgWrite.WriteMsg(s, ex.Message, True)
            Return False
        End Try
    End Function



    ''' <summary>
    ''' Reads one search string per line from the same file that saveIndexes writes. On a first run
    ''' the file does not exist; the exception is reported through WriteMsg and the history stays
    ''' empty.
    ''' </summary>
    Private Sub loadSearchHistory()
        Try
            Dim strline As String

            Dim myStreamReader As System.IO.StreamReader

            ' The path is the application folder plus the page name plus "index99.txt", so each
            ' page that uses this pattern keeps a separate history file.
            myStreamReader = New System.IO.StreamReader(My.Application.Info.DirectoryPath + "\" + Me.Name + "index99.txt", True)
            Do While myStreamReader.Peek() <> -1

                strline = myStreamReader.ReadLine()
                cmbSearchIndex.Items.Add(strline)

            Loop
            myStreamReader.Close()
        Catch ex As Exception
            Dim s As String = Title + " , Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(s, ex.Message, False)

        End Try
    End Sub
    ''' <summary>
    ''' setup styling of datagridview
    ''' </summary>
    Private Sub setdgvJournal_Style()
        ' The grid is read-only with whole-row selection. AutoGenerateColumns builds the columns
        ' from whatever table loadJournalDetails binds, so the printout follows the service's
        ' column set.
        With dgvJournal
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
        End With

    End Sub

    'Printing and Excel
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


        ' Stops before any print dialog opens when the machine has no printers.
        If PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Title)
            Exit Sub
        End If
        stdprint()
    End Sub

    Private Sub stdprint()

        Dim tabName As TabItem

        ' Only the statement tab prints through this path; the summary chart has its own print
        ' button that uses the chart library.
        tabName = TabControl1.SelectedItem
        If tabName.Name.ToString = "TabPageStatement" Then
            setdgvJournal_Print()
            Exit Sub

        End If
    End Sub
    Private Sub setdgvJournal_Print()
        Dim pd As New System.Drawing.Printing.PrintDocument
        pd.DefaultPageSettings.Landscape = True
        pd.DocumentName = Title
        ' dgvJournal_Print is called once per page until it sets HasMorePages to False. Resetting
        ' lp and pc just before Print makes a repeated job start again at row 0, page 1.
        AddHandler pd.PrintPage, AddressOf dgvJournal_Print
        Dim dlg As System.Windows.Forms.PrintDialog = New System.Windows.Forms.PrintDialog()
        dlg.Document = pd
        Dim result As DialogResult = dlg.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            pd.Print()
        End If
    End Sub
    ''' <summary>
    ''' Each page repeats the same header (company name, page title, account, tab header with the
    ''' caption filter and a rule), then the column headers. It prints rows from lp onward until the
    ''' page is full or the grid runs out, and then draws the footer with the page number, print
    ''' time and user.
    ''' </summary>
    Private Sub dgvJournal_Print(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)


        Try

            Dim m_Font As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim g_Font As New System.Drawing.Font("Arial", 7)

            Dim lhead As Single
            Dim lhead2 As Single

            Dim colWidth As Integer
            Dim colCount As Integer
            Dim k As Integer
            Dim rowsPerPage As Single

            ' All positions are in the printer's page units, measured from the margin box.
            Dim xStart As Single = e.MarginBounds.Left
            Dim yStart As Single = e.MarginBounds.Top

            Dim tabname As TabItem
            Dim m_Font2 As New System.Drawing.Font("Arial", 10)

            ' lhead is the small font's line height and sets the row spacing. lhead2, from the
            ' 10-point font, spaces the header lines.
            lhead = g_Font.GetHeight(e.Graphics)
            lhead2 = m_Font2.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, m_Font, System.Drawing.Brushes.Black, xStart, yStart)
            yStart = yStart + lhead2
            yStart = yStart + lhead2
            e.Graphics.DrawString(Me.Title, m_Font2, System.Drawing.Brushes.Black, xStart, yStart)

            yStart = yStart + lhead2
            yStart = yStart + lhead
            e.Graphics.DrawString("account: " + cmbAccountIDs.Text, g_Font, System.Drawing.Brushes.Black, xStart, yStart)
            yStart = yStart + lhead2

            tabname = TabControl1.SelectedItem
            e.Graphics.DrawString(tabname.Header.ToString + "  filter: " + txtCaptionText.Text, g_Font, System.Drawing.Brushes.Black, xStart, yStart)
            yStart = yStart + lhead2
            Dim topLeft As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Left, yStart)
            Dim topRight As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Right, yStart)
            e.Graphics.DrawLine(Pens.Black, topLeft, topRight)
            yStart = yStart + lhead
            'count visible columns
            For k = 0 To dgvJournal.Columns.Count - 1
                ' Only visible columns get space. The margin width is divided evenly among them;
                ' for example, a width of 1000 and four visible columns give 250 per column.
                ' Because colWidth is an Integer, a fractional quotient is rounded.
                If dgvJournal.Columns.Item(k).Visible = True Then
                    colCount = colCount + 1
                End If
            Next
            'set size
            colWidth = e.MarginBounds.Right - e.MarginBounds.Left
            'divide by number of columns
            colWidth = colWidth / colCount
            Dim newStringFormat As StringFormat = New StringFormat()
            ' Headers longer than a column are cut off with an ellipsis instead of running into
            ' the next column.
            newStringFormat.Trimming = StringTrimming.EllipsisCharacter

            'set column headers
            For colCount = 0 To dgvJournal.Columns.Count - 1
                If dgvJournal.Columns.Item(colCount).Visible = True Then
                    Dim rectang As RectangleF = New RectangleF(xStart, yStart, colWidth, lhead)
                    e.Graphics.DrawString(dgvJournal.Columns.Item(colCount).HeaderText.ToString, g_Font, System.Drawing.Brushes.Black, rectang, newStringFormat)
                    xStart = xStart + colWidth
                End If
            Next
            yStart = yStart + lhead2
            xStart = e.MarginBounds.Left

            'set rows
            rowsPerPage = CInt((e.MarginBounds.Bottom - 25 - yStart) / (lhead + lhead))
            ' rowsPerPage is the space left above a 25-unit footer band divided by two line
            ' heights, because each row takes lhead twice. For example, with a Bottom of 1000, a
            ' yStart of 250 and an lhead of 12, (1000 - 25 - 250) / 24 is about 30.2, which gives
            ' 30 rows.
            k = 0
            While k < rowsPerPage
                ' Stops early on the last page. lp carries over between calls, so the next page
                ' continues at the first row not yet printed.
                If lp = dgvJournal.Rows.Count Then
                    Exit While
                End If

                For colCount = 0 To dgvJournal.Columns.Count - 1
                    If dgvJournal.Columns.Item(colCount).Visible = True Then
                        Dim nrectang As RectangleF = New RectangleF(xStart, yStart, colWidth, lhead)
                        ' Every column except the grid's last one gets an ellipsis. The last
                        ' column index is printed without trimming.
                        If colCount < dgvJournal.Columns.Count - 1 Then
                            newStringFormat.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            newStringFormat.Trimming = StringTrimming.None
                        End If

                        ' Date cells are parsed from their formatted text and printed as short
                        ' dates so that time parts are dropped. Empty date cells fall through to
                        ' the plain branch and print as empty text.
                        If dgvJournal.Rows.Item(lp).Cells(colCount).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvJournal.Rows.Item(lp).Cells(colCount).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgvJournal.Rows.Item(lp).Cells(colCount).FormattedValue.ToString()).ToShortDateString, g_Font, System.Drawing.Brushes.Black, nrectang, newStringFormat)
                        Else
                            e.Graphics.DrawString(dgvJournal.Rows.Item(lp).Cells(colCount).FormattedValue.ToString, g_Font, System.Drawing.Brushes.Black, nrectang, newStringFormat)
                        End If
                        xStart = xStart + nrectang.Width
                    End If
                Next
                yStart = yStart + lhead
                yStart = yStart + lhead
                xStart = e.MarginBounds.Left
                k += 1
                lp += 1
            End While

            ' More pages are requested while unprinted rows remain. With 65 rows at 30 per page,
            ' the job ends on the third page when lp reaches 65.
            If lp < dgvJournal.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' The footer rule sits 15 units above the bottom margin. The page number and print
            ' stamp are drawn at the margin line itself, inside the band that rowsPerPage kept
            ' free.
            Dim bottomLeft As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim bottomRight As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, bottomLeft, bottomRight)
            pc = pc + 1
            e.Graphics.DrawString("Page: " + pc.ToString, g_Font, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " + Now + "  Printed by: " + My.Settings.UserName, g_Font, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            m_Font.Dispose()
            g_Font.Dispose()
            m_Font2.Dispose()
            newStringFormat.Dispose()
        Catch ex As Exception
            Dim s As String = Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(s, ex.Message, True)
        End Try
    End Sub
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        stdexcel()
    End Sub
    ''' <summary>
    ''' Exports the same data that the open tab shows: the grid's bound table for the statement, or
    ''' the last table loaded for the chart for the summary. Other tabs do nothing.
    ''' </summary>
    Private Sub stdexcel()
        Dim tabName As TabItem
        tabName = TabControl1.SelectedItem
        If tabName.Name.ToString = "TabPageStatement" Then
            Dim o As New pmsPrintFunctions.ExcelPrintData
            o.CopyToExcel(dgvJournal.DataSource, "")
        ElseIf tabName.Name.ToString = "TabPageSummary" Then
            Dim o As New pmsPrintFunctions.ExcelPrintData
            o.CopyToExcel(dtChartData, "")
        End If

    End Sub

    ''' <summary>
    ''' Choosing a period switches the statement back to period dates, even after a custom range.
    ''' Handled stops the routed event from bubbling to an enclosing selector such as the tab
    ''' control.
    ''' </summary>
    Private Sub cmbSelectedPeriod_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        usePeriodDate = True
        loadJournalDetails()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Rebuilds the period list from the accounting-year start in the settings. The combo shows the
    ''' PeriodEnd value of each row, and its index is later used to read the row's PeriodStart.
    ''' </summary>
    Private Sub loadLedgerPeriods()
        Try

            Dim i As Integer
            Dim rw As DataRow
            dtAccountPeriods.Clear()

            ' Clear runs on the old table, and the table is then replaced by a fresh copy, so a
            ' reload does not keep old periods.
            dtAccountPeriods = glPeriods.GLperiods(CDate(My.Settings.AccYrStart)).Copy

            ' The first entry, "This Day", starts now. loadJournalDetails passes True to periodEnd
            ' for index 0, so this entry gets its own end-date rule.
            rw = dtAccountPeriods.NewRow
            rw.Item("PeriodEnd") = "This Day"
            rw.Item("PeriodStart") = Now
            dtAccountPeriods.Rows.InsertAt(rw, 0)
            dtAccountPeriods.AcceptChanges()
            cmbSelectedPeriod.Items.Clear()
            For i = 0 To dtAccountPeriods.Rows.Count - 1
                cmbSelectedPeriod.Items.Add(dtAccountPeriods.Rows(i).Item("PeriodEnd"))
            Next

            If cmbSelectedPeriod.Items.Count > 0 Then
                ' Selecting index 0 raises the selection event and so triggers a statement load
                ' for the current account, if one is selected.
                cmbSelectedPeriod.SelectedIndex = 0
            End If

        Catch ex As Exception
            Dim s As String = Title + ", Error - unable to load periods.  "
            ErrorMsgWrite.WriteMsg(s, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the statement of the selected account for the chosen period, or for the dates
    ''' picked with Select Dates.
    ''' </summary>
    Private Sub loadJournalDetails()
        Dim i As Integer = cmbAccountIDs.SelectedIndex
        If i < 0 Then
            Exit Sub
        End If
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' A Date field compared to Nothing matches the default 1 January 0001. This means
            ' period dates are also used when no range has been set yet, even while usePeriodDate
            ' is False.
            If usePeriodDate = True Or fromDate = Nothing Then
                ' PeriodStart is cut to midnight. The end date comes from glPeriods.periodEnd,
                ' with the second argument True only for the "This Day" entry.
                fromDate = CDate(dtAccountPeriods.Rows(cmbSelectedPeriod.SelectedIndex).Item("PeriodStart")).Date
                tillDate = glPeriods.periodEnd(fromDate, cmbSelectedPeriod.SelectedIndex = 0)
            End If
            Dim ot As rem_gen.IglAccountsform
            ot = DirectCast(System.Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)
            Dim dtJour As New rem_gen.glExtTransactionsdata
            ' The row index is the combo index, so this relies on the combo and dtIndex being in
            ' the same order.
            dtJour.AccountID = dtIndex.Rows(i).Item("AccountID")
            dtJour.fromDate = fromDate
            dtJour.tillDate = tillDate
            ' Binding the first returned table regenerates the grid columns, because
            ' AutoGenerateColumns is on.
            dgvJournal.DataSource = ot.loadAccountTransactions(dtJour, My.Settings.UserID, m_UserS).Tables(0)
            ' The caption shows the range, and the print header repeats it as the filter text.
            txtCaptionText.Text = fromDate.ToShortDateString + " - " + tillDate.ToShortDateString
        Catch ex As Exception
            Dim s As String = Title + ",  Error - unable to load account transactions "
            ErrorMsgWrite.WriteMsg(s, ex.Message, True)
        End Try
    End Sub
    Private Sub btnSelectNewDate_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Using ds As New frmbcjrFromToDLG
        ' The pickers are filled only when the stored dates are not below their MinDate. An unset
        ' field holds 1 January 0001, and assigning a date below MinDate makes DateTimePicker
        ' throw.
        If fromDate >= ds.DateTimePicker1.MinDate Then ds.DateTimePicker1.Value = fromDate
        If tillDate >= ds.DateTimePicker2.MinDate Then ds.DateTimePicker2.Value = tillDate
        ds.ShowDialog()
        If ds.DialogResult = Windows.Forms.DialogResult.OK Then
            If ds.cancel Then
                Exit Sub
            Else
                ' Clearing usePeriodDate before the load makes loadJournalDetails keep these
                ' dialog dates instead of the period's dates.
                usePeriodDate = False
                fromDate = ds.fromDate
                tillDate = ds.tillDate
                loadJournalDetails()
            End If

        End If
        End Using
    End Sub

    Private Sub dgvJournal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvJournal.Click

    End Sub

    'Key field binding/navigation
    Private Function indexBinding(ByVal getBal As Boolean) As Boolean
        ' Copies the selected row's name, creation date, type and default into the header
        ' controls. It optionally refreshes the balance, and returns False only when an exception
        ' was reported.
        Dim i As Integer = cmbAccountIDs.SelectedIndex
        Try

            ' The label counts from 1. With no selection, i is -1 and the label reads "Row 0 of
            ' N".
            lblRowCount.Text = "Row " + (i + 1).ToString + " of " + dtIndex.Rows.Count.ToString
            If i >= 0 Then

                ' Clearing the selection first means that a DefaultID missing from the list leaves
                ' SelectedIndex at -1 instead of keeping the previous account's default. The check
                ' below then falls back to the default with value 1.
                ListBoxglDefaults.SelectedIndex = -1
                txtAccountNameUpdateable.Text = dtIndex.Rows(i).Item("AccountName")
                lblDateCreated.Text = "Date Created: " + dtIndex.Rows(i).Item("DateCreated")
                txtAccountType.Text = dtIndex.Rows(i).Item("Type")
                ListBoxglDefaults.SelectedValue = dtIndex.Rows(i).Item("DefaultID")
                If ListBoxglDefaults.SelectedIndex < 0 Then
                    ListBoxglDefaults.SelectedValue = 1
                End If
                ' Page_Loaded passes False, which skips the remote balance call; selection changes
                ' pass True.
                If getBal = True Then
                    getBalance()
                End If

            Else
                Exit Function
            End If
        Catch ex As Exception
            Dim s As String = Title + " , Error  - unable to read account index  "
            ErrorMsgWrite.WriteMsg(s, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Fetches the balance of the selected account, shows the prefix text, currency symbol and
    ''' amount with two decimals, and returns the amount. When no account is selected or the call
    ''' fails, the function ends without Return, so it gives the Decimal default of 0.
    ''' </summary>
    Private Function getBalance() As Decimal
        Dim i As Integer = cmbAccountIDs.SelectedIndex
        If i < 0 Then
            Exit Function
        End If
        Dim dtBalance As DataTable = New DataTable
        Try
            Dim ot As rem_gen.IglAccountsform
            ot = DirectCast(System.Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)

            Dim dtJour As New rem_gen.glExtTransactionsdata

            dtJour.AccountID = dtIndex.Rows(i).Item("AccountID")

            dtBalance = ot.loadAccountBalance(dtJour, My.Settings.UserID, m_UserS).Copy

            ' Only the first row of the result is read. For example, a Balance of 1234.5 is shown
            ' as 1,234.50 with the row's prefix in front of the currency symbol.
            lblBalance.Text = "Balance   " + dtBalance.Rows(0).Item("BalancePrefix") + "  " + My.Settings.CurrencySymbol + "  " + (CDec(dtBalance.Rows(0).Item("Balance"))).ToString("N2")
            Return CDec(dtBalance.Rows(0).Item("Balance"))

        Catch ex As Exception
            Dim s As String = Title + ",  Error - unable to load account balance "
            ErrorMsgWrite.WriteMsg(s, ex.Message, True)

        End Try

    End Function

    Private Sub btnIndexFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        findIndex(False)
    End Sub

    Private Sub cmbSearchIndex_Keydown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)

        ' Return runs the search typed into the history box. Handled keeps the key from reaching
        ' other handlers.
        If e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Return Then
            findIndex(False)
            e.Handled = True
        End If
    End Sub

    Private Sub cmbSearchFilter_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Re-sorts the index when the filter changes, but only after setup, once lf is 1.
        If lf = 0 Then Exit Sub
        IndexSort()
        e.Handled = True
    End Sub

    Private Sub cmbAccountIDs_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        If lf = 0 Then Exit Sub
        ' The header fields refresh before the open tab reloads, and both use the new selection.
        indexBinding(True)


        Dim tabName As TabItem

        tabName = TabControl1.SelectedItem
        loadPage(tabName.Name.ToString)
        e.Handled = True
    End Sub

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The account combo's text is copied into the search box while lf is 0, so search-box
        ' events do not fire a second search. findIndex then searches for that text.
        lf = 0
        cmbSearchIndex.Text = cmbAccountIDs.Text
        lf = 1
        findIndex(False)
    End Sub
    Private Sub cmbAccountIDs_Keydown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)

        If e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Escape Or e.Key = System.Windows.Input.Key.Return Then
            btnGo_Click(sender, e)
            e.Handled = True
        End If
    End Sub
    Private Sub chkSearchBy_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        IndexSort()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Re-sorts dtIndex by account ID or by name, following chkSearchBy. It rebuilds cmbAccountIDs
    ''' in the new order and keeps the same account selected. Nothing happens when the index is
    ''' empty or no account is selected.
    ''' </summary>
    Private Sub IndexSort()
        If dtIndex.Rows.Count = 0 Then
            Exit Sub
        End If
        Dim iSort As Integer
        Dim i As Integer = cmbAccountIDs.SelectedIndex
        If i < 0 Then
            Exit Sub
        End If
        Dim iID As Integer
        Dim iName As String = ""
        Dim k As Integer
        ' The key of the selected account is saved before sorting, because its row index changes
        ' once the table is reordered.
        If chkSearchBy.IsChecked = False Then
            iSort = 0
            iID = dtIndex.Rows(i).Item("AccountID")
        Else
            iSort = 1
            iName = dtIndex.Rows(i).Item("AccountName")

        End If

        ' iSort is used as a column position: column 0 when sorting by ID and column 1 when
        ' sorting by name. The same positions are used below and in saveIndexes.
        dtIndex = tableSort.SortTable(dtIndex, iSort, True, Nothing).Copy
        'find selected item
        For i = 0 To dtIndex.Rows.Count - 1
            If chkSearchBy.IsChecked = False Then

                If dtIndex.Rows(i).Item(iSort) = iID Then
                    Exit For
                Else


                    Continue For
                End If
            End If
            If dtIndex.Rows(i).Item(iSort) = iName Then
                Exit For
            End If
        Next
        'disable change event
        lf = 0
        ' The combo is rebuilt with lf at 0, so clearing and adding items does not trigger loads
        ' for the accounts passing through the selection.
        cmbAccountIDs.Items.Clear()
        For k = 0 To dtIndex.Rows.Count - 1
            cmbAccountIDs.Items.Add(getItem(k, CInt(dtIndex.Rows(k).Item("AccountID")), CStr(dtIndex.Rows(k).Item("AccountName")), "Index"))
        Next
        'reset change event
        lf = 1
        ' Clearing the items reset the selection to -1. With lf back at 1, this assignment raises
        ' the change handler, which binds the account and reloads the open tab.
        cmbAccountIDs.SelectedIndex = i
        indexBinding(True)

    End Sub




    Private Sub cmbSearchIndex_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If lf = 0 Then Exit Sub

        ' Choosing a history entry copies it into the text and searches for it at once. Selection
        ' changes that add nothing are ignored.
        If e.AddedItems.Count > 0 Then
            cmbSearchIndex.Text = e.AddedItems(0).ToString
            findIndex(False)
        End If
        e.Handled = True
    End Sub


    ''' <summary>
    ''' Looks up the text in cmbSearchIndex in dtIndex, by ID or by name, and selects the matching
    ''' row. It records the text as the newest history entry and reloads the open tab. The fromIndex
    ''' argument is not read in this method.
    ''' </summary>
    Private Sub findIndex(ByVal fromIndex As Boolean)
        'Search for first occurence of string starting with value in cmbSearchIndex.text
        Dim SrchStr As String = cmbSearchIndex.Text

        Dim iSort As Integer
        Dim iStart As Integer

        Dim tabName As TabItem

        ' Name searches accept any text, but ID searches need a whole number first. For example,
        ' "12a" shows a message and nothing changes.
        If chkSearchBy.IsChecked = True Then
            iSort = 1
        Else
            'check for whole number

            If WholeNumber.valid(SrchStr) = False Then
                System.Windows.Forms.MessageBox.Show("Value must be a whole number", "Index Search", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            iSort = 0
        End If

        ' The returned value is used both as a dtIndex row and as a combo index. A negative result
        ' means no match, and the page is left unchanged.
        iStart = IndexSearch.indexSearch(SrchStr, dtIndex, -1, iSort)
        If iStart >= 0 Then
            ' With the gate closed, changing the selection does not start a load of its own.
            ' indexBinding and loadPage below then run once, in a known order.
            lf = 0
            cmbAccountIDs.SelectedIndex = iStart
            ' Removing the text before inserting it at position 0 keeps each search string once,
            ' with the newest first. saveIndexes later writes this order to the file.
            If cmbSearchIndex.Items.Contains(SrchStr) Then
                cmbSearchIndex.Items.Remove(SrchStr)
            End If
            cmbSearchIndex.Items.Insert(0, SrchStr)
            indexBinding(True)
            ' The box is cleared while lf is still 0, so the text change does not run another
            ' search.
            cmbSearchIndex.Text = ""
            lf = 1

            tabName = TabControl1.SelectedItem

            loadPage(tabName.Name.ToString)

        End If
    End Sub

    ''' <summary>
    ''' Changing SelectedIndex raises cmbAccountIDs_SelectionChanged, which does the binding and the
    ''' tab reload. The bounds checks keep the index inside the list.
    ''' </summary>
    Private Sub btnIndexPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cmbAccountIDs.SelectedIndex > 0 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex - 1
        End If

    End Sub

    Private Sub btnIndexNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If cmbAccountIDs.SelectedIndex < (cmbAccountIDs.Items.Count - 1) Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex + 1
        End If

    End Sub

    ''' <summary>
    ''' The lookup dialog gets copies of the type cache, when it has been loaded, and of the index,
    ''' so changes made in the dialog do not touch the page's tables.
    ''' </summary>
    Private Sub btnSelectAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim df As New frmGeneralLedgerIndex
        If dsAttributesCache.Tables.Count > 0 Then
            df.dtTypes = dsAttributesCache.Tables(0).Copy
        End If

        df.dtGLIndex = dtIndex.Copy
        df.ShowDialog()
        If df.DialogResult = Windows.Forms.DialogResult.OK Then

            ' The dialog returns an account ID, so the search switches to ID mode before findIndex
            ' checks that the text is a whole number.
            chkSearchBy.IsChecked = False
            cmbSearchIndex.Text = df.AccountID.ToString
            findIndex(df.AccountID <> 0)

        End If
        df.Dispose()
    End Sub

    Public Sub SetControlFillProperties()

        ' Each chart setup method brackets its changes with SuspendChartLayout and
        ' ResumeChartLayout, so the chart lays itself out once per method instead of once per
        ' property.
        m_ChartControl.SuspendChartLayout()

        ' Set the Radius X and Y
        m_ChartControl.Charts.ControlLayout.RadiusX = 15
        m_ChartControl.Charts.ControlLayout.RadiusY = 15
        ' Set the Fill
        Dim fill As Manco.Chart.Layouts.Fill = m_ChartControl.Charts.ControlLayout.Fill
        fill.ShowBorder = True
        fill.Border.Width = 2
        fill.Border.Brush.Color = System.Windows.Media.Color.FromArgb(255, 118, 136, 221)
        'Resume the chart layout
        m_ChartControl.ResumeChartLayout(True)

    End Sub
    ''' <summary>
    ''' Sets the chart title and footer. The first existing title and footer are reused and created
    ''' only when the collections are empty, so repeated loads do not stack extra titles.
    ''' </summary>
    Public Sub SetupTitlesAndFooters(ByVal Title1 As String, ByVal Title2 As String, ByVal fromDate As Date, ByVal tillDate As Date)

        m_ChartControl.SuspendChartLayout()
        Dim fill As Manco.Chart.Layouts.Fill
        ' Control Titles
        Dim control_titles As Manco.Chart.Layouts.Titles
        Dim control_title As Manco.Chart.Layouts.TextBlock = Nothing
        If (m_ChartControl.Charts.ControlLayout.Titles.Count = 0) Then
            control_title = m_ChartControl.Charts.ControlLayout.Titles.CreateTitle()
        Else
            control_title = m_ChartControl.Charts.ControlLayout.Titles.Item(0)
        End If

        ' A string compare against the empty string: any non-empty Title2 is appended after a
        ' dash. loadChartData passes an empty string, so only Title1 shows.
        If Title2 > "" Then
            control_title.Text = Title1 + " - " + Title2
        Else
            control_title.Text = Title1
        End If

        control_title.TextAlignment = TextAlignment.Center
        control_title.Style.Brush.Color = Colors.DarkBlue
        control_title.Style.FontSize = 14
        control_title.Style.Typeface.FontFamily = "Arial"
        control_title.Style.Typeface.FontWeight = FontWeights.Bold
        fill = control_title.Style.Fill
        fill.Brush.Color = Colors.White

        ' Control Footers
        control_titles = m_ChartControl.Charts.ControlLayout.Footers
        control_titles.Location = 5
        Dim control_footer As Manco.Chart.Layouts.TextBlock = Nothing
        If (m_ChartControl.Charts.ControlLayout.Footers.Count = 0) Then
            control_footer = m_ChartControl.Charts.ControlLayout.Footers.CreateTitle()
        Else
            control_footer = m_ChartControl.Charts.ControlLayout.Footers.Item(0)
        End If
        ' The footer names the month and year at each end of the range, taken from the same
        ' whole-month dates that were sent to the service.
        control_footer.Text = glPeriods.returnMonthName(fromDate.Month) + " " + fromDate.Year.ToString + "  till " + glPeriods.returnMonthName(tillDate.Month) + " " + tillDate.Year.ToString

        control_footer.TextAlignment = TextAlignment.Center
        control_footer.Style.Brush.Color = Colors.Black
        control_footer.Style.FontSize = 12
        control_footer.Style.Typeface.FontFamily = "Arial"
        control_footer.Style.Typeface.FontWeight = FontWeights.Normal
        fill = control_footer.Style.Fill
        fill.Brush.Color = Colors.White

        're-enable
        m_ChartControl.ResumeChartLayout(True)

    End Sub
    Public Sub ShowTitlesLayoutForm()

        ' The Show...LayoutForm methods open the chart library's editor for one layout component,
        ' centred on the screen.
        Manco.Chart.ChartUtilities.EditLayoutComponent( _
            CType(m_ChartControl.Charts.ControlLayout.Titles, Manco.Chart.Layouts.BaseLayoutComponent), _
                Windows.WindowStartupLocation.CenterScreen, Nothing)

    End Sub
    Public Sub ShowFootersLayoutForm()

        Manco.Chart.ChartUtilities.EditLayoutComponent( _
            CType(m_ChartControl.Charts.ControlLayout.Footers, Manco.Chart.Layouts.BaseLayoutComponent), _
                Windows.WindowStartupLocation.CenterScreen, Nothing)

    End Sub
    Private Sub SetAxisProperties()


        Dim control_title As Manco.Chart.Layouts.TextBlock
        Dim fill As Manco.Chart.Layouts.Fill
        Dim fill1 As Manco.Chart.Layouts.Fill
        ' Disable layout
        m_ChartControl.SuspendChartLayout()
        ' These settings reach into Charts.Item(0), so they assume the control defines at least
        ' one chart, the same chart loadChartData fills.
        control_title = CType(m_ChartControl.Charts.Item(0).Layout.Categories, Manco.Chart.Layouts.AxisDecoration).Title
        control_title.TextAlignment = TextAlignment.Center
        control_title.Style.Brush.Color = Colors.Black
        control_title.Style.FontSize = 12
        control_title.Style.Typeface.FontFamily = "Arial"
        control_title.Style.Typeface.FontWeight = FontWeights.Normal

        control_title = CType(m_ChartControl.Charts.Item(0).Layout.SeriesList, Manco.Chart.Layouts.AxisDecoration).Title
        control_title.Style.Brush.Color = Colors.Black
        control_title.Style.FontSize = 12
        control_title.TextAlignment = TextAlignment.Left
        control_title.Style.Typeface.FontFamily = "Arial"
        control_title.Style.Typeface.FontWeight = FontWeights.Normal

        control_title = CType(m_ChartControl.Charts.Item(0).Layout.Values, Manco.Chart.Layouts.AxisDecoration).Title
        ' The value axis is titled with the currency symbol from the settings, because the plotted
        ' values are amounts.
        control_title.Text = My.Settings.CurrencySymbol
        control_title.Style.Brush.Color = Colors.Black
        control_title.Style.FontSize = 14
        control_title.Style.Typeface.FontFamily = "Arial"
        control_title.TextAlignment = TextAlignment.Center
        control_title.Style.Typeface.FontWeight = FontWeights.Bold

        ' Set the legend Placement , fill and border
        Dim legend As Manco.Chart.Layouts.Legend = m_ChartControl.Charts.Item(0).Layout.Legend
        legend.Placement = Manco.Chart.Layouts.LegendPlacement.Right
        legend.Style.Brush.Color = Colors.Black
        fill = legend.Style.Fill
        fill.Brush.Color = System.Windows.Media.Color.FromArgb(127, 255, 255, 255)
        fill.ShowBorder = True
        fill.Border.Brush.Color = Colors.Red
        fill.Border.Width = 2
        'set shape
        legend.ShapeDefinition.ShapeType = Manco.Chart.Layouts.ShapeType.RoundedRectangle
        legend.ShapeDefinition.RadiusX = 10
        legend.ShapeDefinition.RadiusY = 10

        ' The legend is laid out in two rows and one column.
        legend.Rows = 2
        legend.Columns = 1


        ' Set the Element Border and Width
        m_ChartControl.Charts.Item(0).Layout.Element.Border.Brush.Color = Colors.White
        m_ChartControl.Charts.Item(0).Layout.Element.Border.Width = 2

        ' Show Shadow
        m_ChartControl.Charts.Item(0).Layout.Element.ShowShadow = True
        m_ChartControl.Charts.Item(0).Layout.Element.UseBevelEffect = True

        'Use Series Color
        m_ChartControl.Charts.Item(0).Layout.Element.UseSeriesColor = True

        ' Set the Element label fonts , fill and format
        m_ChartControl.Charts.Item(0).Layout.Element.ShowValues = True
        m_ChartControl.Charts.Item(0).Layout.Element.ElementLabel.Style.Typeface.FontFamily = "Arial"
        m_ChartControl.Charts.Item(0).Layout.Element.ElementLabel.Style.FontSize = 11
        m_ChartControl.Charts.Item(0).Layout.Element.ElementLabel.Style.Brush.Color = Colors.Black
        CType(m_ChartControl.Charts.Item(0).Layout.Element.ElementLabel, Manco.Chart.Layouts.Label).Rotation = 90
        ' Element labels show values with one decimal. The rotation applied last is 0, so the
        ' labels stay horizontal.
        CType(m_ChartControl.Charts.Item(0).Layout.Element.ElementLabel, Manco.Chart.Layouts.Label).Format = "{0:N1}"
        CType(m_ChartControl.Charts.Item(0).Layout.Element.ElementLabel, Manco.Chart.Layouts.Label).Rotation = 0
        fill1 = m_ChartControl.Charts.Item(0).Layout.Element.ElementLabel.Style.Fill
        fill1.Brush.Color = Colors.White

        'set axis labels
        Dim titlelabel As Manco.Chart.Layouts.Label = CType(m_ChartControl.Charts.Item(0).Layout.Categories, Manco.Chart.Layouts.AxisDecoration).Label
        titlelabel.Format = "{0}"
        titlelabel.Style.FontSize = 12
        titlelabel.Style.Brush.Color = Colors.Black
        titlelabel.Style.Typeface.FontFamily = "Arial"
        titlelabel.Style.Typeface.FontWeight = FontWeights.Normal
        titlelabel.Rotation = 0

        titlelabel = CType(m_ChartControl.Charts.Item(0).Layout.Values, Manco.Chart.Layouts.AxisDecoration).Label
        ' The value axis shows whole numbers with group separators, for example 12,345.
        titlelabel.Format = "{0:N0}"
        titlelabel.Style.FontSize = 11
        titlelabel.Style.Brush.Color = Colors.Black
        titlelabel.Style.Typeface.FontFamily = "Arial"
        titlelabel.Style.Typeface.FontWeight = FontWeights.Normal
        titlelabel.Rotation = 0

        ' Set the Series layout Tooltip 
        CType(m_ChartControl.Charts.Item(0).Layout.SeriesList, Manco.Chart.Layouts.DimensionDecoration).Tooltip.Format = "{0} - {1:N2}"

        ' Set the Categories layout Tooltip
        CType(m_ChartControl.Charts.Item(0).Layout.Values, Manco.Chart.Layouts.DimensionDecoration).Tooltip.Format = "{0}, {1} - {2:N2}"

        ' Enable layout
        m_ChartControl.ResumeChartLayout(True)


    End Sub
    ''' <summary>
    ''' A scale minimum of 0 anchors the value axis at zero, and light grey major gridlines help
    ''' read the values.
    ''' </summary>
    Public Sub SetScaleProperties()

        ' Disable layout
        m_ChartControl.SuspendChartLayout()

        ' Set the Scale Min
        m_ChartControl.Charts.Item(0).Layout.ScaleAndGrid.Scale.Min = 0

        'Set the Value gridlines
        m_ChartControl.Charts.Item(0).Layout.ScaleAndGrid.Grid.ValueMajor = True
        m_ChartControl.Charts.Item(0).Layout.ScaleAndGrid.Grid.ValueMajorColor = Colors.LightGray

        ' Enable layout
        m_ChartControl.ResumeChartLayout(True)

    End Sub
    Public Sub ShowElementLayoutForm()

        Manco.Chart.ChartUtilities.EditLayoutComponent( _
            CType(m_ChartControl.Charts.Item(0).Layout.Element, Manco.Chart.Layouts.BaseLayoutComponent), _
                Windows.WindowStartupLocation.CenterScreen, Nothing)

    End Sub
    Public Sub ShowElementLabelLayoutForm()

        Manco.Chart.ChartUtilities.EditLayoutComponent( _
            CType(m_ChartControl.Charts.Item(0).Layout.Element.ElementLabel, Manco.Chart.Layouts.BaseLayoutComponent), _
                Windows.WindowStartupLocation.CenterScreen, Nothing)

    End Sub
    Public Sub ShowControlFillLayoutForm()

        Manco.Chart.ChartUtilities.EditLayoutComponent( _
            CType(m_ChartControl.Charts.ControlLayout.Fill, Manco.Chart.Layouts.BaseLayoutComponent), _
                Windows.WindowStartupLocation.CenterScreen, Nothing)

    End Sub

    ''' <summary>
    ''' Marks the routed selection event as handled so it does not bubble to an enclosing selector's
    ''' handler. A default change is saved only with the update button.
    ''' </summary>
    Private Sub ListBoxglDefaults_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        e.Handled = True
    End Sub

    ''' <summary>
    ''' Each tab switch reloads that tab for the current account. Nothing is cached between visits
    ''' to the statement or summary tabs.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim tabName As TabItem

        tabName = TabControl1.SelectedItem

        loadPage(tabName.Name.ToString)
        e.Handled = True
    End Sub
    Private Sub loadPage(ByVal tabname As String)

        ' Reloads are skipped while lf is 0. The method sets lf to 1 on exit in every case where
        ' it ran, and the callers rely on this.
        If lf = 0 Then
            Exit Sub
        End If
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' The tab name picks the loader. An unknown name only toggles the cursor.
        If tabname = "TabPageStatement" Then

            loadJournalDetails()

        ElseIf tabname = "TabPageSummary" Then
            loadChartData()
            lblDateCreated.Text = ""

            txtCaptionText.Text = "Status"

        ElseIf tabname = "TabPageDefault" Then
            loadGLDefaults()
            ' The caption reads the defaults table row at the list's selected index. This works
            ' because the list is bound to that table's DefaultView in table order.
            If ListBoxglDefaults.SelectedIndex >= 0 AndAlso dsDefaults.Tables.Count > 0 Then
                txtCaptionText.Text = "Account GL Default " + dsDefaults.Tables(0).Rows(ListBoxglDefaults.SelectedIndex).Item("Description")
            Else
                txtCaptionText.Text = "Account GL Default  None"
            End If
        ElseIf tabname = "TabPageCreate" Then
            loadTypeandCurrency()
            txtCaptionText.Text = "Status"
            lblDateCreated.Text = ""

            ' Focus goes to the name box, so the create form can be filled right after switching
            ' tabs.
            txtNewAccountName.Focus()
        End If

        System.Windows.Forms.Cursor.Current = Cursors.Default
        lf = 1
    End Sub

    ''' <summary>
    ''' Changing either chart date reloads the open tab. On the statement tab this reruns the
    ''' statement with its own dates, not the picker dates.
    ''' </summary>
    Private Sub wfdateTimeFromPicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wfdateTimeFromPicker.ValueChanged
        Dim tabName As TabItem
        tabName = TabControl1.SelectedItem
        loadPage(tabName.Name.ToString)
    End Sub

    Private Sub wfdateTimeTillPicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wfdateTimeTillPicker.ValueChanged
        Dim tabName As TabItem
        tabName = TabControl1.SelectedItem
        loadPage(tabName.Name.ToString)
    End Sub
    Private Sub btnPrintChart_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Manco.Chart.ChartUtilities.Print(m_ChartControl)
    End Sub

    Private Sub btnSaveChartAsFile_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Manco.Chart.ChartUtilities.SaveImageToFile(m_ChartControl)
    End Sub
    Private Sub loadChartData()
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' Checked again because the method is also reachable from paths that do not pass
            ' through loadPage's gate.
            If lf = 0 Then Exit Sub
            Dim i As Integer = cmbAccountIDs.SelectedIndex
            If i < 0 Then

                Exit Sub
            End If

            ' The chart always covers whole months. The start is midnight at the beginning of day
            ' 1 of the From month. The end is 23:59:59.997 on the last day of the Till month,
            ' which is the 29th for February in a leap year. These locals hide the fromDate and
            ' tillDate fields used by the statement dialog.
            Dim fromDate As Date = New Date(wfdateTimeFromPicker.Value.Year, wfdateTimeFromPicker.Value.Month, 1, 0, 0, 0)
            Dim tillDate As Date = New Date(wfdateTimeTillPicker.Value.Year, wfdateTimeTillPicker.Value.Month, _
                                            System.DateTime.DaysInMonth(wfdateTimeTillPicker.Value.Year, wfdateTimeTillPicker.Value.Month), 23, 59, 59, 997)
            Dim ot As rem_gen.Iaccounts_rpt
            ot = DirectCast(System.Activator.GetObject(GetType(rem_gen.Iaccounts_rpt), locationURI), rem_gen.Iaccounts_rpt)
            dtChartData.Clear()
            Dim dtJournalData As New rem_gen.glExtTransactionsdata
            dtJournalData.fromDate = fromDate
            dtJournalData.tillDate = tillDate
            dtJournalData.AccountID = dtIndex.Rows(i).Item("AccountID")
            dtChartData = ot.glAccountsTrends(dtJournalData, My.Settings.UserID, m_UserS).Tables(0).Copy

            Dim category As DataColumn = Nothing
            Dim valueColumns As New List(Of DataColumn)()
            ' The service's trend table has a MonthName column that becomes the chart categories.
            ' Every other column becomes a value series, so extra columns from the service appear
            ' as extra series.
            For Each column As DataColumn In dtChartData.Columns
                If (column.ColumnName = "MonthName") Then
                    category = column
                Else
                    valueColumns.Add(column)
                End If
            Next

            ' The data is read column-wise: each row is one month and each value column one
            ' series, and values are formatted as whole numbers.
            Dim ds As Manco.Chart.Data.IChartDataSource = New Manco.Chart.Data.DataTableDataSource(dtChartData, Manco.Chart.Data.DataOrientation.Vertical, category, valueColumns, "{0:N0}")

            'load data
            m_ChartControl.Charts.Item(0).LoadData(ds, False, True)
            ' The styling methods run after LoadData, so they apply to the freshly loaded chart
            ' before Draw renders it.
            SetControlFillProperties()
            'set captions
            SetupTitlesAndFooters("Transaction Summary - Account:  " + dtIndex.Rows(i).Item("AccountID").ToString + "   " + dtIndex.Rows(i).Item("AccountName"), "", fromDate, tillDate)

            SetAxisProperties()
            SetScaleProperties()

            m_ChartControl.Draw()
        Catch ex As Exception
            Dim s As String = Title + ",  Error - unable to load chart"
            ErrorMsgWrite.WriteMsg(s, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the list of GL defaults only when dsDefaults has no tables. btnUpdateAccountDetails
    ''' clears those tables to force a refetch.
    ''' </summary>
    Private Function loadGLDefaults() As Boolean

        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            If dsDefaults.Tables.Count = 0 Then
                Dim ot As rem_gen.IglAccountsform
                Dim i As Integer

                ot = DirectCast(System.Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)

                ' The value and display paths are set before ItemsSource, so the items bind by
                ' DefaultID and show their Description.
                ListBoxglDefaults.SelectedValuePath = "DefaultID"
                ListBoxglDefaults.DisplayMemberPath = "Description"

                dsDefaults = ot.loadGLdefaults(My.Settings.UserID, m_UserS).Copy
                ListBoxglDefaults.ItemsSource = dsDefaults.Tables(0).DefaultView
                ' After a fresh load the list is cleared and then set to the current account's
                ' DefaultID. When nothing is selected, the method returns True with no item
                ' selected.
                ListBoxglDefaults.SelectedIndex = -1
                i = cmbAccountIDs.SelectedIndex
                If i < 0 Then
                    Exit Function

                Else
                    ListBoxglDefaults.SelectedValue = dtIndex.Rows(i).Item("DefaultID")
                End If

            End If
        Catch ex As Exception
            Dim s As String = Title + ",  Error - unable to read GL defaults "
            ErrorMsgWrite.WriteMsg(s, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Deletes the selected account on the server after a confirmation. Any nonzero balance needs a
    ''' second confirmation.
    ''' </summary>
    Private Sub btnDeleteItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Indx As Integer
        Dim answer As String
        Dim answer1 As String
        answer = System.Windows.Forms.MessageBox.Show("Delete this account?", Title, Windows.Forms.MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If answer = vbOK Then
            Indx = cmbAccountIDs.SelectedIndex
            If Indx < 0 Then
                Exit Sub
            End If

            ' getBalance also refreshes the balance label. A failed balance call returns 0, so in
            ' that case no second prompt appears.
            If Math.Abs(getBalance()) > 0 Then
                answer1 = System.Windows.Forms.MessageBox.Show("Balance not closed off. Delete anyway?", Title, Windows.Forms.MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
                If answer1 = vbCancel Then
                    Exit Sub
                End If
            End If

            Try
            Dim ot As rem_gen.IglAccountsform

            ot = DirectCast(System.Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)
            Dim dtJour As New rem_gen.glExtTransactionsdata
            dtJour.AccountID = dtIndex.Rows(Indx).Item("AccountID")
            ot.deleteGLAccount(dtJour, My.Settings.UserID, m_UserS)
            ' The row stays in place so that the combo and dtIndex keep the same indices. Its ID
            ' becomes 0, so later ID searches no longer find the deleted account.
            dtIndex.Rows(Indx).Item("AccountID") = 0
            lf = 0
            ' The combo item is marked rather than removed, with lf at 0 so that reselecting it
            ' does not reload. loadPage below then refreshes the open tab.
            cmbAccountIDs.Items(Indx) += "*deleted"
            cmbAccountIDs.SelectedIndex = Indx
            dtIndex.AcceptChanges()
            lf = 1
            Dim tabName As TabItem

            tabName = TabControl1.SelectedItem
            loadPage(tabName.Name.ToString)
            Catch ex As Exception
                Dim s As String = Title + ",  Error - unable to delete selected account  "
                ErrorMsgWrite.WriteMsg(s, ex.Message, True)
            End Try


        End If
    End Sub

    ''' <summary>
    ''' Sends the edited name and the chosen default for the selected account to the server, then
    ''' updates dtIndex, the combo item and the defaults list to match.
    ''' </summary>
    Private Sub btnUpdateAccountDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer = cmbAccountIDs.SelectedIndex
        If i < 0 Then Exit Sub
        If ListBoxglDefaults.SelectedIndex < 0 Then
            System.Windows.Forms.MessageBox.Show("Account Default must be specified", "Update Account", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' Only selected default values above 1 are compared against the other accounts. The scan
        ' stops at the first other account with the same DefaultID and names it in a message.
        If ListBoxglDefaults.SelectedValue > 1 Then
            For j As Integer = 0 To dtIndex.Rows.Count - 1
                If j <> i Then
                    If dtIndex.Rows(j).Item("DefaultID") = ListBoxglDefaults.SelectedValue Then
                        System.Windows.Forms.MessageBox.Show("Default assigned to Account " + dtIndex.Rows(j).Item("AccountName"), "Update Account", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit For
                    End If
                End If
            Next
        End If
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim ot As rem_gen.IglAccountsform
            Dim dtJour As New rem_gen.glExtTransactionsdata
            dtJour.AccountID = dtIndex.Rows(i).Item("AccountID")
            dtJour.strEntity = txtAccountNameUpdateable.Text
            ' The account type is sent unchanged from the index row; this screen edits only the
            ' name and the default.
            dtJour.EntityType = dtIndex.Rows(i).Item("AccountTypeID")
            dtJour.intEntity = CInt(ListBoxglDefaults.SelectedValue)
            ot = DirectCast(System.Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)
            ot.updateGLAccountdetails(dtJour, My.Settings.UserID, m_UserS)
            dtIndex.Rows(i).Item("AccountName") = txtAccountNameUpdateable.Text
            dtIndex.Rows(i).Item("DefaultID") = ListBoxglDefaults.SelectedValue
            ' The combo item is rebuilt from the updated row at the same index, with lf at 0 so no
            ' load runs while the text changes.
            lf = 0
            cmbAccountIDs.Items(i) = getItem(i, CInt(dtIndex.Rows(i).Item("AccountID")), CStr(dtIndex.Rows(i).Item("AccountName")), "Update")
            cmbAccountIDs.SelectedIndex = i
            lf = 1
            ' Dropping the cached tables makes loadGLDefaults fetch again and reselect by the
            ' account's new DefaultID.
            dsDefaults.Tables.Clear()
            loadGLDefaults()

        Catch ex As Exception
            Dim s As String = Title + ",  Error - unable to update selected account details  "
            ErrorMsgWrite.WriteMsg(s, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Only stops the routed event from bubbling to an enclosing selector's handler.
    ''' </summary>
    Private Sub cmbAccountTypeNew_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub loadTypeandCurrency()
        Try
            ' The types and currencies are fetched once per page instance. Later calls reuse
            ' dsAttributesCache, which btnSelectAccount_Click also passes to the lookup dialog.
            If dsAttributesCache.Tables.Count = 0 Then

                Dim ot As rem_gen.IglAccountsform
                ot = DirectCast(System.Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)

                dsAttributesCache = ot.loadGLTypeandCurrency(My.Settings.UserID, m_UserS)
                cmbAccountTypeNew.DisplayMemberPath = "AccountRange"
                cmbAccountTypeNew.SelectedValuePath = "TypeID"
                ' The combo shows each type's AccountRange text. Its index matches the table rows
                ' used for the range check when an account is created.
                cmbAccountTypeNew.ItemsSource = dsAttributesCache.Tables(0).DefaultView

            End If
        Catch ex As Exception
            Dim s As String = Title + ",  Error - unable to read GL attributes"
            ErrorMsgWrite.WriteMsg(s, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Validates the new account in a fixed order and stops at the first failure. A failure turns
    ''' the field yellow and sets its tooltip. Passing all checks inserts the account remotely and
    ''' appends it locally.
    ''' </summary>
    Private Sub btnCreateNewAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The highlights from a previous failed attempt are cleared before the checks run again.
        txtNewAccountName.Background = System.Windows.Media.Brushes.White
        txtNewAccountID.Background = System.Windows.Media.Brushes.White
        cmbAccountTypeNew.Background = System.Windows.Media.Brushes.White
        Dim Accid As Integer
        Dim indx As Integer
        Dim nrow As DataRow
        Dim dayE As Boolean = True


        'Do I have an account ID - Must be numeric and not already used
        If WholeNumber.valid(txtNewAccountID.Text) = False Then

            ' The tooltip gives the reason for the yellow highlight.
            txtNewAccountID.ToolTip = "Enter a whole number. e.g.(1,2,3..)"
            txtNewAccountID.Background = System.Windows.Media.Brushes.Yellow

            dayE = False
            Exit Sub
        End If
        'Is account id between range
        indx = cmbAccountTypeNew.SelectedIndex
        If indx < 0 Then
            cmbAccountTypeNew.ToolTip = "Account type must be selected"
            cmbAccountTypeNew.Background = System.Windows.Media.Brushes.Yellow

            dayE = False
            Exit Sub
        End If

        ' The range is inclusive at both ends. For example, with a type range of 1000 to 1999,
        ' 1999 passes and 2000 fails.
        If Not (CInt(txtNewAccountID.Text) >= dsAttributesCache.Tables(0).Rows(indx).Item("LowerLimit") And CInt(txtNewAccountID.Text) <= dsAttributesCache.Tables(0).Rows(indx).Item("UpperLimit")) Then
            txtNewAccountID.ToolTip = "New account no outside range"
            txtNewAccountID.Background = System.Windows.Media.Brushes.Yellow

            dayE = False
            Exit Sub
        End If

        ' Names are compared without regard to case, so "Cash" clashes with "cash". IDs are
        ' compared as numbers, and a deleted account's 0 ID never blocks a new ID.
        For Accid = 0 To dtIndex.Rows.Count - 1
            'is name used
            If String.Compare(txtNewAccountName.Text, dtIndex.Rows(Accid).Item("AccountName"), True) = 0 Then
                txtNewAccountName.ToolTip = "Account Name already exists. "
                txtNewAccountName.Background = System.Windows.Media.Brushes.Yellow

                dayE = False
                Exit Sub
            End If
            'is account id used
            If CInt(txtNewAccountID.Text) = dtIndex.Rows(Accid).Item("AccountID") Then
                txtNewAccountID.ToolTip = "Account no already exists. "
                txtNewAccountID.Background = System.Windows.Media.Brushes.Yellow
                dayE = False
                Exit Sub
            End If


        Next

        'Do I have a name
        If txtNewAccountName.Text = "" Then

            ' The empty-name check runs after the duplicate scan, so a blank name is reported only
            ' when no existing name matched it.
            txtNewAccountName.ToolTip = "Account name must be entered."
            txtNewAccountName.Background = System.Windows.Media.Brushes.Yellow
            dayE = False
            Exit Sub
        End If
        ' Every failed check above exits the method, so dayE is still True whenever this point is
        ' reached.
        If dayE = True Then
            Try
                Dim ot As rem_gen.IglAccountsform
                ot = DirectCast(System.Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)

                Dim arrayJanResults As New rem_gen.glExtTransactionsdata
                'also update classification
                arrayJanResults.AccountID = CInt(txtNewAccountID.Text)
                arrayJanResults.ItemNumber = txtNewAccountName.Text
                arrayJanResults.EntityType = cmbAccountTypeNew.SelectedValue
                ' The server insert comes before the local changes. A failure is reported in the
                ' Catch, and the index, the combo and the input boxes are left as they were.
                ot.insertNewGLAccount(arrayJanResults, My.Settings.UserID, m_UserS)

                ' The new row gets DefaultID 1 and the current time as its creation date, which
                ' matches the fallback default used by indexBinding.
                nrow = dtIndex.NewRow
                nrow.Item("AccountID") = txtNewAccountID.Text
                nrow.Item("AccountName") = txtNewAccountName.Text
                nrow.Item("AccountTypeID") = cmbAccountTypeNew.SelectedValue
                nrow.Item("DefaultID") = 1
                nrow.Item("DateCreated") = Now

                dtIndex.Rows.Add(nrow)
                dtIndex.AcceptChanges()
                ' The row is appended at the end of dtIndex and the item at the end of the combo,
                ' so their indices still match, even when the index was sorted earlier.
                cmbAccountIDs.Items.Add(getItem(dtIndex.Rows.Count - 1, CInt(txtNewAccountID.Text), txtNewAccountName.Text, "New"))

                Dim tabName As TabItem

                tabName = TabControl1.SelectedItem
                loadPage(tabName.Name.ToString)

            Catch ex As Exception
                Dim s As String = Title + ",  Error - unable to create new Account No  "
                ErrorMsgWrite.WriteMsg(s, ex.Message, True)
                Exit Sub
            End Try
            ' The inputs are cleared only on success, because the Catch exits first.
            txtNewAccountName.Text = ""
            txtNewAccountID.Text = ""

        End If
    End Sub

    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)
        saveIndexes()
    End Sub
    ''' <summary>
    ''' Writes the search history and the search-by choice so that Page_Loaded can restore them.
    ''' Exceptions in both parts are ignored, so a failed write does not stop the page from
    ''' unloading.
    ''' </summary>
    Private Sub saveIndexes()
        Dim I As Integer
        Try
            Dim s As String = "0"
            I = cmbAccountIDs.SelectedIndex
            If I >= 0 Then
                If chkSearchBy.IsChecked = False Then
                    ' The current account's ID (column 0) or name (column 1) becomes the newest
                    ' history entry. As a result, the next Page_Loaded opens on this account.
                    s = dtIndex.Rows(I).Item(0)
                ElseIf chkSearchBy.IsChecked = True Then

                    s = dtIndex.Rows(I).Item(1)
                End If
                If cmbSearchIndex.Items.Contains(s) Then
                    cmbSearchIndex.Items.Remove(s)
                End If
                cmbSearchIndex.Items.Insert(0, s)
            End If

            Dim j As Integer = 0

            If cmbSearchIndex.Items.Count > 0 Then
                Dim myStreamWriter As System.IO.StreamWriter = New System.IO.StreamWriter(My.Application.Info.DirectoryPath + "\" + Me.Name + "index99.txt", False)

                ' At most 25 entries are examined, newest first, and empty entries are skipped. A
                ' history of 30 lines is therefore cut to its first 25 when written.
                For Each s In cmbSearchIndex.Items
                    If s > "" Then
                        myStreamWriter.WriteLine(s)
                    End If
                    j = j + 1
                    If j = 25 Then
                        Exit For
                    End If
                Next
                myStreamWriter.Close()
            End If
        Catch ex As Exception

        End Try
        'Save search by regkey

        Try

            ' True is stored as "-1" and False as "0", which Page_Loaded reads back through CInt
            ' and CBool.
            Dim ival As Integer = CInt(chkSearchBy.IsChecked)
            Dim sKey As String = "SOFTWARE\Beltevex\" + Me.Name

            ' The page's key is opened writable. When it does not exist yet, the branch below
            ' creates it.
            Dim rkey As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey(sKey, True)
            If Not (rkey Is Nothing) Then
                rkey.SetValue("filter", ival.ToString)
                rkey.Close()
            Else
                ' When the page's key does not exist yet, it is created under Software\Beltevex
                ' under the current user.
                Dim skey1 As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim skey2 As Microsoft.Win32.RegistryKey = skey1.CreateSubKey("Beltevex")
                Dim skey3 As Microsoft.Win32.RegistryKey = skey2.CreateSubKey(Me.Name)
                skey3.SetValue("filter", ival.ToString)
                skey3.Close()
                skey2.Close()
                skey1.Close()

            End If
        Catch ex As Exception

        End Try


    End Sub
    Private Sub BackKey_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)

    End Sub

End Class
