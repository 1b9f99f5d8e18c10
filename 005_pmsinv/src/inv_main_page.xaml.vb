Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows.Forms.DataGridView
Imports rem_gen
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Windows.Forms
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports pmsPrintFunctions
Imports SharedFunctions
Imports System.Web

''' <summary>
''' Shows inventory reports in a hosted Windows Forms grid, one report per tab, with every report
''' fetched from a remote server over .NET remoting at a URI built from application settings. The
''' Loaded handler styles the grid, sets the load flag and loads the selected tab. After that, tab
''' changes, date-picker changes and the month checkbox all go through loadPage, which works out a
''' single-day or whole-month range and hands it to loadUsage, loadDebitCredit or the document
''' query. Printing is a two-step pair: printGrid resets the shared row and page counters, then
''' printDoc_PrintPage draws one page per call and resumes from where the last page stopped.
''' </summary>
Public Class inv_main_page
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + _
                          ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"

    ''' <summary>
    ''' Set from outside through the write-only UserS property and passed as the last argument of
    ''' every remote call; if it is never set, Nothing is sent.
    ''' </summary>
    Private m_UserS As String

    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property

    ''' <summary>
    ''' lf is the load flag: it stays 0 until the page has loaded, and every handler and loadPage
    ''' exit while it is 0, so events raised during control setup start no remote query. lp is the
    ''' index of the next grid row to print and pc the number of the last page printed; both persist
    ''' between PrintPage calls.
    ''' </summary>
    Private lf, lp, pc, surplus As Integer

    ''' <summary>
    ''' The grid is styled before anything is bound, and lf must be set to 1 before loadPage is
    ''' called, because loadPage returns at once while lf is 0.
    ''' </summary>
    Private Sub InventoryPage_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        statBarSettings()
        gridStyle()
        lf = 1

        Dim m_selectedTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(m_selectedTab.Name.ToString)
    End Sub
    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            Dim m_erStr As String = Me.Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(m_erStr, ex.Message, True)
        End Try

    End Sub
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim dlgConnect As New frmAdmin
        If dlgConnect.ShowDialog = System.Windows.Forms.DialogResult.OK Then

        End If
        dlgConnect.Dispose()

    End Sub
    ''' <summary>
    ''' Returns to the previous page in the navigation history if there is one, otherwise to
    ''' HomePage.xaml; any exception here is swallowed with no message.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim nsHome As NavigationService
                nsHome = NavigationService.GetNavigationService(Me)
                nsHome.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch : End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dlgHelp As New frmHelpDLG
        dlgHelp.Show()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dlgAbout As New frmAbout
        dlgAbout.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    Private Sub getHelpFile()

        Try
            Dim nsHelp As NavigationService
            nsHelp = NavigationService.GetNavigationService(Me)
            ' Opens the manual address from settings in this page's navigation frame; the final
            ' True asks WPF to sandbox the external content.
            nsHelp.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim m_erstr As String = (Me.Title + " , Error  - unable to load help file url ")
            ErrorMsgWrite.WriteMsg(m_erstr, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same back-or-home logic as the Close menu item, but a failure is logged through
    ''' ErrorMsgWrite instead of being ignored.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim nsHome As NavigationService
                nsHome = NavigationService.GetNavigationService(Me)
                nsHome.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim m_erstr As String = (Me.Title + " , Error  - unable to close")
            ErrorMsgWrite.WriteMsg(m_erstr, ex.Message, True)
        End Try

    End Sub
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Hands the DataTable currently bound to the grid to ExcelPrintData, with an empty string
        ' as the second argument.
        Dim xls As New ExcelPrintData()
        xls.CopyToExcel(CType(dgv1.DataSource, DataTable), "")
    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' An empty grid prints nothing, and no print dialog is shown.
        If dgv1.Rows.Count = 0 Then
            Exit Sub
        End If
        printGrid()
    End Sub



    ''' <summary>
    ''' Builds a portrait PrintDocument named after the selected tab's header. lp and pc are reset
    ''' only after the user confirms the dialog and just before Print; without the reset, a second
    ''' print would start past the last row and carry on the old page numbers.
    ''' </summary>
    Private Sub printGrid()

        Dim printDoc As New PrintDocument()
        printDoc.DefaultPageSettings.Landscape = False
        Dim m_selectedTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        printDoc.DocumentName = m_selectedTab.Header.ToString
        AddHandler printDoc.PrintPage, AddressOf printDoc_PrintPage
        Dim printDialog As New System.Windows.Forms.PrintDialog()
        printDialog.Document = printDoc
        Dim result As DialogResult = printDialog.ShowDialog()
        If result = DialogResult.OK Then
            lp = 0
            pc = 0
            printDoc.Print()
        End If
    End Sub

    ''' <summary>
    ''' Runs once per printed page. It draws the header (account name, title with tab header,
    ''' caption text and a rule), the headings of the visible columns, then as many rows as fit,
    ''' starting at lp. It sets HasMorePages so the PrintDocument calls it again for the remaining
    ''' rows, and ends with a footer.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim font16 As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim font12 As New Font("Arial", 10, FontStyle.Regular)
            Dim font10 As New Font("Arial", 7, FontStyle.Regular)
            Dim currentX As Single = e.MarginBounds.Left
            Dim currentY As Single = e.MarginBounds.Top
            ' lineHeight8 is the height of the 7-point font and sets the row pitch; lineHeight10
            ' comes from the 10-point font and is used for header spacing.
            Dim lineHeight8 As Single = font10.GetHeight(e.Graphics)
            Dim lineHeight10 As Single = font12.GetHeight(e.Graphics)
            Dim columnCount, x, y As Integer
            Dim columnHeader As Integer
            Dim maxnorows As Single


            e.Graphics.DrawString(My.Settings.AccountName, font16, System.Drawing.Brushes.Black, currentX, currentY)
            currentY += lineHeight10
            currentY += lineHeight10
            Dim m_selectedTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
            e.Graphics.DrawString(Me.Title + " - " + m_selectedTab.Header.ToString, font12, System.Drawing.Brushes.Black, currentX, currentY)
            currentY += lineHeight10
            currentY += lineHeight8
            e.Graphics.DrawString(txtCaptionText.Text, font10, System.Drawing.Brushes.Black, currentX, currentY)
            currentY += lineHeight10
            Dim pointStart As New System.Drawing.Point(e.MarginBounds.Left, CInt(currentY))
            Dim pointEnd As New System.Drawing.Point(e.MarginBounds.Right, CInt(currentY))
            e.Graphics.DrawLine(Pens.Black, pointStart, pointEnd)
            currentY += lineHeight8

            'determine columns count
            For x = 0 To dgv1.Columns.Count - 1
                ' Only visible columns share the page width, so hidden columns such as Date on the
                ' documents tab take up no space.
                If dgv1.Columns.Item(x).Visible Then
                    columnCount += 1
                End If
            Next
            'calculate column widths
            columnHeader = e.MarginBounds.Right - e.MarginBounds.Left
            ' The printable width is split evenly; for example, 650 units across 5 visible columns
            ' gives 130 per column. CInt rounds the quotient to the nearest integer.
            columnHeader = CInt(columnHeader / columnCount)

            'DrawColumnHeading
            Dim myDrawFormat As New StringFormat()
            ' Text too wide for its cell rectangle is cut and ends with an ellipsis instead of
            ' spilling into the next column.
            myDrawFormat.Trimming = StringTrimming.EllipsisCharacter


            For y = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns.Item(y).Visible Then
                    Dim myRect As New RectangleF(currentX, currentY, columnHeader, lineHeight8)
                    e.Graphics.DrawString(dgv1.Columns.Item(y).HeaderText.ToString, font10, Brushes.Black, myRect, myDrawFormat)
                    currentX += columnHeader
                End If
            Next

            currentY += lineHeight10
            currentX = e.MarginBounds.Left
            'calculate the number of rows on each page
            maxnorows = CInt(CType(((e.MarginBounds.Bottom - 25 - currentY) / (lineHeight8 + lineHeight8)), Single))

            'print the rows
            x = 0
            While x < maxnorows
                ' lp carries over between pages, so once it reaches the row count the loop stops
                ' even if the page has space left.
                If (lp = dgv1.Rows.Count) Then
                    Exit While
                End If
                For y = 0 To dgv1.Columns.Count - 1
                    If dgv1.Columns.Item(y).Visible Then
                        Dim myRect As New RectangleF(currentX, currentY, columnHeader, lineHeight8)
                        ' Only the column with the highest index is drawn untrimmed; every earlier
                        ' visible column keeps the ellipsis trimming.
                        If y < dgv1.Columns.Count - 1 Then
                            myDrawFormat.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            myDrawFormat.Trimming = StringTrimming.None
                        End If
                        ' DateTime cells with a non-empty formatted value are parsed again and
                        ' printed as a short date without the time; empty date cells take the else
                        ' branch and print as empty text.
                        If dgv1.Rows(lp).Cells(y).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows(lp).Cells(y).FormattedValue) <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgv1.Rows(lp).Cells(y).FormattedValue.ToString).ToShortDateString, font10, Brushes.Black, myRect, myDrawFormat)
                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(y).FormattedValue.ToString, font10, Brushes.Black, myRect, myDrawFormat)
                        End If
                        currentX += myRect.Width
                    End If
                Next
                currentY += lineHeight8
                currentY += lineHeight8
                currentX = e.MarginBounds.Left
                x += 1
                lp += 1
            End While

            'more pages?
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' The footer rule sits 15 units above the bottom margin, and the page number and print
            ' details are drawn on the margin line itself, below the rows area.
            pointStart = New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            pointEnd = New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, pointStart, pointEnd)
            ' pc is incremented before it is drawn, so after the reset in printGrid the first page
            ' shows "Page: 1".
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, font10, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, font10, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            myDrawFormat.Dispose()
            font16.Dispose()
            font12.Dispose()
            font10.Dispose()
        Catch ex As Exception
            Dim m_erstr As String = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(m_erstr, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' The grid is read-only, selects whole rows and allows no row to be added or deleted. Columns
    ''' are generated from whatever table the server returns and stretched to fill the width, so
    ''' each report is shown exactly as delivered.
    ''' </summary>
    Private Sub gridStyle()
        With dgv1
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = SystemColors.Window
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True

            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver
        End With
    End Sub

    ''' <summary>
    ''' Also runs when the Previous and Next buttons change the value, so those buttons reload the
    ''' current tab through this event.
    ''' </summary>
    Private Sub wfdateTimePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wfdateTimePicker.ValueChanged
        If lf = 0 Then
            Exit Sub
        End If

        Dim m_selectedTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(m_selectedTab.Name.ToString)
        Exit Sub

    End Sub

    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Steps back one day; the reload happens through ValueChanged, not here.
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(-1)
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(1)
    End Sub

    ''' <summary>
    ''' Switches between a single-day range and a whole-month range and reloads the current tab.
    ''' </summary>
    Private Sub ChkMonth_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If

        Dim m_selectedTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(m_selectedTab.Name.ToString)
        ' Marking the routed event as handled stops it bubbling on to parent elements.
        e.Handled = True
    End Sub
    Private Sub TabControl1_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then
            Exit Sub

        End If

        Dim m_selectedTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(m_selectedTab.Name.ToString)

        ' SelectionChanged is a routed event; marking it handled keeps it from reaching outer
        ' elements after the reload.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Resets the toolbar to its default state (date controls shown, PDF button hidden) and clears
    ''' the grid columns. It then works out the date range, fills the grid for the tab named
    ''' tabName, and finally writes a caption with the row count. A tab name that matches no branch
    ''' leaves the columns cleared and binds nothing new.
    ''' </summary>
    Private Sub loadPage(ByVal tabName As String)
        If lf = 0 Then
            Exit Sub
        End If
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        lblDay.Visibility = Windows.Visibility.Visible
        HostwfdateTimePicker.Visibility = Windows.Visibility.Visible
        sep1.Visibility = Windows.Visibility.Visible
        btnPrevious.Visibility = Windows.Visibility.Visible
        btnNext.Visibility = Windows.Visibility.Visible
        ChkMonth.Visibility = Windows.Visibility.Visible

        sep2.Visibility = Windows.Visibility.Hidden
        btnPDFOpen.Visibility = Windows.Visibility.Hidden
        txtCaptionText.Text = "Status"
        ' Clearing the columns before rebinding lets AutoGenerateColumns rebuild them from the new
        ' table instead of keeping columns left over from the previous tab.
        dgv1.Columns.Clear()

        Dim monthFromDate, monthTillDate As DateTime

        ' IsChecked is nullable; unless it is exactly True, the range is the picked day from
        ' 00:00:00 to 23:59:59. In month mode DaysInMonth supplies the last day, so a February in
        ' a leap year runs from day 1 to day 29 at 23:59:59.
        If Not ChkMonth.IsChecked = True Then
            monthFromDate = New DateTime(Me.wfdateTimePicker.Value.Year, Me.wfdateTimePicker.Value.Month, Me.wfdateTimePicker.Value.Day, 0, 0, 0)
            monthTillDate = New DateTime(Me.wfdateTimePicker.Value.Year, Me.wfdateTimePicker.Value.Month, Me.wfdateTimePicker.Value.Day, 23, 59, 59)
        Else
            Dim ryear, rmonth, rdays As Integer
            ryear = Me.wfdateTimePicker.Value.Year
            rmonth = Me.wfdateTimePicker.Value.Month
            rdays = DateTime.DaysInMonth(ryear, rmonth)
            monthFromDate = New DateTime(Me.wfdateTimePicker.Value.Year, Me.wfdateTimePicker.Value.Month, 1, 0, 0, 0)
            monthTillDate = New DateTime(Me.wfdateTimePicker.Value.Year, Me.wfdateTimePicker.Value.Month, rdays, 23, 59, 59)
        End If


        If tabName = "TabPageSales" Then
            loadUsage("sales", monthFromDate, monthTillDate)
        ElseIf tabName = "TabPageBackOrders" Then
            ' Back orders hide every date control, yet the computed range is still passed to the
            ' server.
            lblDay.Visibility = Windows.Visibility.Hidden
            HostwfdateTimePicker.Visibility = Windows.Visibility.Hidden
            sep1.Visibility = Windows.Visibility.Hidden
            btnPrevious.Visibility = Windows.Visibility.Hidden
            btnNext.Visibility = Windows.Visibility.Hidden
            ChkMonth.Visibility = Windows.Visibility.Hidden
            sep2.Visibility = Windows.Visibility.Hidden
            btnPDFOpen.Visibility = Windows.Visibility.Hidden
            loadUsage("backorders", monthFromDate, monthTillDate)
        ElseIf tabName = "TabPageDebitCredits" Then
            loadDebitCredit(monthFromDate, monthTillDate)
        ElseIf tabName = "TabPageDocuments" Then
            sep2.Visibility = Windows.Visibility.Visible
            btnPDFOpen.Visibility = Windows.Visibility.Visible
            Try
                ' GetObject returns a remoting proxy for IBse at locationURI, so loadDocsSent runs
                ' on the server with the range, the user ID and m_UserS.
                Dim invObjC As IBse = DirectCast(Activator.GetObject(GetType(IBse), locationURI), IBse)
                Dim dtm As New glExtTransactionsdata
                dtm.fromDate = monthFromDate
                dtm.tillDate = monthTillDate
                dtm.intEntity2 = 2
                dgv1.DataSource = invObjC.loadDocsSent(dtm, My.Settings.UserID, m_UserS)
                ' Hiding Date after binding also keeps it out of printouts, because printing
                ' counts only visible columns.
                dgv1.Columns("Date").Visible = False
            Catch ex As Exception
                Dim ErrStr As String = Me.Title + " , Error - Unable to load documents"
                ErrorMsgWrite.WriteMsg(ErrStr, ex.Message, True)
            End Try
        End If

        Dim str As String = ""
        If tabName = "TabPageDocuments" Then
            ' The label wording depends on the tab: documents are counted as document records,
            ' every other tab as item records.
            str = "    Document Records Found: " + dgv1.Rows.Count.ToString
        Else
            str = "    Item Records Found: " + dgv1.Rows.Count.ToString
        End If
        ' Day mode shows the long date; any other checkbox state shows the month name from
        ' glPeriods followed by the year.
        If ChkMonth.IsChecked = False Then
            txtCaptionText.Text = Me.wfdateTimePicker.Value.ToLongDateString + str
        Else
            txtCaptionText.Text = glPeriods.returnMonthName(Me.wfdateTimePicker.Value.Month) + " " + Me.wfdateTimePicker.Value.Year.ToString + str
        End If
        ' For back orders the caption is overwritten with only the count, since no date applies to
        ' that view.
        If tabName = "TabPageBackOrders" Then
            txtCaptionText.Text = "Item Records Found: " + dgv1.Rows.Count.ToString
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' attrib chooses the report on the server ("sales" or "backorders"), and the two dates travel
    ''' in a dtDSParameters. The returned result is bound straight to the grid. If the call fails,
    ''' the error is logged and the grid stays empty with its columns cleared.
    ''' </summary>
    Private Sub loadUsage(ByVal attrib As String, ByVal fromdate As DateTime, ByVal tillDate As DateTime)
        Try
            Dim para As New rem_gen.dtDSParameters
            para.Date1 = fromdate
            para.Date2 = tillDate
            Dim invObjUsage As rem_gen.IinvReports = DirectCast(
                Activator.GetObject(GetType(rem_gen.IinvReports), locationURI),
                rem_gen.IinvReports)
            dgv1.DataSource = invObjUsage.Usage(para, attrib, My.Settings.UserID, m_UserS)
        Catch ex As Exception
            Dim ErrStr As String = Me.Title + ",unable to load item usage analysis report"
            ErrorMsgWrite.WriteMsg(ErrStr, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the lf check from loadPage and sends "count" in strEntity along with the date range.
    ''' </summary>
    Private Sub loadDebitCredit(ByVal fromdate As DateTime, ByVal tillDate As DateTime)
        If lf = 0 Then
            Exit Sub
        End If
        Try
            Dim invObjDC As rem_gen.IinvReports = DirectCast(Activator.GetObject(GetType(rem_gen.IinvReports), locationURI), rem_gen.IinvReports)
            Dim para As New rem_gen.dtDSParameters
            para.Date1 = fromdate
            para.Date2 = tillDate
            para.strEntity = "count"
            dgv1.DataSource = invObjDC.loadDebitCredit(para, My.Settings.UserID, m_UserS)
        Catch ex As Exception
            Dim ErrStr As String = Me.Title + " , Error - Unable to load debit credits report"
            ErrorMsgWrite.WriteMsg(ErrStr, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the full path by joining the selected row's FilePath and DocumentName with a
    ''' backslash, then starts that path so its file-type association opens it. Nothing happens when
    ''' no row is selected.
    ''' </summary>
    Private Sub btnPDFOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If dgv1.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        ' This check only proves the folder exists; a missing file inside it shows up as an
        ' exception in the Try block below.
        If My.Computer.FileSystem.DirectoryExists(dgv1.SelectedRows.Item(0).Cells("FilePath").Value) = False Then
            System.Windows.Forms.MessageBox.Show("File path invalid", "File Open", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If

        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' The Using block disposes only the Process object once Start returns; the program
            ' that was launched keeps running.
            Using p As New System.Diagnostics.Process()
                Dim info As New ProcessStartInfo(dgv1.SelectedRows.Item(0).Cells("FilePath").Value + "\" + dgv1.SelectedRows.Item(0).Cells("DocumentName").Value)
                p.StartInfo = info
                p.Start()
            End Using
        Catch ex As Exception
            Dim strErr As String = Me.Title + ",  Error - unable to open file "
            Dim str As String
            str = "Error - unable to open file" + ex.Message.ToString
            ' A failure to open is reported to the user in a message box rather than written to
            ' the error log.
            System.Windows.Forms.MessageBox.Show(str, "File Open", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
        End Try
    End Sub


End Class
