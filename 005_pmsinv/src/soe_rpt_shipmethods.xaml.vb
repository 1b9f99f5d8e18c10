' Shows a shipments-by-method report on a page with tabs for a single month or a span of months,
' optionally filtered to one customer. Page_Loaded styles the grid, loads the ship-method list
' once through a remoting proxy, sets the lf flag and fills the current tab. After that, tab
' changes, picker changes and the customer radio buttons all route through loadPage, which turns
' the picker values into a date range for getData. getData binds the remote result to dgv1 and
' calls getTotals, which counts grid rows per ship method into dtTypeTotals for the totals list.
' Printing reads the same grid and dtTypeTotals, with the lp and pc fields carrying the row
' position and page number across PrintPage calls.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Windows.Documents
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Windows.Navigation
Imports System.Web
Imports pmsPrintFunctions
Imports SharedFunctions
Imports rem_gen

Partial Public Class soe_rpt_shipmethods
    Inherits System.Windows.Controls.Page
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Session value set by the host through the write-only UserS property; it is passed with the
    ''' user ID to every remote call and to the customer dialog.
    ''' </summary>
    Dim m_UserS As String
    WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' Index of the next grid row to print; printGrid zeroes it and each PrintPage call advances
    ''' it, so a new page resumes where the last one stopped.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Page counter for the footer, zeroed by printGrid and incremented once per printed page.
    ''' </summary>
    Dim pc As Integer
    ''' <summary>
    ''' Filled from the server only while it has no tables; later calls to oeAttributesDB reuse it.
    ''' </summary>
    Dim dsoeAttributesCache As New DataSet
    ''' <summary>
    ''' Guard flag: while it holds its default 0, the tab, picker and page-setup handlers return at
    ''' once, so events raised before Page_Loaded finishes fetch nothing. It is set to 1 at load and
    ''' by the all-customers handler.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' AccountID sent with the report request; the all-customers handler sets it to 0.
    ''' </summary>
    Dim SelectedCustomerID As Integer
    Dim currSymbol As String = My.Settings.CurrencySymbol
    ''' <summary>
    ''' Copy of the ship-method table plus a Usage column; getTotals writes each method's count into
    ''' it and the print header reads its Both column.
    ''' </summary>
    Dim dtTypeTotals As New DataTable

    ''' <summary>
    ''' Order matters: oeAttributesDB must fill dtTypeTotals before loadPage reaches getTotals, and
    ''' lf must be 1 before setPage and loadPage, which both exit while it is 0.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        statBarSettings()
        gridStyle()
        oeAttributesDB()
        lf = 1

        Dim tabIsSelected As TabItem = CType(TabControl1.SelectedItem, TabItem)
        setPage(tabIsSelected.Name.ToString())
        loadPage(tabIsSelected.Name.ToString())
    End Sub

    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & "  Error - unable to apply settngs  ", ex.Message, True)
        End Try
    End Sub


    ''' <summary>
    ''' Opens the admin dialog modally; its result is not acted on here, and the form is disposed
    ''' after it closes.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim frmA As New frmAdmin
        If frmA.ShowDialog = System.Windows.Forms.DialogResult.OK Then
        End If
        frmA.Dispose()

    End Sub

    ''' <summary>
    ''' Returns to the previous page in the navigation history, or to HomePage.xaml when there is
    ''' none; btnOK_Click does the same.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim navService As NavigationService = navigationservice.GetNavigationService(Me)
                navService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)

        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ab As New frmAbout
        ab.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    Private Sub getHelpFile()
        Try
            Dim navService As NavigationService = navigationservice.GetNavigationService(Me)
            ' The arguments match NavigationService.Navigate(Uri, Object, Boolean), so
            ' UriKind.Absolute travels as the navigation state object and True requests sandboxed
            ' external content.
            navService.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to load help file url ", ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim navService As NavigationService = navigationservice.GetNavigationService(Me)
                navService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub

#Region "Datatable printing --------------- "
    ''' <summary>
    ''' Hands the DataTable currently bound to the grid to the Excel export helper.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cp As New pmsPrintFunctions.ExcelPrintData
        cp.CopyToExcel(CType(dgv1.DataSource, System.Data.DataTable), "")
    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        printGrid()
    End Sub
    ''' <summary>
    ''' Portrait document named after the page title; lp and pc are reset only when the user
    ''' confirms the dialog, just before Print starts the PrintPage sequence.
    ''' </summary>
    Private Sub printGrid()
        Dim pd As New System.Drawing.Printing.PrintDocument
        pd.DefaultPageSettings.Landscape = False
        pd.DocumentName = Me.Title

        AddHandler pd.PrintPage, AddressOf printDoc_PrintPage
        Dim pdi As New System.Windows.Forms.PrintDialog
        pdi.Document = pd
        Dim res As System.Windows.Forms.DialogResult = pdi.ShowDialog()
        If res = System.Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            pd.Print()
        End If
    End Sub
    ''' <summary>
    ''' Each call draws one page: a header block with account name, title, filter caption, optional
    ''' customer line and type totals, then column headers, then as many double-spaced grid rows as
    ''' fit, starting at row lp. Fonts and the string format are disposed at the end of each page.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim titleFont As New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim comFont As New Font("Arial", 10)
            Dim smallFont As New Font("Arial", 7)

            Dim x As Single = e.MarginBounds.Left
            Dim y As Single = e.MarginBounds.Top

            Dim lineHeight As Single = smallFont.GetHeight(e.Graphics)
            Dim comHeight As Single = comFont.GetHeight(e.Graphics)

            e.Graphics.DrawString(My.Settings.AccountName, titleFont, System.Drawing.Brushes.Black, x, y)
            y += comHeight
            y += comHeight
            e.Graphics.DrawString(Me.Title, comFont, System.Drawing.Brushes.Black, x, y)
            y += comHeight
            y += lineHeight
            e.Graphics.DrawString("filter: " & lblCaptionText.Text, smallFont, System.Drawing.Brushes.Black, x, y)
            y += comHeight
            If lblselectedCustomerName.Text > "" Then
                e.Graphics.DrawString("customer: " & lblselectedCustomerName.Text, smallFont, System.Drawing.Brushes.Black, x, y)
                y += comHeight
            End If
            Dim j As Integer
            Dim tsep As String = ""
            Dim sout As String = ""
            ' Builds one line from dtTypeTotals' Both column, with ",  " between entries and a
            ' single space after the last: two entries "A :  3" and "B :  1" give " A :  3,   B :
            ' 1 ". It indexes dtTypeTotals by the list box's item count, so both need the same
            ' number of rows.
            For j = 0 To ListBoxTotals.Items.Count - 1
                If j < ListBoxTotals.Items.Count - 1 Then
                    sout = ",  "
                Else
                    sout = " "
                End If
                tsep = tsep + " " + dtTypeTotals.Rows(j)("Both") + sout
            Next
            e.Graphics.DrawString("type totals: " & tsep, smallFont, System.Drawing.Brushes.Black, x, y)
            y += comHeight
            Dim p1 As New Point(e.MarginBounds.Left, y)
            Dim p2 As New Point(e.MarginBounds.Right, y)
            e.Graphics.DrawLine(Pens.Black, p1, p2)
            y += lineHeight
            Dim i As Integer
            Dim visColumns As Integer
            ' Only visible columns get print space, so the hidden ShipMethodID column takes no
            ' width.
            For i = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns.Item(i).Visible = True Then
                    visColumns = visColumns + 1
                End If
            Next
            Dim l As Integer
            ' The margin width is split evenly among the visible columns and stored back as an
            ' Integer: 650 units across 3 columns gives 216.67, kept as 217.
            l = (e.MarginBounds.Right - e.MarginBounds.Left)
            l = l / visColumns
            Dim drawformat As New StringFormat
            drawformat.Trimming = StringTrimming.EllipsisCharacter
            For i = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns.Item(i).Visible = True Then
                    Dim drawrect As New RectangleF(x, y, l, lineHeight)
                    e.Graphics.DrawString(dgv1.Columns.Item(i).HeaderText.ToString, smallFont, System.Drawing.Brushes.Black, drawrect, drawformat)
                    x = x + l
                End If
            Next
            y += comHeight
            x = e.MarginBounds.Left
            ' Rows per page is the space left above the footer band (25 units above the bottom
            ' margin) divided by two line heights, because each row advances y twice; with 600
            ' units left and a 12-unit line height that is 25 rows.
            Dim lpp As Single = CInt((e.MarginBounds.Bottom - 25 - y) / (lineHeight + lineHeight))
            i = 0
            While i < lpp
                ' Stops early on the last page once every grid row has been drawn.
                If lp = dgv1.Rows.Count Then
                    Exit While
                End If
                Dim j2 As Integer
                For j2 = 0 To dgv1.Columns.Count - 1
                    If dgv1.Columns.Item(j2).Visible = True Then
                        Dim drawrect As New RectangleF(x, y, l, lineHeight)
                        ' Only the column at the last index prints untrimmed; every other cell is
                        ' cut with an ellipsis to fit its rectangle.
                        If j2 < dgv1.Columns.Count - 1 Then
                            drawformat.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            drawformat.Trimming = StringTrimming.None
                        End If
                        ' Date columns are re-parsed from their formatted text and printed as
                        ' short dates; empty date cells take the plain branch and print their
                        ' formatted value as it is.
                        If dgv1.Rows.Item(lp).Cells(j2).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows.Item(lp).Cells(j2).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgv1.Rows.Item(lp).Cells(j2).FormattedValue.ToString).ToShortDateString, smallFont, System.Drawing.Brushes.Black, drawrect, drawformat)
                        Else

                            e.Graphics.DrawString(dgv1.Rows.Item(lp).Cells(j2).FormattedValue.ToString, smallFont, System.Drawing.Brushes.Black, drawrect, drawformat)
                        End If

                        x = x + l
                    End If
                Next
                y = y + lineHeight
                y = y + lineHeight
                x = e.MarginBounds.Left
                i += 1
                lp = lp + 1
            End While
            ' HasMorePages makes the print engine call this handler again for the next page,
            ' continuing from the current lp.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' The footer rule sits 15 units above the bottom margin, with the page number and
            ' print stamp drawn at the margin itself.
            Dim p3 As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim p4 As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, p3, p4)
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, smallFont, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, smallFont, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            drawformat.Dispose()
            titleFont.Dispose()
            comFont.Dispose()
            smallFont.Dispose()
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to print transactions  ", ex.Message, True)
        End Try
    End Sub
#End Region

#Region " Load Shared data"

    Private Sub oeAttributesDB()
        Try
        If dsoeAttributesCache.Tables.Count = 0 Then
            Dim oI As Iadministration = CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
            dsoeAttributesCache = oI.oeAttributesload(My.Settings.UserID, m_UserS).Copy
        End If
        ' Working copy of the second cache table; because the cache itself is never modified,
        ' adding Usage here never meets a table that already has that column.
        dtTypeTotals = dsoeAttributesCache.Tables(1).Copy
        dtTypeTotals.Columns.Add("Usage", GetType(String))
        ' Both and ShipMethodID are set to MappingType.Hidden; the totals list still shows Both
        ' through the DisplayMemberPath set in getTotals.
        dtTypeTotals.Columns("Both").ColumnMapping = MappingType.Hidden
        dtTypeTotals.Columns("ShipMethodID").ColumnMapping = MappingType.Hidden
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to load oe attributes ", ex.Message, True)
        End Try
    End Sub

#End Region


    Private Sub gridStyle()
        With dgv1
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = Windows.Forms.ScrollBars.Both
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
    ''' Switches back to all customers: clears the name label, restores the default currency symbol,
    ''' zeroes the customer ID sent to the server, restyles the grid and reloads the current tab.
    ''' Setting lf to 1 lets loadPage run even if load had not yet done so.
    ''' </summary>
    Private Sub RadioAllCustomers_click(ByVal sender As Object, ByVal e As System.EventArgs)
        lblselectedCustomerName.Text = ""
        currSymbol = My.Settings.CurrencySymbol
        SelectedCustomerID = 0
        gridStyle()
        lf = 1

        Dim tabIsSelected As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(tabIsSelected.Name.ToString())
    End Sub

    ''' <summary>
    ''' Asks for a customer in a modal dialog; only an OK result changes the stored currency, label
    ''' and customer ID and reloads the current tab, while a cancel leaves the previous filter in
    ''' place.
    ''' </summary>
    Private Sub RadioSelectCustomer_click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim frmP As New frmSelectCustGLAccountDialog
        frmP.UserID = My.Settings.UserID
        frmP.UserS = m_UserS
        frmP.ShowDialog()
        If frmP.DialogResult = System.Windows.Forms.DialogResult.OK Then
            currSymbol = frmP.CurrencySymbol
            lblselectedCustomerName.Text = frmP.AccountID.ToString & "   " & frmP.AccountName
            SelectedCustomerID = frmP.AccountID
            Dim tabIsSelected As TabItem = CType(TabControl1.SelectedItem, TabItem)
            loadPage(tabIsSelected.Name.ToString())
        End If
        frmP.Dispose()
    End Sub

#Region " Page layout "
    ''' <summary>
    ''' Each tab change reconfigures the date controls before reloading, so the picker format
    ''' matches the range loadPage derives.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If lf = 0 Then
            Exit Sub
        End If
        Dim tabIsSelected As TabItem = CType(TabControl1.SelectedItem, TabItem)
        setPage(tabIsSelected.Name.ToString())
        loadPage(tabIsSelected.Name.ToString())
    End Sub

    ''' <summary>
    ''' Starts from a common layout (previous/next buttons shown, second picker and its label
    ''' hidden) and then adjusts per tab; the period tab hides the stepping buttons and shows a
    ''' second month picker for the end of the range.
    ''' </summary>
    Private Sub setPage(ByVal tabname As String)
        If lf = 0 Then
            Exit Sub
        End If
        btnPreviousDay.Visibility = Windows.Visibility.Visible
        btnNextDay.Visibility = Windows.Visibility.Visible
        wfPicker2.Visibility = Windows.Visibility.Collapsed
        Label2.Visibility = Windows.Visibility.Collapsed

        If tabname = "TabPageDay" Then
            Me.Label1.Text = "Day"

            wfdateTimeTillPeriodPicker.Visible = False
            wfdateTimeDayPicker.Format = DateTimePickerFormat.Long
        ElseIf tabname = "TabPageMonth" Then
            Me.Label1.Text = "Month"
            wfdateTimeDayPicker.Format = DateTimePickerFormat.Custom
            wfdateTimeDayPicker.CustomFormat = "MMMM  yyyy"
        ElseIf tabname = "TabPagePeriod" Then
            Me.Label1.Text = "from"
            Me.Label1.Visibility = Windows.Visibility.Visible
            Me.Label2.Text = "to"
            Me.Label2.Visibility = Windows.Visibility.Visible
            btnPreviousDay.Visibility = Windows.Visibility.Collapsed
            btnNextDay.Visibility = Windows.Visibility.Collapsed

            wfdateTimeDayPicker.Format = DateTimePickerFormat.Custom
            wfdateTimeDayPicker.CustomFormat = "MMMM  yyyy"
            wfPicker2.Visibility = Windows.Visibility.Visible
            wfdateTimeTillPeriodPicker.Visible = True
            wfdateTimeTillPeriodPicker.Format = DateTimePickerFormat.Custom
            wfdateTimeTillPeriodPicker.CustomFormat = "MMMM  yyyy"

        End If
    End Sub

    ''' <summary>
    ''' Only the month and period tabs build a range and fetch data; any other tab name leaves the
    ''' grid and totals unchanged. On the month tab, any day in February of a leap year gives 1
    ''' February 00:00:00 to 29 February 23:59:59; the period tab runs from the first day of the
    ''' first picker's month to the last second of the second picker's month. The wait cursor is
    ''' restored after getData, which catches its own errors.
    ''' </summary>
    Private Sub loadPage(ByVal tabName As String)
        If lf = 0 Then
            Exit Sub
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If tabName = "TabPageMonth" Then

            Dim iYear As Integer = wfdateTimeDayPicker.Value.Year()
            Dim iMonth As Integer = wfdateTimeDayPicker.Value.Month
            Dim iNDays As Integer = DateTime.DaysInMonth(iYear, iMonth)
            Dim firstDay As New DateTime(iYear, iMonth, 1, 0, 0, 0)
            Dim tillDate As New DateTime(iYear, iMonth, iNDays, 23, 59, 59)
            getData(firstDay, tillDate, tabName)
        ElseIf tabName = "TabPagePeriod" Then
            Dim iYear As Integer = wfdateTimeDayPicker.Value.Year()
            Dim iMonth As Integer = wfdateTimeDayPicker.Value.Month
            Dim tYear As Integer = wfdateTimeTillPeriodPicker.Value.Year()
            Dim tMonth As Integer = wfdateTimeTillPeriodPicker.Value.Month
            Dim tnDays As Integer = DateTime.DaysInMonth(tYear, tMonth)
            Dim firstDay As New DateTime(iYear, iMonth, 1, 0, 0, 0)
            Dim tillDate As New DateTime(tYear, tMonth, tnDays, 23, 59, 59)
            getData(firstDay, tillDate, tabName)
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Setting the picker's Value, including from the previous and next buttons, raises this event,
    ''' which reloads the current tab.
    ''' </summary>
    Private Sub wfdateDayTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wfdateTimeDayPicker.ValueChanged

        If lf = 0 Then
            Exit Sub
        End If
        Dim tabIsSelected As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(tabIsSelected.Name.ToString())

    End Sub

    ''' <summary>
    ''' Steps the picker back one day or one month depending on the tab; the reload happens through
    ''' the picker's ValueChanged handler, not here.
    ''' </summary>
    Private Sub btnPreviousDay_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tabIsSelected As TabItem = CType(TabControl1.SelectedItem, TabItem)
        If tabIsSelected.Name.ToString = "TabPageDay" Then
            Me.wfdateTimeDayPicker.Value = Me.wfdateTimeDayPicker.Value.AddDays(-1)
        ElseIf tabIsSelected.Name.ToString = "TabPageMonth" Then
            Me.wfdateTimeDayPicker.Value = Me.wfdateTimeDayPicker.Value.AddMonths(-1)
        End If
    End Sub

    ''' <summary>
    ''' Mirror of btnPreviousDay_Click, stepping one day or one month forward.
    ''' </summary>
    Private Sub btnNextDay_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tabIsSelected As TabItem = CType(TabControl1.SelectedItem, TabItem)
        If tabIsSelected.Name.ToString = "TabPageDay" Then
            Me.wfdateTimeDayPicker.Value = Me.wfdateTimeDayPicker.Value.AddDays(1)
        ElseIf tabIsSelected.Name.ToString = "TabPageMonth" Then
            Me.wfdateTimeDayPicker.Value = Me.wfdateTimeDayPicker.Value.AddMonths(1)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Sends the range and selected customer to the reporting service, binds the first returned
    ''' table to the grid, and writes a caption with the period and row count before recomputing the
    ''' totals.
    ''' </summary>
    Private Sub getData(fromDate As DateTime, tillDate As DateTime, tabname As String)
        Dim fpyear As Integer, tYear As Integer, fMonth As Integer
        Dim firstDay As DateTime, lastDay As DateTime
        Dim tpMonth As Integer, tnDays As Integer
        Try
            fpyear = fromDate.Year
            fMonth = fromDate.Month
            firstDay = New DateTime(fpyear, fMonth, 1, 0, 0, 0)
            tYear = tillDate.Year
            tpMonth = tillDate.Month
            tnDays = DateTime.DaysInMonth(tYear, tpMonth)
            lastDay = New DateTime(tYear, tpMonth, tnDays, 23, 59, 59)
            Dim oI As IreportsPlanning = CType(Activator.GetObject(GetType(IreportsPlanning), locationURI), IreportsPlanning)
            Dim dP As New dtDSParameters
            dP.Date1 = fromDate
            dP.Date2 = tillDate
            dP.AccountID = SelectedCustomerID

            ' The grid's row count serves as the shipment count in the caption, since
            ' AllowUserToAddRows is off and no placeholder row is added.
            dgv1.DataSource = oI.loadSalesSC(dP, My.Settings.UserID, m_UserS).Tables(0)
            dgv1.Columns.Item("ShipMethodID").Visible = False

            If tabname = "TabPageMonth" Then
                lblCaptionText.Text = glPeriods.returnMonthName(fMonth) & " " & fpyear.ToString & "   Shipments: " & dgv1.Rows.Count.ToString
            ElseIf tabname = "TabPagePeriod" Then
                lblCaptionText.Text = glPeriods.returnMonthName(fMonth) & " " & fpyear.ToString & " to " & glPeriods.returnMonthName(tpMonth) & " " & tYear.ToString & "   Shipments: " & dgv1.Rows.Count.ToString
            End If
            getTotals()

        Catch ex As Exception
            Dim msg As String = Me.Title & " , Error - Unable to load Report "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    'Calculated fields
    Private Sub getTotals()
        ' For each ship method, counts the grid rows whose ShipMethod cell compares equal to the
        ' method's name using String.Compare, which is case-sensitive. With three matching rows,
        ' Both becomes the name followed by " :  3" and Usage becomes "3"; N0 inserts group
        ' separators, so 1234 shows as 1,234 under a culture that groups with commas. The work is
        ' one pass over the grid per ship method.
        Try
            Dim ipaid As Integer
            Dim j As Integer
            For ipaid = 0 To dtTypeTotals.Rows.Count - 1
                Dim paidTT As Decimal = Decimal.Zero
                For j = 0 To dgv1.Rows.Count - 1
                    If String.Compare(CStr(dgv1.Rows(j).Cells("ShipMethod").Value), CStr(dtTypeTotals.Rows(ipaid)("ShipMethod"))) = 0 Then
                        paidTT = paidTT + Decimal.One
                    End If
                Next
                dtTypeTotals.Rows(ipaid)("Both") = dtTypeTotals.Rows(ipaid)("ShipMethod") + " :  " + paidTT.ToString("N0")
                dtTypeTotals.Rows(ipaid)("Usage") = paidTT.ToString("N0")
            Next
            ' Commits the edits and rebinds the list box to the table's default view so it shows
            ' the fresh Both values.
            dtTypeTotals.AcceptChanges()
            ListBoxTotals.DisplayMemberPath = "Both"
            ListBoxTotals.ItemsSource = dtTypeTotals.DefaultView()
            lblTypeTotals.Text = "Type Totals "
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & ",unable to get totals ", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same reload as the first picker, for the end month of the period tab.
    ''' </summary>
    Private Sub wfdateTimeTillPeriodPicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wfdateTimeTillPeriodPicker.ValueChanged
        If lf = 0 Then
            Exit Sub
        End If
        Dim tabIsSelected As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(tabIsSelected.Name.ToString())
    End Sub
End Class
