' A report page that lists completed production orders for a chosen day, month or range of months,
' and lets the user export or print the list. Changing the tab, a date picker or the previous/next
' buttons calls setPage and then loadPage, or loadPage alone. loadPage turns the picker values
' into a start and end timestamp, and getData fetches the rows from a remote reports service,
' binds them to the grid and writes a caption with the line count and total cost. Printing walks
' the grid page by page. The fields lp and pc carry the row and page position from one PrintPage
' event to the next.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Windows.Navigation
Imports SharedFunctions

Partial Public Class mas_rpt_orders_comp

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Index of the next grid row to print. It is reset to 0 when a print job starts and moves
    ''' forward across PrintPage calls, so each page resumes where the last one stopped.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Page counter for the printed footer, reset with lp at the start of each print job.
    ''' </summary>
    Dim pc As Integer
    ''' <summary>
    ''' Value set through UserS and passed unchanged to the service with each report request.
    ''' </summary>
    Dim m_UserS As String
    ''' <summary>
    ''' Load flag. It stays 0 until Page_Loaded sets it to 1. Handlers that run before then, such as
    ''' picker ValueChanged or tab SelectionChanged during page setup, return early and do not query
    ''' the server.
    ''' </summary>
    Dim lf As Integer
    Dim rs As String = ""
    Public WriteOnly Property UserS() As String
        Set(value As String)
            m_UserS = value
        End Set
    End Property
    Private Sub Page_Loaded(sender As Object, e As System.EventArgs)
        statBarSettings()
        gridStyle()
        ' lf must be 1 before setPage and loadPage, because both return at once while it is 0.
        lf = 1
        Dim tab As TabItem
        tab = TabControl1.SelectedItem
        setPage(tab.Name.ToString)
        loadPage(tab.Name.ToString)

    End Sub
    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            Dim MsgStr As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(MsgStr, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Opens the admin dialog modally. The result is not used, and the form is disposed after it
    ''' closes.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myAdmin As New frmAdmin
        If myAdmin.ShowDialog = System.Windows.Forms.DialogResult.OK Then
        End If
        myAdmin.Dispose()
    End Sub
    ''' <summary>
    ''' Returns to the previous page if navigation history exists. Otherwise it goes to
    ''' HomePage.xaml. Any failure is logged instead of thrown.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If (Me.NavigationService.CanGoBack) Then
                Me.NavigationService.GoBack()
                Return
            Else
                Dim nvSrvGB As NavigationService = NavigationService.GetNavigationService(Me)
                nvSrvGB.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()

    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myAboutfrm As New frmAbout
        myAboutfrm.Show()
    End Sub
    Private Sub btnHelp_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        getHelpFile()

    End Sub
    ''' <summary>
    ''' Sends this page's navigation service to the manual URL from settings. A bad or missing URL
    ''' throws in the Uri constructor, and the error is logged.
    ''' </summary>
    Private Sub getHelpFile()

        Try

            Dim nvHelp As NavigationService = NavigationService.GetNavigationService(Me)
            nvHelp.Navigate(New System.Uri(My.Settings.manualURL), UriKind.Absolute, True)

        Catch ex As Exception
            Dim msgstr As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(msgstr, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Same close behaviour as mnuClose_Click: go back, or go to HomePage.xaml.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If (Me.NavigationService.CanGoBack) Then
                Me.NavigationService.GoBack()
                Return
            Else
                Dim nvSrvGB As NavigationService = NavigationService.GetNavigationService(Me)
                nvSrvGB.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim MsgStr As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(MsgStr, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Sets up the grid as a read-only, full-row-select list with alternating row colours.
    ''' AutoGenerateColumns lets getData's data source define the columns, and Fill mode shares the
    ''' width among them.
    ''' </summary>
    Private Sub gridStyle()
        With dgv1

            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = SystemColors.Window
            .BorderStyle = BorderStyle.None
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
    ''' Sends the bound data source, not the displayed cells, to the Excel export helper.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(sender As System.Object, e As System.EventArgs)

        Dim expDgv As New pmsPrintFunctions.ExcelPrintData
        expDgv.CopyToExcel(dgv1.DataSource, "")

    End Sub
    Private Sub btnPrintDatatable_Click(sender As System.Object, e As System.EventArgs)

        printGrid()

    End Sub

    ''' <summary>
    ''' Builds a landscape print job titled after the page and asks the user for a printer. The row
    ''' and page counters are reset only when the dialog returns OK, so a cancelled dialog leaves
    ''' them as they were.
    ''' </summary>
    Private Sub printGrid()
        Dim pdsetup As New PrintDocument

        pdsetup.DefaultPageSettings.Landscape = True
        pdsetup.DocumentName = Me.Title
        AddHandler pdsetup.PrintPage, AddressOf printDoc_PrintPage
        Dim PrintDialog1 As New System.Windows.Forms.PrintDialog()
        PrintDialog1.Document = pdsetup
        Dim result As DialogResult = PrintDialog1.ShowDialog()

        If (result = DialogResult.OK) Then
            lp = 0
            pc = 0
            pdsetup.Print()
        End If

    End Sub
    ''' <summary>
    ''' Runs once per printed page. It draws the account name, the page title, the caption as the
    ''' filter line and a rule. Then it draws column headers and as many grid rows as fit, starting
    ''' at lp, and finally a footer line with page number, print time and user name. It sets
    ''' HasMorePages while rows remain, which makes the print system call it again.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Try

            Dim printFontH1 As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim printFontH2 As New Font("Arial", 10)
            Dim printFontP As New Font("Arial", 7)
            Dim leftM As Single = e.MarginBounds.Left
            Dim topM As Single = e.MarginBounds.Top
            Dim lineHeightP As Single = printFontP.GetHeight(e.Graphics)
            Dim lineheightH2 As Single = printFontH2.GetHeight(e.Graphics)

            e.Graphics.DrawString(My.Settings.AccountName, printFontH1, Brushes.Black, leftM, topM) : topM += lineheightH2
            topM += lineheightH2 'space
            e.Graphics.DrawString(Me.Title, printFontH2, Brushes.Black, leftM, topM) : topM += lineheightH2
            topM += lineHeightP 'space
            e.Graphics.DrawString("filter: " & Me.lblCaptionText.Text, printFontP, Brushes.Black, leftM, topM) : topM += lineheightH2

            Dim DrawFrom As Point = New Point(e.MarginBounds.Left, topM)
            Dim DrawTil As Point = New Point(e.MarginBounds.Right, topM)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, DrawFrom, DrawTil)
            topM += lineHeightP 'space

            ' Counts visible columns so that page width can be split evenly among only the columns
            ' that are printed.
            Dim II, I, columnCount As Integer
            For II = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(II).Visible Then
                    columnCount += 1
                End If
            Next II

            ' Each visible column gets the same width. For example, a margin width of 1000 with 7
            ' visible columns gives 1000 / 7 = 142.857, which becomes 143 when stored in an
            ' Integer.
            Dim columnWidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            columnWidth = columnWidth / columnCount
            Dim PrintFormat = New StringFormat
            PrintFormat.Trimming = StringTrimming.EllipsisCharacter
            For I = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(I).Visible Then
                    ' Header text is clipped to its cell and ends in an ellipsis when it is too
                    ' long.
                    Dim CellArea As New RectangleF(leftM, topM, columnWidth, lineHeightP)
                    e.Graphics.DrawString(dgv1.Columns(I).HeaderText.ToString, printFontP, Brushes.Black, CellArea, PrintFormat)
                    leftM += columnWidth
                End If
            Next
            topM += lineheightH2
            leftM = e.MarginBounds.Left
            ' Rows per page. Each row uses two text line heights, one for the row and one for
            ' spacing, and 25 units are kept for the footer. For example, bottom 800, top 200 and
            ' line height 11 give (800 - 25 - 200) / 22 = 26.1, so 26 rows.
            Dim printLines As Integer = (e.MarginBounds.Bottom - 25 - topM) / (lineHeightP + lineHeightP)
            II = 0
            While II < printLines
                ' Stops early on the last page once every grid row has been printed.
                If lp = dgv1.Rows.Count Then
                    Exit While
                Else
                    For I = 0 To dgv1.Columns.Count - 1
                        If dgv1.Columns(I).Visible Then
                            Dim CellArea As New RectangleF(leftM, topM, columnWidth, lineHeightP)

                            ' Only the column with the highest index is drawn without ellipsis
                            ' trimming. Every other column is trimmed to its cell width.
                            If I < dgv1.Columns.Count - 1 Then
                                PrintFormat.Trimming = StringTrimming.EllipsisCharacter
                            Else
                                PrintFormat.Trimming = StringTrimming.None
                            End If
                            ' Date cells with a non-empty formatted value are parsed again and
                            ' printed as a short date, so the time part is left off. Empty dates
                            ' and all other types print their formatted value as it is.
                            If dgv1.Rows(lp).Cells(I).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows(lp).Cells(I).FormattedValue) <> "" Then
                                e.Graphics.DrawString(Date.Parse(dgv1.Rows(lp).Cells(I).FormattedValue.ToString).ToShortDateString, printFontP, Brushes.Black, CellArea, PrintFormat)
                            Else
                                e.Graphics.DrawString(dgv1.Rows(lp).Cells(I).FormattedValue.ToString, printFontP, Brushes.Black, CellArea, PrintFormat)
                            End If


                            leftM += columnWidth
                        End If
                    Next
                    topM += lineHeightP


                    topM += lineHeightP
                    leftM = e.MarginBounds.Left
                    II += 1
                    lp += 1
                End If
            End While
            ' lp now points past the last row printed. If rows remain, the print system asks for
            ' another page, and this method continues from lp.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' The footer rule sits 15 units above the bottom margin. The page number and print
            ' line are drawn at the margin edge itself.
            DrawFrom = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            DrawTil = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, DrawFrom, DrawTil)


            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, printFontP, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, printFontP, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' Fonts and the string format are created for each page and released here, after the
            ' page is drawn.
            PrintFormat.Dispose()
            printFontH1.Dispose()
            printFontH2.Dispose()
            printFontP.Dispose()


        Catch ex As Exception
            Dim msgstr As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(msgstr, ex.Message, True)

        End Try

    End Sub

    ''' <summary>
    ''' Reacts to a tab change by setting up the picker layout and then reloading. e.Handled stops
    ''' this routed SelectionChanged event from bubbling further up the element tree.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Return
        Dim tab As TabItem
        tab = TabControl1.SelectedItem
        setPage(tab.Name.ToString)

        loadPage(tab.Name.ToString)
        e.Handled = True

    End Sub
    ''' <summary>
    ''' Resets the controls that all tabs share, then sets each tab's own layout. Day shows a
    ''' long-format single date. Month shows month and year with previous/next buttons. Period shows
    ''' two month-year pickers, labelled from and to, and hides the step buttons.
    ''' </summary>
    Private Sub setPage(ByVal tabname As String)
        If lf = 0 Then Return
        'called from selection changed, must set correctly
        btnPreviousDay.Visibility = Windows.Visibility.Visible
        btnNextDay.Visibility = Windows.Visibility.Visible
        wfPicker2.Visibility = Windows.Visibility.Collapsed
        Label2.Visibility = Windows.Visibility.Collapsed

        If tabname = "TabPageDay" Then

            Label1.Text = "Day"
            wfdateTimeTillPeriodPicker.Visible = False
            wfdateTimeDayPicker.Format = DateTimePickerFormat.Long
        ElseIf tabname = "TabPageMonth" Then

            Label1.Text = "Month"
            wfdateTimeDayPicker.Format = DateTimePickerFormat.Custom
            wfdateTimeDayPicker.CustomFormat = "MMMM  yyyy"

        ElseIf tabname = "TabPagePeriod" Then

            Label1.Text = "from"
            Label1.Visibility = Windows.Visibility.Visible
            Label2.Text = "to"
            Label2.Visibility = Windows.Visibility.Visible
            btnPreviousDay.Visibility = Windows.Visibility.Collapsed
            btnNextDay.Visibility = Windows.Visibility.Collapsed

            wfdateTimeDayPicker.Format = DateTimePickerFormat.Custom
            wfdateTimeDayPicker.CustomFormat = "MMMM  yyyy"
            wfPicker2.Visibility = Windows.Visibility.Visible
            wfdateTimeTillPeriodPicker.Format = DateTimePickerFormat.Custom
            wfdateTimeTillPeriodPicker.CustomFormat = "MMMM  yyyy"


        End If


    End Sub
    ''' <summary>
    ''' Turns the picker values into an inclusive range from 00:00:00 to 23:59:59 and passes it to
    ''' getData. A tab name that is not recognised loads nothing. The wait cursor is shown during
    ''' the remote call.
    ''' </summary>
    Private Sub loadPage(ByVal tabName As String)
        If lf = 0 Then Return
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim dDayo As DateTime
        Dim dMontho As DateTime
        Dim curYear As Integer
        Dim curMonth As Integer
        Dim curDay As Integer
        Dim curTillMonth As Integer
        Dim curTillYear As Integer
        Dim LastDayPrevMonth As Integer
        Dim LastDayTillPrevMonth As Integer

        If tabName = "TabPageDay" Then
            dDayo = wfdateTimeDayPicker.Value
            curYear = dDayo.Year
            dDayo = wfdateTimeDayPicker.Value
            curMonth = dDayo.Month
            dDayo = wfdateTimeDayPicker.Value
            curDay = dDayo.Day
            ' Day tab: the whole selected day, for example 5 Mar 2024 00:00:00 to 5 Mar 2024
            ' 23:59:59.
            getData(New DateTime(curYear, curMonth, curDay, 0, 0, 0), New DateTime(curYear, curMonth, curDay, 23, 59, 59), tabName)

        ElseIf tabName = "TabPageMonth" Then

            dMontho = wfdateTimeDayPicker.Value
            curYear = dMontho.Year
            dMontho = wfdateTimeDayPicker.Value
            curMonth = dMontho.Month
            ' DaysInMonth gives the last day of the selected month. For February 2024 the range
            ' runs from 1 Feb 00:00:00 to 29 Feb 23:59:59.
            LastDayPrevMonth = DateTime.DaysInMonth(curYear, curMonth)
            getData(New DateTime(curYear, curMonth, 1, 0, 0, 0), New DateTime(curYear, curMonth, LastDayPrevMonth, 23, 59, 59), tabName)


        ElseIf tabName = "TabPagePeriod" Then

            ' Period tab: the day part of both pickers is ignored. A from value of March 2023 and
            ' a till value of May 2023 give 1 Mar 2023 00:00:00 to 31 May 2023 23:59:59. A till
            ' month earlier than the from month is passed on as it is.
            dMontho = wfdateTimeDayPicker.Value
            curYear = dMontho.Year
            dMontho = wfdateTimeDayPicker.Value
            curMonth = dMontho.Month
            dMontho = wfdateTimeTillPeriodPicker.Value
            curTillYear = dMontho.Year
            dMontho = wfdateTimeTillPeriodPicker.Value
            curTillMonth = dMontho.Month
            LastDayTillPrevMonth = DateTime.DaysInMonth(curTillYear, curTillMonth)
            getData(New DateTime(curYear, curMonth, 1, 0, 0, 0), New DateTime(curTillYear, curTillMonth, LastDayTillPrevMonth, 23, 59, 59), tabName)

        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default


    End Sub

    ''' <summary>
    ''' Any change to the main date picker reloads the current tab. This includes changes made by
    ''' the previous/next buttons, which is why those buttons do not call loadPage themselves.
    ''' </summary>
    Private Sub wfdateDayTimePicker_ValueChanged(sender As System.Object, e As System.EventArgs) Handles wfdateTimeDayPicker.ValueChanged
        If lf = 0 Then Return

        Dim tab As TabItem
        tab = TabControl1.SelectedItem

        loadPage(tab.Name.ToString)
    End Sub

    ''' <summary>
    ''' Moves the main picker back one day or one month, depending on the tab. The picker's
    ''' ValueChanged handler then reloads the data. The Period tab hides this button and is not
    ''' handled here.
    ''' </summary>
    Private Sub btnPreviousDay_Click(sender As System.Object, e As System.EventArgs)
        Dim tab As TabItem
        tab = TabControl1.SelectedItem

        If tab.Name.ToString = "TabPageDay" Then
            wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddDays(-1)
        ElseIf tab.Name.ToString = "TabPageMonth" Then
            wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddMonths(-1)

        End If
    End Sub

    ''' <summary>
    ''' Moves the main picker forward one day or one month. The reload happens through the picker's
    ''' ValueChanged handler.
    ''' </summary>
    Private Sub btnNextDay_Click(sender As System.Object, e As System.EventArgs)
        Dim tab As TabItem
        tab = TabControl1.SelectedItem

        If tab.Name.ToString = "TabPageDay" Then
            wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddDays(1)
        ElseIf tab.Name.ToString = "TabPageMonth" Then
            wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddMonths(1)
        End If
    End Sub
    ''' <summary>
    ''' Fetches completed production order lines for the range from the remote service and binds
    ''' them to the grid. It then adds up the cost and writes the caption, which the printout also
    ''' uses as its filter line. Any failure, from the connection, the service call or a missing
    ''' column, is logged and leaves the grid as it was before the failing step.
    ''' </summary>
    Private Sub getData(ByVal fromDate As Date, ByVal tillDate As Date, ByVal tabname As String)
        Dim index As Integer
        Try

            ' Activator.GetObject returns a .NET Remoting proxy for the service interface at
            ' locationURI. The connection is used only when a method is called on it.
            Dim reportsUsage As rem_gen.IreportsPlanning = _
            CType(Activator.GetObject(GetType(rem_gen.IreportsPlanning), locationURI), _
                rem_gen.IreportsPlanning)
            Dim myparams As New rem_gen.glExtTransactionsdata  ' And pass parameters.

            myparams.fromDate = fromDate
            myparams.tillDate = tillDate

            dgv1.DataSource = reportsUsage.ProdOrdersCompletedLoad(myparams, My.Settings.UserID, m_UserS)
            Dim totalCOGS As Decimal
            For index = 0 To dgv1.Rows.Count - 1
                ' Rows where either value is DBNull add nothing. For example, rows of 2.50 × 4 and
                ' 10 × 1 give a total of 20.00.
                If Not IsDBNull(dgv1.Rows(index).Cells("UnitPrice").Value) AndAlso Not IsDBNull(dgv1.Rows(index).Cells("QtyCompleted").Value) Then
                    totalCOGS = dgv1.Rows(index).Cells("UnitPrice").Value * dgv1.Rows(index).Cells("QtyCompleted").Value + totalCOGS
                End If
            Next


            If tabname = "TabPageDay" Then
                ' The Day caption shows the long date, the number of rows and the total cost to
                ' two decimals, with the configured currency symbol.
                lblCaptionText.Text = fromDate.ToLongDateString & "   Order Lines: " & dgv1.Rows.Count.ToString & "   Net Cost: " & My.Settings.CurrencySymbol & " " & totalCOGS.ToString("N2")

            ElseIf tabname = "TabPageMonth" Then
                Dim LastDay As Integer
                Dim curYear As Integer
                Dim curMonth As Integer

                curYear = fromDate.Year
                curMonth = fromDate.Month
                LastDay = DateTime.DaysInMonth(curYear, curMonth)
                ' The Month caption shows the month name and year from fromDate, then the same
                ' count and cost.
                lblCaptionText.Text = glPeriods.returnMonthName(curMonth) & " " & curYear.ToString & "   Order Lines: " & dgv1.Rows.Count.ToString & "   Net Cost: " & My.Settings.CurrencySymbol & " " & totalCOGS.ToString("N2")


            ElseIf tabname = "TabPagePeriod" Then
                Dim LastDayTill As Integer
                Dim curTillYear As Integer
                Dim curTillMonth As Integer
                Dim curFromYear As Integer
                Dim curFromMonth As Integer

                curFromYear = fromDate.Year
                curFromMonth = fromDate.Month

                curTillYear = tillDate.Year
                curTillMonth = tillDate.Month

                LastDayTill = DateTime.DaysInMonth(curTillYear, curTillMonth)

                ' The Period caption names the from month and the till month with their years,
                ' then the count and cost.
                lblCaptionText.Text = glPeriods.returnMonthName(curFromMonth) & " " & curFromYear.ToString & " to " & glPeriods.returnMonthName(curTillMonth) & " " & curTillYear.ToString & "   Order Lines: " & dgv1.Rows.Count.ToString & "   Net Cost: " & My.Settings.CurrencySymbol & " " & totalCOGS.ToString("N2")


            End If

        Catch ex As Exception
            Dim msgstr As String = Me.Title & " , Error - Unable to load Orders Completed Report "
            ErrorMsgWrite.WriteMsg(msgstr, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' A change to the till picker also reloads the current tab. It matters in practice only on the
    ''' Period tab, where that picker is shown.
    ''' </summary>
    Private Sub wfdateTimeTillPeriodPicker_ValueChanged(sender As System.Object, e As System.EventArgs) Handles wfdateTimeTillPeriodPicker.ValueChanged
        If lf = 0 Then Return
        Dim tab As TabItem
        tab = TabControl1.SelectedItem

        loadPage(tab.Name.ToString)

    End Sub
End Class
