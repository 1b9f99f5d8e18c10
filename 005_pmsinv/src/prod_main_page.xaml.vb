' A WPF page shows production usage, back orders or raw material demand in a hosted WinForms
' DataGridView, for one day or a whole month picked with a date picker and a month check box. Tab
' changes, date changes and check box clicks all go through loadPage. It builds the date range,
' chooses the remote report by tab name and rewrites the caption with the row count. Reports come
' from .NET Remoting objects fetched with Activator.GetObject at a URI built from settings. The
' field lf holds back loading until Page_Loaded runs, and lp and pc carry print position across
' PrintPage calls.
Imports System.Data
Imports System.IO
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports pmsPrintFunctions
Imports SharedFunctions
Imports rem_gen

Class prod_main_page

    ''' <summary>
    ''' Write-only; the value is kept in m_UserS and passed to both remote report calls, so it
    ''' should be set before the page loads or those calls receive Nothing.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    Dim m_UserS As String
    ''' <summary>
    ''' Load flag: while it is 0 (its default) every reload handler and loadPage return at once, so
    ''' events raised while the controls initialise are ignored until Page_Loaded sets it to 1.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' Index of the next grid row to print; it survives between PrintPage calls so each page
    ''' resumes where the previous one stopped.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Running page number for the printed footer.
    ''' </summary>
    Dim pc As Integer

    Private Sub Page_Loaded(sender As Object, e As EventArgs)
        statBarSettings()
        gridStyle()
        ' Must be set before loadPage, which would otherwise exit immediately; gridStyle runs
        ' first so the first data load already has the final styling.
        lf = 1
        Dim ti As TabItem = TabControl1.SelectedItem
        loadPage(ti.Name.ToString)
    End Sub

    Private Sub statBarSettings()
        Try
            lblStatus.Foreground = Windows.Media.Brushes.DarkBlue
            lblStatusUser.Text = "   User: " + My.Settings.UserName + " - " + UserRole.Name(My.Settings.UserType)
            lblStatusUser.ToolTip = "Last Login: " + My.Settings.UserLastLogin.ToString
            ' VB string comparison treats Nothing as "", so a missing account name falls to the
            ' red "no company" branch below.
            If My.Settings.AccountName > "" Then
                lblStatus.Text = "Company: " + My.Settings.AccountName
                lblStatus.ToolTip = "Database file name: " + My.Settings.CurrentDB
            ElseIf My.Settings.AccountName = "" Then
                lblStatus.Foreground = Windows.Media.Brushes.Red
                lblStatus.Text = ("Company: No Company has been defined")
                lblStatus.ToolTip = "Database file name: " + My.Settings.CurrentDB
            End If
        Catch ex As Exception
            Dim strError As String = Me.Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub
    Private Sub mnuConnect_Click(sender As Object, e As EventArgs)
        ' Opened modally; the dialog result is not acted on and the form is disposed once it
        ' closes.
        Dim myfrmProgress As New frmAdmin
        If myfrmProgress.ShowDialog = Windows.Forms.DialogResult.OK Then
        End If
        myfrmProgress.Dispose()
    End Sub
    ''' <summary>
    ''' Goes back in history when possible, else to the home page. A navigation error is logged.
    ''' </summary>
    Private Sub mnuClose_Click(sender As Object, e As EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim myNav As NavigationService = NavigationService.GetNavigationService(Me)
                myNav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub
    Private Sub mnuExit_Click(sender As Object, e As EventArgs)
        Windows.Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(sender As Object, e As EventArgs)
        Dim myfrmHelpDLG As New frmHelpDLG
        myfrmHelpDLG.Show()
    End Sub
    Private Sub mnuAdminAbout_Click(sender As Object, e As EventArgs)
        Dim myfrmHelpDLG As New frmAbout
        myfrmHelpDLG.Show()
    End Sub
    Private Sub btnHelp_Click(sender As Object, e As Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    Private Sub getHelpFile()
        Try
            Dim myNav As NavigationService = NavigationService.GetNavigationService(Me)
            ' New Uri with one argument needs an absolute address, so a relative manualURL throws
            ' here and is logged by the Catch; the third argument asks for external content to be
            ' sandboxed.
            myNav.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strError As String = Me.Title + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same navigation as mnuClose_Click: back in history if possible, else the home page.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        'close form  
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim myNav As NavigationService = NavigationService.GetNavigationService(Me)
                myNav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strError As String = Me.Title + " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub gridStyle()
        With dgv1
            .SelectionMode = Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = SystemColors.Window
            .BorderStyle = Windows.Forms.BorderStyle.None
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver
        End With
    End Sub

    Private Sub wfdateTimePicker_ValueChanged(sender As Object, e As EventArgs) Handles wfdateTimePicker.ValueChanged
        'load datagridview with data
        If lf = 0 Then Exit Sub
        ' Reached only after Page_Loaded has set lf; reloads the tab that is currently selected.
        Dim ti As TabItem = TabControl1.SelectedItem
        loadPage(ti.Name.ToString)
    End Sub
    Private Sub btnPrevious_Click(sender As Object, e As EventArgs)
        ' Setting Value raises ValueChanged, so the reload happens through
        ' wfdateTimePicker_ValueChanged rather than here; the same holds for btnNext_Click.
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(-1)
    End Sub
    Private Sub btnNext_Click(sender As Object, e As EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(1)
    End Sub
    Private Sub ChkMonth_Click(sender As Object, e As Windows.RoutedEventArgs)
        'load datagridview with data
        If lf = 0 Then Exit Sub
        Dim ti As TabItem = TabControl1.SelectedItem
        loadPage(ti.Name.ToString)
        ' Marks the routed event handled so it does not bubble further up the visual tree.
        e.Handled = True
    End Sub

    Private Sub TabControl1_SelectionChanged(sender As Object, e As Windows.RoutedEventArgs)
        'load datagridview with data
        If lf = 0 Then Exit Sub
        Dim ti As TabItem = TabControl1.SelectedItem
        loadPage(ti.Name.ToString)
        ' Marks the routed event handled so it does not bubble further up the visual tree.
        e.Handled = True
    End Sub
    Private Sub loadPage(ByVal tabName As String)
        If lf = 0 Then Exit Sub
        wfdateTimePicker.Enabled = True
        'get the monthstartdate
        Dim sdate As DateTime
        Dim edate As DateTime
        ' Not binds looser than =, so this is Not (IsChecked = True); unchecked gives a single
        ' day, while a Nothing state evaluates to Nothing, is treated as False and takes the month
        ' branch.
        If Not ChkMonth.IsChecked = True Then
            ' Single day: from 00:00:00 to 23:59:59 on the picked day, whatever time of day the
            ' picker holds.
            sdate = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 0, 0, 0)
            edate = New DateTime(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 23, 59, 59)
        Else
            Dim lMonth As Integer = wfdateTimePicker.Value.Month
            Dim lYear As Integer = wfdateTimePicker.Value.Year
            sdate = New DateTime(lYear, lMonth, 1, 0, 0, 0)
            ' Month mode ends on the last calendar day, e.g. a February in a leap year gives 29,
            ' so the range ends on the 29th at 23:59:59.
            Dim lNumDaysInMonth As Integer = DateTime.DaysInMonth(lYear, lMonth)
            edate = New DateTime(lYear, lMonth, lNumDaysInMonth, 23, 59, 59)
        End If

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        ' Tab names must match these literals; any other tab loads nothing, leaves the old grid
        ' data in place and only refreshes the caption.
        If tabName = "TabPageProduction" Then
            loadUsage("prod", sdate, edate)
        ElseIf tabName = "TabPageBackOrders" Then
            ' Back orders disable the date picker, though the date range is still passed to the
            ' server.
            wfdateTimePicker.Enabled = False
            loadUsage("backorders", sdate, edate)
        ElseIf tabName = "TabPageRawMaterial" Then
            loadRawMat(sdate, edate)
        End If
        If ChkMonth.IsChecked = False Then
            lblCaptionText.Text = wfdateTimePicker.Value.ToLongDateString + "   Item Records Found: " + dgv1.Rows.Count.ToString
        Else
            ' Five slots (indexes 0 to 4), joined to read as month name, a space, the year and the
            ' row count.
            Dim counter(4) As String
            counter(0) = glPeriods.returnMonthName(wfdateTimePicker.Value.Month)
            counter(1) = " "
            counter(2) = wfdateTimePicker.Value.Year.ToString
            counter(3) = "   Item Records Found: "
            counter(4) = dgv1.Rows.Count.ToString
            lblCaptionText.Text = String.Concat(counter)
        End If

        ' Overrides the caption set above, because the date does not govern the back-order list.
        If tabName = "TabPageBackOrders" Then
            lblCaptionText.Text = "Item Records Found: " + dgv1.Rows.Count.ToString
        End If

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
    End Sub
    Private Sub loadUsage(ByVal attrib As String, ByVal fromdate As DateTime, ByVal tillDate As DateTime)
        Try
            ' Shared by the production and back-order tabs; attrib ("prod" or "backorders")
            ' selects the report on the server side.
            Dim rc As IinvReports
            Dim myDSparam As New dtDSParameters
            myDSparam.Date1 = fromdate
            myDSparam.Date2 = tillDate
            ' GetObject only builds a proxy; no connection is made until Usage is called, so
            ' server or network failures surface on the next line and are logged, leaving the grid
            ' on its previous data.
            rc = DirectCast(Activator.GetObject(GetType(IinvReports), locationURI), IinvReports)
            dgv1.DataSource = rc.Usage(myDSparam, attrib, My.Settings.UserID, m_UserS).Copy
        Catch ex As Exception
            Dim strError As String = Me.Title + ",unable to load production report"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub loadRawMat(ByVal fromdate As DateTime, ByVal tillDate As DateTime)
        Try
            ' Uses a different remote interface and parameter type from loadUsage, but the same
            ' URI and user values.
            Dim rc As IreportsPlanning
            rc = DirectCast(Activator.GetObject(GetType(IreportsPlanning), locationURI), IreportsPlanning)
            Dim myDSparam As New glExtTransactionsdata
            myDSparam.fromDate = fromdate
            myDSparam.tillDate = tillDate
            dgv1.DataSource = rc.RptRawMaterialDemand(myDSparam, My.Settings.UserID, m_UserS)
        Catch ex As Exception
            Dim strError As String = Me.Title + " , Error - unable to load raw material demand report "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    Private Sub btnExcelDatatable_Click(sender As Object, e As EventArgs)
        Dim myreport As New pmsPrintFunctions.ExcelPrintData
        ' Exports the grid's current data source with an empty second argument; that source must
        ' be a DataTable for the cast to succeed.
        myreport.CopyToExcel(DirectCast(dgv1.DataSource, DataTable), "")
    End Sub
    Private Sub btnPrintDatatable_Click(sender As Object, e As EventArgs)
        ' Nothing to print for an empty grid, so no print dialog appears.
        If dgv1.Rows.Count = 0 Then Exit Sub
        printGrid()
    End Sub
    Private Sub printGrid()

        Dim pd As New PrintDocument
        pd.DefaultPageSettings.Landscape = False
        Dim ti As TabItem = TabControl1.SelectedItem
        pd.DocumentName = ti.Name.ToString
        ' PrintDocument raises PrintPage once per page until a handler sets HasMorePages to False.
        AddHandler pd.PrintPage, AddressOf printDoc_PrintPage
        Dim ppdCost As New Windows.Forms.PrintDialog
        ppdCost.Document = pd
        Dim dr As Windows.Forms.DialogResult = ppdCost.ShowDialog
        If dr = Windows.Forms.DialogResult.OK Then
            ' Reset before every print so a second print starts again at row 0 and page 1.
            lp = 0
            pc = 0
            pd.Print()
        End If

    End Sub
    ''' <summary>
    ''' Draws one page: the account name, tab header and caption, a rule, the column headers at
    ''' equal widths, then as many grid rows as fit, then a footer rule, page number, print time and
    ''' user. Row position comes from lp, so pages follow on from one another.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim cnt As Integer
        Dim font1 As System.Drawing.Font
        Dim dblWidth As Integer
        Dim rowCount As Integer
        Try
            font1 = New System.Drawing.Font("Times New Roman", 14, FontStyle.Bold)
            Dim fontH2 As New System.Drawing.Font("Arial", 10)
            Dim font2 As New System.Drawing.Font("Arial", 7)
            Dim leftM As Single = e.MarginBounds.Left
            Dim topM As Single = e.MarginBounds.Top
            Dim Lineheight As Single = font2.GetHeight(e.Graphics)
            Dim LineheightH2 As Single = fontH2.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, font1, System.Drawing.Brushes.Black, leftM, topM)

            ' Each header line moves down by one header line height plus one small line height.
            topM = topM + LineheightH2
            topM = topM + Lineheight
            Dim ti As TabItem = TabControl1.SelectedItem

            e.Graphics.DrawString(ti.Header.ToString, fontH2, System.Drawing.Brushes.Black, leftM, topM)
            topM = topM + LineheightH2
            topM = topM + Lineheight
            e.Graphics.DrawString("status: " + lblCaptionText.Text, font2, System.Drawing.Brushes.Black, leftM, topM)
            topM = topM + LineheightH2

            'draw a line
            Dim pStart As New Point(e.MarginBounds.Left, topM)
            Dim pEnd As New Point(e.MarginBounds.Right, topM)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, pStart, pEnd)
            topM = topM + Lineheight

            ' The printable width is shared equally among the columns; the loop below only counts
            ' columns. For example, a width of 650 over 5 columns gives 130, and over 3 columns
            ' 650/3 = 216.67 is rounded to 217 on assignment to the Integer.
            dblWidth = e.MarginBounds.Right - e.MarginBounds.Left
            For cnt = 0 To dgv1.Columns.Count - 1
                rowCount = rowCount + 1
            Next
            dblWidth = dblWidth / rowCount
            For cnt = 0 To dgv1.Columns.Count - 1
                e.Graphics.DrawString(dgv1.Columns(cnt).HeaderText, font2, System.Drawing.Brushes.Black, leftM, topM)
                leftM = leftM + dblWidth
            Next
            topM = topM + LineheightH2
            leftM = e.MarginBounds.Left

            Dim dblRowsPerPage As Single
            Dim currentRow As Integer
            Dim RectF As RectangleF
            Dim FMT As New StringFormat

            ' Each data row takes two small line heights and 25 units are kept above the bottom
            ' margin. For example, bottom 1000, topM 200 and line height 11 give (1000 - 25 - 200)
            ' / 22 = 35.2, rounded by CInt to 35 rows.
            dblRowsPerPage = CInt((e.MarginBounds.Bottom - 25 - topM) / (Lineheight + Lineheight))
            currentRow = 0

            While currentRow < dblRowsPerPage
                'check to see if at end of table
                If lp = dgv1.Rows.Count Then Exit While
                ' The loop stops early once lp reaches the row count, so the last page may hold
                ' fewer rows.
                For cnt = 0 To dgv1.Columns.Count - 1
                    RectF = New RectangleF(leftM, topM, dblWidth, Lineheight)
                    ' Every column but the last is trimmed with an ellipsis so text does not run
                    ' into its neighbour; the last column is drawn untrimmed.
                    If cnt < dgv1.Columns.Count - 1 Then
                        FMT.Trimming = StringTrimming.EllipsisCharacter
                    Else
                        FMT.Trimming = StringTrimming.None
                    End If
                    ' Both branches draw the cell's FormattedValue the same way, so output does
                    ' not depend on this test.
                    If dgv1.Rows(lp).Cells(cnt).GetType().Name = "DateTime" Then
                        e.Graphics.DrawString(Convert.ToString(dgv1.Rows(lp).Cells(cnt).FormattedValue), font2, System.Drawing.Brushes.Black, RectF, FMT)
                    Else
                        e.Graphics.DrawString(Convert.ToString(dgv1.Rows(lp).Cells(cnt).FormattedValue), font2, System.Drawing.Brushes.Black, RectF, FMT)
                    End If
                    leftM = leftM + dblWidth
                Next
                topM = topM + Lineheight
                topM = topM + Lineheight
                leftM = e.MarginBounds.Left
                currentRow = currentRow + 1
                lp = lp + 1
            End While
            ' More pages are requested while rows remain; lp keeps its value, so the next
            ' PrintPage call resumes from that row.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            'draw a line
            pStart = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            pEnd = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, pStart, pEnd)
            ' Counted per page drawn, starting from the zero set in printGrid, so the first page
            ' shows 1.
            pc = pc + 1
            e.Graphics.DrawString("Page: " + pc.ToString, font2, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)

            ' Now() is joined with + and turned into text in the current culture's date format.
            e.Graphics.DrawString(" Date Printed: " + Now() + "  Printed by: " + My.Settings.UserName, font2, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            FMT.Dispose()
            font1.Dispose()
            fontH2.Dispose()
            font2.Dispose()
        Catch ex As Exception
            Dim strError As String = Me.Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub
End Class
