' Shows a report of purchase order lines (deliveries) fetched from a remote service for one day,
' one month or a range of months, optionally for one supplier, in a WinForms DataGridView hosted
' on a WPF page, with export to Excel and paged landscape printing. Page_Loaded styles the grid,
' sets the lf flag, lays out the date controls with setPage and then calls loadPage. Tab changes,
' date picker changes, previous/next buttons and the supplier radio buttons all end in loadPage,
' which turns the picker values into an inclusive date range for getData. getData binds the
' service result to the grid, shows or hides optional columns and writes a caption with the line
' count and net total. Printing shares the lp and pc fields: printGrid resets them, and each
' PrintPage call continues from where the previous page stopped.
Imports System.IO
Imports System.Data
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports Page = System.Windows.Controls.Page
Imports TabItem = System.Windows.Controls.TabItem

Partial Public Class mas_rpt_deliveries
    Inherits Page

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' lp is the index of the next grid row to print and pc the number of pages printed so far;
    ''' both must survive between PrintPage calls, so they are fields and not locals.
    ''' </summary>
    Dim lp, pc As Integer
    Dim dsoeAttributesCache As New DataSet()
    ''' <summary>
    ''' Write-only user value, kept in m_UserS and passed both to the supplier selection dialog and
    ''' to the remote report query; it should be set before the page loads.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property

    Dim m_UserS As String
    ''' <summary>
    ''' Load gate: while it is 0, which it is until Page_Loaded runs, setPage, loadPage and the
    ''' picker ValueChanged handlers exit at once, so picker events raised during initialisation
    ''' don't query the server.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' Supplier filter passed to the query; 0 means all suppliers.
    ''' </summary>
    Dim SelectedSupplierID As Integer
    ''' <summary>
    ''' Currency symbol shown before the caption total; replaced by the dialog's symbol when a
    ''' supplier is chosen and restored from settings for all suppliers.
    ''' </summary>
    Dim currSymbol As String = My.Settings.CurrencySymbol
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' lf must be set to 1 before setPage and loadPage, because both return immediately while it is
    ''' 0.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        statBarSettings()
        gridStyle()
        lf = 1
        Dim ti As TabItem
        ti = TabControl1.SelectedItem
        setPage(ti.Name.ToString)
        loadPage(ti.Name.ToString)
    End Sub
    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            Dim strLogMsg As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strLogMsg, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        Dim dlg As New frmAdmin
        If dlg.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

        End If
        dlg.Dispose()
    End Sub


    ''' <summary>
    ''' Goes back in navigation history when possible, otherwise navigates to the home page; any
    ''' failure is logged instead of thrown.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As EventArgs)

        Try

            ' Get the navigation service and check if we can go back
            If Me.NavigationService.CanGoBack Then
                ' We can go back in history so let's do that instead of closing         
                Me.NavigationService.GoBack()
                ' Return so that we don't close the app
                Return
            End If


            ' Get the navigation service and navigate to page 1
            Dim nav As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            nav.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))

        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As EventArgs)

        System.Windows.Application.Current.Shutdown()

    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As EventArgs)

        Dim abtDialog As New frmAbout()
        abtDialog.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Navigates this page's frame to the manual URL from settings; a malformed URL or navigation
    ''' error is logged.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim nav As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            nav.Navigate(New System.Uri(My.Settings.manualURL), UriKind.Absolute, True)

        Catch ex As Exception
            Dim strLogMsg As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strLogMsg, ex.Message, True)

        End Try
    End Sub
    ''' <summary>
    ''' Same behaviour as the Close menu item: go back if there is history, otherwise go to the home
    ''' page.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Get the navigation service and check if we can go back
            If Me.NavigationService.CanGoBack Then
                ' We can go back in history so let's do that instead of closing
                Me.NavigationService.GoBack()
                ' Return so that we don't close the app
                Return
            End If


            ' Get the navigation service and navigate to page 1
            Dim nav As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            nav.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))

        Catch ex As Exception
            Dim strLogMsg As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strLogMsg, ex.Message, True)

        End Try


    End Sub

    ''' <summary>
    ''' Sends whatever the grid is currently bound to, so the export matches the last loaded range
    ''' and supplier.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim xcl As New pmsPrintFunctions.ExcelPrintData()
        xcl.CopyToExcel(dgv1.DataSource, "")
    End Sub


    Private Sub btnPrintDatatable_Click(ByVal sender As Object, ByVal e As EventArgs)
        printGrid()
    End Sub
    ''' <summary>
    ''' lp and pc are reset only after the user confirms the dialog, so every print job starts at
    ''' row 0 and page 1; a cancelled dialog leaves them untouched.
    ''' </summary>
    Private Sub printGrid()


        Dim printDoc As New PrintDocument
        printDoc.DefaultPageSettings.Landscape = True
        printDoc.DocumentName = Title


        AddHandler printDoc.PrintPage, AddressOf printDoc_PrintPage


        Dim prdlg As New PrintDialog()

        prdlg.Document = printDoc

        Dim res As DialogResult

        res = prdlg.ShowDialog()

        If res = System.Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            printDoc.Print()

        End If


    End Sub
    ''' <summary>
    ''' Called once per printed page. Each call draws the header block and column titles again, then
    ''' prints rows starting at lp until the page is full or the rows run out, and sets HasMorePages
    ''' so the next call picks up at the new lp.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim font34 As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim font10 As New Font("Arial", 10)
            Dim font7 As New Font("Arial", 7)

            Dim x As Single = e.MarginBounds.Left
            Dim y As Single = e.MarginBounds.Top

            ' Rows and small gaps advance by the 7-point line height, header lines by the 10-point
            ' height.
            Dim lineHeight As Single = font7.GetHeight(e.Graphics)
            Dim line10Height As Single = font10.GetHeight(e.Graphics)

            e.Graphics.DrawString(My.Settings.AccountName, font34, Brushes.Black, x, y)
            y += line10Height
            y += line10Height
            e.Graphics.DrawString(Title, font10, Brushes.Black, x, y)
            y += line10Height
            y += lineHeight
            e.Graphics.DrawString("filter: " & lblCaptionText.Text, font7, Brushes.Black, x, y)
            y += line10Height
            ' The supplier line is printed only while a supplier is selected; the All Suppliers
            ' option clears this label.
            If lblselectedSupplierName.Text > "" Then
                e.Graphics.DrawString("customer: " & lblselectedSupplierName.Text, font7, Brushes.Black, x, y)
                y += line10Height

            End If

            ' Draw a line.
            Dim p1 As New Point(e.MarginBounds.Left, y)
            Dim p2 As New Point(e.MarginBounds.Right, y)
            e.Graphics.DrawLine(Pens.Black, p1, p2)
            y += lineHeight


            'get column count and calculate column width
            Dim colCount As Integer = 0
            ' Only visible columns take print width. For example a 900-unit margin width with 6
            ' visible columns gives 150 per column.
            For C As Integer = 0 To dgv1.Columns.Count - 1

                If dgv1.Columns(C).Visible Then
                    colCount = colCount + 1
                End If
            Next
            Dim consWidth As Integer
            consWidth = e.MarginBounds.Right - e.MarginBounds.Left
            ' VB's / divides as floating point and the result is rounded back into the Integer, so
            ' 900 / 7 = 128.57 becomes 129.
            consWidth = consWidth / colCount

            Dim fmt As New StringFormat()
            fmt.Trimming = StringTrimming.EllipsisCharacter

            'print column header
            For C As Integer = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(C).Visible Then

                    Dim consRect As RectangleF = New RectangleF(x, y, consWidth, lineHeight)

                    e.Graphics.DrawString(dgv1.Columns(C).HeaderText.ToString, font7, Brushes.Black, consRect, fmt)
                    ' column width.
                    x += consWidth
                End If

            Next


            y += line10Height
            'set x to border left position
            x = e.MarginBounds.Left
            ' Each row takes two 7-point line heights, and 25 units are kept free above the
            ' footer. For example, a bottom margin at 750, y at 200 and a line height of 11 give
            ' 550 / 22 = 25 rows.
            Dim numLines As Single = CInt((e.MarginBounds.Bottom - 25 - y) / (lineHeight + lineHeight))
            'print rows until end of paper.
            Dim i As Integer = 0

            ' Stops either when the page is full or when lp reaches the row count; lp carries over
            ' to the next page.
            Do While i < numLines

                ' If there are no more items, stop printing.
                If lp = dgv1.Rows.Count Then Exit Do

                'Print the value of each column
                For C As Integer = 0 To dgv1.Columns.Count - 1
                    If dgv1.Columns(C).Visible Then

                        ' Make a RectangleF to represent the bounds of
                        ' the area in which to draw the cell.
                        Dim consRect As RectangleF = New RectangleF(x, y, consWidth, lineHeight)

                        ' Every column except the last column in the collection is trimmed with an
                        ' ellipsis; that last column's text is not trimmed.
                        If C < dgv1.Columns.Count - 1 Then
                            fmt.Trimming = StringTrimming.EllipsisCharacter
                        Else

                            fmt.Trimming = StringTrimming.None
                        End If

                        ' DateTime cells are printed as short dates, and empty date cells are left
                        ' blank; all other types print their grid-formatted text, so the N2 price
                        ' format applies.
                        Select Case dgv1.Rows(lp).Cells(C).ValueType.ToString

                            Case "System.DateTime"

                                If Convert.ToString(dgv1.Rows(lp).Cells(C).FormattedValue) <> "" Then e.Graphics.DrawString(DateTime.Parse(dgv1.Rows(lp).Cells(C).FormattedValue.ToString).ToShortDateString, font7, Brushes.Black, consRect, fmt)
                            Case Else
                                e.Graphics.DrawString(dgv1.Rows(lp).Cells(C).FormattedValue.ToString, font7, Brushes.Black, consRect, fmt)

                        End Select

                        ' column width.

                        x += +consWidth
                    End If
                Next

                '  next line
                y += lineHeight
                ' Second increment gives the double row spacing assumed by numLines.
                y += lineHeight

                x = e.MarginBounds.Left

                i = i + 1
                lp = lp + 1

            Loop

            'Should using more pages           
            If lp < dgv1.Rows.Count Then
                ' While rows remain, PrintDocument raises PrintPage again, and the next call
                ' resumes at lp.
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If


            ' Draw a line.
            p1 = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            p2 = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, p1, p2)
            ' The page number comes from the running pc count, so it keeps increasing across the
            ' pages of one job.
            pc = pc + 1
            e.Graphics.DrawString("Page: " & pc.ToString, font7, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, font7, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' Fonts and the format object are created on every call, so they are released at the
            ' end of each page.
            fmt.Dispose()
            font34.Dispose()
            font10.Dispose()
            font7.Dispose()

        Catch ex As Exception
            Dim strLogMsg As String = Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strLogMsg, ex.Message, True)
        End Try
    End Sub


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
    ''' Clears the supplier filter (ID 0, empty label, default currency) and reloads the current tab
    ''' with it.
    ''' </summary>
    Private Sub RadioAllSuppliers_click(ByVal sender As Object, ByVal e As EventArgs)
        lblselectedSupplierName.Text = ""
        currSymbol = My.Settings.CurrencySymbol

        SelectedSupplierID = 0
        gridStyle()
        lf = 1
        Dim ti As TabItem
        ti = TabControl1.SelectedItem
        loadPage(ti.Name.ToString)

    End Sub


    ''' <summary>
    ''' The Using block disposes the dialog on every exit path, including the early Exit Sub when
    ''' the dialog reports cancel despite an OK result.
    ''' </summary>
    Private Sub RadioSelectSupplier_Click(ByVal sender As Object, ByVal e As EventArgs)
        Using newdlg As New frmSelectSuppGLAccountDialog

        newdlg.UserID = My.Settings.UserID
        newdlg.UserS = m_UserS
        newdlg.ShowDialog()
        If newdlg.DialogResult = Windows.Forms.DialogResult.OK Then
            If newdlg.cancel = True Then
                Exit Sub
            End If
            currSymbol = newdlg.CurrencySymbol

            ' The label text is both the on-screen filter and the customer line on the printout.
            lblselectedSupplierName.Text = newdlg.AccountID.ToString & "   " & newdlg.AccountName
            SelectedSupplierID = newdlg.AccountID

            Dim ti As TabItem
            ti = TabControl1.SelectedItem
            loadPage(ti.Name.ToString)

        End If
        End Using

    End Sub

    ''' <summary>
    ''' Re-lays out the date controls for the new tab before reloading, because each tab reads the
    ''' pickers differently. Marking the routed event handled stops it from bubbling further up the
    ''' element tree.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        Dim ti As TabItem
        ti = TabControl1.SelectedItem
        setPage(ti.Name.ToString)
        loadPage(ti.Name.ToString)
        e.Handled = True

    End Sub


    ''' <summary>
    ''' Starts from the shared state (previous/next visible, second picker hidden) and then adjusts
    ''' it for the tab. Day shows a full date, while Month and Period show month and year only.
    ''' Period adds the second picker and hides the stepping buttons, since it has no single value
    ''' to step.
    ''' </summary>
    Private Sub setPage(ByVal tabname As String)
        If lf = 0 Then Exit Sub
        btnPreviousDay.Visibility = Windows.Visibility.Visible
        btnNextDay.Visibility = Windows.Visibility.Visible
        wfPicker2.Visibility = Windows.Visibility.Collapsed
        Label2.Visibility = Windows.Visibility.Collapsed

        If tabname = "TabPageDay" Then
            Label1.Text = "Day"
            wfdateTimeTillPeriodPicker.Visible = False
            wfdateTimeDayPicker.Format = Windows.Forms.DateTimePickerFormat.Long

        ElseIf tabname = "TabPageMonth" Then
            Label1.Text = "Month"
            wfdateTimeDayPicker.Format = Windows.Forms.DateTimePickerFormat.Custom
            wfdateTimeDayPicker.CustomFormat = "MMMM  yyyy"
        ElseIf tabname = "TabPagePeriod" Then
            Label1.Text = "from"
            Label1.Visibility = Windows.Visibility.Visible
            Label2.Text = "to"
            Label2.Visibility = Windows.Visibility.Visible


            btnPreviousDay.Visibility = Windows.Visibility.Collapsed
            btnNextDay.Visibility = Windows.Visibility.Collapsed
            wfdateTimeDayPicker.Format = Windows.Forms.DateTimePickerFormat.Custom
            wfdateTimeDayPicker.CustomFormat = "MMMM  yyyy"
            wfPicker2.Visibility = Windows.Visibility.Visible
            wfdateTimeTillPeriodPicker.Visible = True
            wfdateTimeTillPeriodPicker.Format = Windows.Forms.DateTimePickerFormat.Custom
            wfdateTimeTillPeriodPicker.CustomFormat = "MMMM  yyyy"

        End If

    End Sub

    ''' <summary>
    ''' Turns the pickers into an inclusive range ending at 23:59:59. Day: that date 00:00:00 to
    ''' 23:59:59. Month: February 2024 gives 1 Feb 00:00:00 to 29 Feb 23:59:59. Period: first day of
    ''' the from month to the last day of the till month, so Nov 2023 to Jan 2024 gives 1 Nov 2023
    ''' to 31 Jan 2024 23:59:59.
    ''' </summary>
    Private Sub loadPage(ByVal tabName As String)
        If lf = 0 Then Exit Sub
        ' getData logs its own exceptions, so the cursor reset at the end is still reached after a
        ' failed load.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim pYear, pMonth, pDay, pDays As Integer
        Dim p1Year, p1Month As Integer

        If tabName = "TabPageDay" Then


            pYear = wfdateTimeDayPicker.Value.Year
            pMonth = wfdateTimeDayPicker.Value.Month
            pDay = wfdateTimeDayPicker.Value.Day

            getData(New Date(pYear, pMonth, pDay, 0, 0, 0), New Date(pYear, pMonth, pDay, 23, 59, 59), tabName)

        ElseIf tabName = "TabPageMonth" Then

            pYear = wfdateTimeDayPicker.Value.Year
            pMonth = wfdateTimeDayPicker.Value.Month
            pDays = Date.DaysInMonth(pYear, pMonth)

            getData(New Date(pYear, pMonth, 1, 0, 0, 0), New Date(pYear, pMonth, pDays, 23, 59, 59), tabName)

        ElseIf tabName = "TabPagePeriod" Then

            pYear = wfdateTimeDayPicker.Value.Year
            pMonth = wfdateTimeDayPicker.Value.Month

            p1Year = wfdateTimeTillPeriodPicker.Value.Year
            p1Month = wfdateTimeTillPeriodPicker.Value.Month
            pDays = Date.DaysInMonth(p1Year, p1Month)

            getData(New Date(pYear, pMonth, 1, 0, 0, 0), New Date(p1Year, p1Month, pDays, 23, 59, 59), tabName)

        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Also fires when the previous/next buttons change the value, which is how those buttons
    ''' trigger a reload.
    ''' </summary>
    Private Sub wfdateDayTimePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wfdateTimeDayPicker.ValueChanged
        If lf = 0 Then Exit Sub
        Dim ti As TabItem

        ti = TabControl1.SelectedItem


        loadPage(ti.Name.ToString)
    End Sub

    ''' <summary>
    ''' Steps back one day on the Day tab or one month on the Month tab; AddMonths clamps the day,
    ''' so 31 March becomes 29 February in a leap year. On the Period tab it does nothing.
    ''' </summary>
    Private Sub btnPreviousDay_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim ti As TabItem

        ti = TabControl1.SelectedItem
        If ti.Name.ToString = "TabPageDay" Then
            wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddDays(-1)

        ElseIf ti.Name.ToString = "TabPageMonth" Then
            wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddMonths(-1)

        End If

    End Sub

    Private Sub btnNextDay_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim ti As TabItem

        ti = TabControl1.SelectedItem
        If ti.Name.ToString = "TabPageDay" Then
            wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddDays(+1)

        ElseIf ti.Name.ToString = "TabPageMonth" Then
            wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddMonths(+1)

        End If
    End Sub

    Private Sub getData(ByVal fromDate As Date, ByVal tillDate As Date, ByVal tabname As String)

        Try
            Dim s As rem_gen.IreportsPlanning = CType(Activator.GetObject(GetType(rem_gen.IreportsPlanning), locationURI), rem_gen.IreportsPlanning)
            Dim dt1 As New rem_gen.dtDSParameters
            dt1.Date1 = fromDate
            dt1.Date2 = tillDate

            ' Arguments: the inclusive date pair, the supplier ID (0 for all), the literal "all",
            ' the user ID from settings and m_UserS.
            dgv1.DataSource = s.PurchasingPeriodload(dt1, SelectedSupplierID, "all", My.Settings.UserID, m_UserS)
            dgv1.Columns("UnitPrice").DefaultCellStyle.Format = "N2"
            ' StockOrderX is hidden from view but still read below to decide which rows count
            ' toward the total.
            dgv1.Columns("StockOrderX").Visible = False

            Dim blnHasConversion As Boolean = False
            Dim blnHasContractNo As Boolean = False
            Dim totalPurchases As Decimal

            Dim i As Integer
            For i = 0 To dgv1.Rows.Count - 1
                ' An optional column is shown only if at least one row needs it: any conversion
                ' rate other than 1, or any non-empty contract number.
                If dgv1.Rows(i).Cells("ConversionRate").Value <> 1.0 Then
                    blnHasConversion = True
                End If
                If dgv1.Rows(i).Cells("ContractNo").Value <> "" Then
                    blnHasContractNo = True
                End If

                ' Only rows whose StockOrderX is 0 add quantity times price. For example, rows (10
                ' × 2.50, flag 0) and (4 × 5.00, flag 1) total 25.00.
                If dgv1.Rows(i).Cells("StockOrderX").Value = 0 Then
                    totalPurchases = totalPurchases + (dgv1.Rows(i).Cells("QtyReceived").Value * dgv1.Rows(i).Cells("UnitPrice").Value)
                End If

            Next
            If blnHasConversion Then
                dgv1.Columns("ConversionRate").Visible = True

            Else
                dgv1.Columns("ConversionRate").Visible = False

            End If

            If blnHasContractNo Then
                dgv1.Columns("ContractNo").Visible = True

            Else
                dgv1.Columns("ContractNo").Visible = False

            End If

            ' The caption also becomes the filter line on the printout. The day tab shows the long
            ' date; the month and period tabs show month names with years, followed by the line
            ' count and the total to two decimals.
            If tabname = "TabPageDay" Then
                lblCaptionText.Text = fromDate.ToLongDateString & "   Order Lines: " & dgv1.Rows.Count.ToString & "  Net Shipments: " & currSymbol & " " & totalPurchases.ToString("N2")

            ElseIf tabname = "TabPageMonth" Then

                Dim month As Integer
                Dim year As Integer
                Dim days As Integer

                year = fromDate.Year
                month = fromDate.Month
                days = Date.DaysInMonth(year, month)
                lblCaptionText.Text = SharedFunctions.glPeriods.returnMonthName(month) & " " & year.ToString & "   Order Lines: " & dgv1.Rows.Count.ToString & "  Net Shipments: " & currSymbol & " " & totalPurchases.ToString("N2")


            ElseIf tabname = "TabPagePeriod" Then

                Dim month As Integer
                Dim year As Integer
                Dim Monthto As Integer
                Dim yearto As Integer
                Dim days As Integer

                year = fromDate.Year
                month = fromDate.Month
                yearto = tillDate.Year
                Monthto = tillDate.Month

                days = Date.DaysInMonth(yearto, Monthto)
                lblCaptionText.Text = SharedFunctions.glPeriods.returnMonthName(month) & " " & year.ToString & " to " & SharedFunctions.glPeriods.returnMonthName(Monthto) & " " & yearto.ToString & "   Order Lines: " & dgv1.Rows.Count.ToString & "  Net Shipments: " & currSymbol & " " & totalPurchases.ToString("N2")

            End If
        Catch ex As Exception
            Dim strLogMsg As String = Me.Title & " , Error - Unable to load report"
            ErrorMsgWrite.WriteMsg(strLogMsg, ex.Message, True)

        End Try

    End Sub

    ''' <summary>
    ''' Changing the end month of a period reloads the current tab, but only after the page has
    ''' loaded.
    ''' </summary>
    Private Sub wfdateTimeTillPeriodPicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles wfdateTimeTillPeriodPicker.ValueChanged
        If lf = 0 Then Exit Sub
        Dim ti As TabItem

        ti = TabControl1.SelectedItem


        loadPage(ti.Name.ToString)

    End Sub
End Class
