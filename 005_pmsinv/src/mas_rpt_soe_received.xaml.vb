' A WPF page that lists the order lines received in a chosen day, month or range of months, for
' all customers or for one. The lines appear in a hosted WinForms DataGridView (dgv1), with a
' caption giving the line count and net value, and a list of totals for each order type.
' Page_Loaded styles the grid, builds dtTypeTotals from the order-type attributes, and then sets
' up and loads the selected tab. The tab, date-picker and customer-radio handlers all lead to
' loadPage, which turns the pickers into a date range for getData. The previous and next buttons
' only change the picker value and rely on its ValueChanged handler to reload. getData fetches the
' rows from the remote service and then calls getTotals, and printing walks the same grid page by
' page.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports rem_gen
Imports SharedFunctions

Public Class mas_rpt_soe_received
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    ''' <summary>
    ''' lp is the index of the next grid row to print and pc is the page counter shown in the
    ''' footer. Both persist across PrintPage calls and are reset in printGrid.
    ''' </summary>
    Dim lp, pc As Integer
    ''' <summary>
    ''' Holds the attributes dataset; it is fetched from the service only while it has no tables, so
    ''' later oeAttributesDB calls reuse it.
    ''' </summary>
    Dim dsoeAttributesCache As New DataSet
    ''' <summary>
    ''' Passed to every service call and to the customer dialog; it must be set through UserS before
    ''' Page_Loaded, because oeAttributesDB uses it there.
    ''' </summary>
    Dim m_UserS As String
    Public WriteOnly Property UserS As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' Load gate: while it is 0, setPage, loadPage and the tab and picker handlers return at once,
    ''' so events raised before Page_Loaded do nothing. This class only ever sets it to 1.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' 0 means all customers; it is sent to the service as AccountID.
    ''' </summary>
    Dim SelectedCustomerID As Integer
    ''' <summary>
    ''' Currency symbol used in the caption and the type totals; the customer dialog replaces it,
    ''' and choosing all customers restores the setting.
    ''' </summary>
    Dim currSymbol As String = My.Settings.CurrencySymbol
    ''' <summary>
    ''' One row per order type, copied from the attributes table, plus a Totals column and a Both
    ''' display-text column filled by getTotals.
    ''' </summary>
    Dim dtTypeTotals As New DataTable
    ''' <summary>
    ''' The order matters: the grid is styled before binding, dtTypeTotals must exist before
    ''' getTotals runs inside loadPage, and lf must be 1 first, or setPage and loadPage would return
    ''' without doing anything.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)

        statBarSettings()
        gridStyle()
        oeAttributesDB()
        'set current selecte
        lf = 1
        'load period page
        Dim selectedTabItem As TabItem = CType(TabControl1.SelectedItem, TabItem)
        setPage(selectedTabItem.Name.ToString) 'set page
        loadPage(selectedTabItem.Name.ToString) 'load data

    End Sub
    Private Sub statBarSettings()
        Try
        Catch ex As Exception
            Dim strError As String = Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try


    End Sub
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
        ' explicitly below.
        Dim frmAdmin As New frmAdmin

        'show modal
        If frmAdmin.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            'empty for now
        End If
        frmAdmin.Dispose()
    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Goes back in the navigation journal when possible; otherwise it navigates this page's
        ' frame to HomePage.xaml.
        Try

            'show the main page
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()

            Else
                Dim removeService As NavigationService = NavigationService.GetNavigationService(Me)
                removeService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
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

        ' The About form is shown modeless and is not disposed here.
        Dim frmAbout As New frmAbout
        'show modlessly
        frmAbout.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Navigates this page's frame to the manual URL from settings; a failure, such as a URL that
    ''' cannot be parsed, is logged rather than thrown.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim removeService As NavigationService = NavigationService.GetNavigationService(Me)
            removeService.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)

        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try


    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            'show the main page
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()

            Else
                Dim removeService As NavigationService = NavigationService.GetNavigationService(Me)
                removeService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Depends on the grid's DataSource being the DataTable that getData binds.
        Dim ToExcel As New pmsPrintFunctions.ExcelPrintData
        ToExcel.CopyToExcel(CType(dgv1.DataSource, DataTable), "")
    End Sub
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        printGrid()

    End Sub
    ''' <summary>
    ''' Prints the grid in landscape, and lp and pc are reset only when the user confirms the
    ''' dialog, so every print run starts at the first row and page 1.
    ''' </summary>
    Private Sub printGrid()

        Dim pd As New System.Drawing.Printing.PrintDocument

        pd.DefaultPageSettings.Landscape = True
        pd.DocumentName = Title

        AddHandler pd.PrintPage, AddressOf printDoc_PrintPage

        Dim pdg As New System.Windows.Forms.PrintDialog
        pdg.Document = pd
        Dim DialogResult As Windows.Forms.DialogResult = pdg.ShowDialog 'show the dialog

        If DialogResult = System.Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0

            pd.Print()
        End If

    End Sub

    ''' <summary>
    ''' Runs once per printed page. Each page repeats the header block (account name, title, filter
    ''' caption, optional customer, type totals, rule, column headings) and then prints as many rows
    ''' as fit, starting from lp.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Try

            ' lp is the current line number in the datatable to print

            Dim font As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim font2 As New Font("Arial", 10)
            Dim font3 As New Font("Arial", 7)
            Dim fontHeight As Single
            Dim fontHeight2 As Single

            Dim l As Integer
            Dim leftMargin As Single = e.MarginBounds.Left
            Dim topMargin As Single = e.MarginBounds.Top

            Dim rows As Single
            Dim columns, cellWidth As Integer
            ' fontHeight, from the small font, sets row and heading height; fontHeight2, from the
            ' medium font, sets the spacing between header lines.
            fontHeight = font3.GetHeight(e.Graphics)
            fontHeight2 = font2.GetHeight(e.Graphics)
            ' print headings
            e.Graphics.DrawString(My.Settings.AccountName, font, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin += fontHeight2
            topMargin += fontHeight2


            e.Graphics.DrawString(Title, font2, System.Drawing.Brushes.Black, leftMargin, topMargin)

            topMargin += fontHeight2
            topMargin += fontHeight

            e.Graphics.DrawString("filter: " & lblCaptionText.Text, font3, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin += fontHeight2
            ' The string comparison is true only when a customer name is shown.
            If lblselectedCustomerName.Text > "" Then
                e.Graphics.DrawString("customer: " & lblselectedCustomerName.Text, font3, System.Drawing.Brushes.Black, leftMargin, topMargin)
                topMargin += fontHeight2
            End If
            ' get typeTotals
            Dim typeTotals As String = ""
            Dim typeend As String = ""
            ' The ListBox count is used as the bound, which works because ListBoxTotals is bound
            ' to dtTypeTotals.DefaultView. For two types the text is " A,   B " (with each type's
            ' Both text): every entry but the last is followed by a comma.
            For l = 0 To ListBoxTotals.Items.Count - 1
                If l < ListBoxTotals.Items.Count - 1 Then
                    typeend = ",  "
                Else
                    typeend = " "
                End If
                typeTotals = typeTotals + " " + dtTypeTotals.Rows(l).Item("Both") + typeend
            Next
            ' print totals summary
            e.Graphics.DrawString("type totals: " & typeTotals, font3, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin += fontHeight2
            ' pRINT LINE
            Dim p1 As New Point(e.MarginBounds.Left, topMargin)
            Dim p2 As New Point(e.MarginBounds.Right, topMargin)
            e.Graphics.DrawLine(Pens.Black, p1, p2)
            topMargin += fontHeight
            ' calculate column widths using only visible columns
            For l = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(l).Visible = True Then
                    columns = columns + 1
                End If
            Next

            cellWidth = e.MarginBounds.Right - e.MarginBounds.Left
            cellWidth = (cellWidth / columns)
            Dim format As New StringFormat
            format.Trimming = StringTrimming.EllipsisCharacter

            ' print headingsModuleFilter

            For columns = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(columns).Visible = True Then
                    Dim otrArea As New RectangleF(leftMargin, topMargin, cellWidth, fontHeight)
                    e.Graphics.DrawString(dgv1.Columns(columns).HeaderText.ToString, font3, System.Drawing.Brushes.Black, otrArea, format)

                    leftMargin += cellWidth
                End If
            Next
            topMargin += fontHeight2
            'reset leftmargin

            leftMargin = e.MarginBounds.Left

            ' how many rows can be printed in a page

            rows = CInt(((e.MarginBounds.Bottom - 25) - topMargin) / (fontHeight + fontHeight))
            l = 0
            While l < rows
                ' lp carries on from the previous page, so this stops the loop once every grid row
                ' has been printed.
                If lp = dgv1.Rows.Count Then
                    Exit While
                End If

                For columns = 0 To dgv1.Columns.Count - 1
                    'only visible columns

                    If dgv1.Columns(columns).Visible = True Then
                        Dim otrArea As New RectangleF(leftMargin, topMargin, cellWidth, fontHeight)
                        'wrap account namd description and saleable
                        If columns < dgv1.Columns.Count - 1 Then
                            format.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            format.Trimming = StringTrimming.None
                        End If

                        ' Date cells with a value are reprinted as short dates, and empty date
                        ' cells fall through to print their empty formatted text.
                        If dgv1.Rows(lp).Cells(columns).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows(lp).Cells(columns).FormattedValue) <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgv1.Rows(lp).Cells(columns).FormattedValue.ToString).ToShortDateString, font3, System.Drawing.Brushes.Black, otrArea, format)
                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(columns).FormattedValue.ToString, font3, System.Drawing.Brushes.Black, otrArea, format)
                        End If
                        leftMargin += cellWidth
                    End If

                Next
                topMargin += fontHeight
                topMargin += fontHeight
                leftMargin = e.MarginBounds.Left
                l += 1
                lp += 1
            End While
            ' Requests another PrintPage call while grid rows remain.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            'draw a line and write a footer
            Dim p3 As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim p4 As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, p3, p4)
            pc = pc + 1

            e.Graphics.DrawString("Page: " & pc.ToString, font3, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)

            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, font3, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' The fonts and format are created again on each page, so they are disposed on each
            ' page.
            format.Dispose()
            font.Dispose()
            font2.Dispose()
            font3.Dispose()

        Catch ex As Exception
            Dim strError As String = Title + " , Error  - unable to print transactions  "

            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' The attributes are fetched once; dtTypeTotals is rebuilt from a copy of the first table on
    ''' every call. That table must have OrderTypeID and OrderType columns, and OrderType is what
    ''' getTotals matches grid rows against.
    ''' </summary>
    Private Sub oeAttributesDB()
        'order enquiry attributes
        If dsoeAttributesCache.Tables.Count = 0 Then

            Dim myService As Iadministration = CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
            dsoeAttributesCache = myService.oeAttributesload(My.Settings.UserID, m_UserS).Copy()
        End If
        dtTypeTotals = dsoeAttributesCache.Tables(0).Copy
        dtTypeTotals.Columns.Add("Totals", GetType(System.String))
        dtTypeTotals.Columns.Add("Both", GetType(System.String))
        dtTypeTotals.Columns("Both").ColumnMapping = MappingType.Hidden
        dtTypeTotals.Columns("OrderTypeID").ColumnMapping = MappingType.Hidden

    End Sub
    Private Sub gridStyle()
        ' style datagridview with alternating rows

        With dgv1
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect

            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False

            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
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
    ''' Clears the customer filter and restores the default currency, then reloads the current tab
    ''' without calling setPage.
    ''' </summary>
    Private Sub RadioAllCustomers_click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' clear
        lblselectedCustomerName.Text = ""
        currSymbol = My.Settings.CurrencySymbol
        SelectedCustomerID = 0
        gridStyle()
        lf = 1
        Dim selectedTabItem As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(selectedTabItem.Name.ToString)
    End Sub
    Private Sub RadioSelectCustomer_click(ByVal sender As Object, ByVal e As System.EventArgs)

        ' The filter, currency and label change, and the page reloads, only when the dialog
        ' returns OK; Using disposes the dialog either way.
        Using dlgSelectAcct As New frmSelectCustGLAccountDialog
        dlgSelectAcct.UserID = My.Settings.UserID
        dlgSelectAcct.UserS = m_UserS

        dlgSelectAcct.ShowDialog()
        If dlgSelectAcct.DialogResult = System.Windows.Forms.DialogResult.OK Then

            currSymbol = dlgSelectAcct.CurrencySymbol
            lblselectedCustomerName.Text = dlgSelectAcct.AccountID.ToString + "   " + dlgSelectAcct.AccountName
            SelectedCustomerID = dlgSelectAcct.AccountID
            Dim selectedTabItem As TabItem = CType(TabControl1.SelectedItem, TabItem)
            loadPage(selectedTabItem.Name.ToString)
        End If
        End Using
    End Sub
    ''' <summary>
    ''' Adjusts the date controls for the new tab and then reloads it.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If lf = 0 Then Exit Sub
        'proceed if loading is true
        Dim selectedTabItem As TabItem = CType(TabControl1.SelectedItem, TabItem)
        setPage(selectedTabItem.Name.ToString)
        loadPage(selectedTabItem.Name.ToString)

    End Sub
    ''' <summary>
    ''' Resets the shared controls first (previous and next shown, second picker and Label2
    ''' collapsed), then adapts them per tab. Month and Period show the picker as month name and
    ''' year, and Period hides previous and next because the two pickers set its range.
    ''' </summary>
    Private Sub setPage(ByVal tabname As String) ' sets pages according to period type
        If lf = 0 Then Exit Sub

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
            wfdateTimeTillPeriodPicker.Visible = True
            wfdateTimeTillPeriodPicker.Format = DateTimePickerFormat.Custom
            wfdateTimeTillPeriodPicker.CustomFormat = "MMMM  yyyy"
        End If
    End Sub

    ''' <summary>
    ''' Turns the pickers into an inclusive range ending at 23:59:59. A day gives that day from
    ''' 00:00:00; a month of February 2024 gives 1 Feb 00:00:00 to 29 Feb 23:59:59. A period from
    ''' March to May 2023 gives 1 Mar 2023 to 31 May 2023 23:59:59, whatever day the pickers hold.
    ''' An unknown tab name loads nothing.
    ''' </summary>
    Private Sub loadPage(ByVal tabName As String)
        If lf = 0 Then Exit Sub

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim iday, imonth, iyear, tillimonth, tillyear, idayslastmonth As Integer
        If tabName = "TabPageDay" Then
            iyear = wfdateTimeDayPicker.Value.Year
            imonth = wfdateTimeDayPicker.Value.Month
            iday = wfdateTimeDayPicker.Value.Day
            getData(New DateTime(iyear, imonth, iday, 0, 0, 0), New DateTime(iyear, imonth, iday, 23, 59, 59), tabName)

        ElseIf tabName = "TabPageMonth" Then
            iyear = wfdateTimeDayPicker.Value.Year
            imonth = wfdateTimeDayPicker.Value.Month
            idayslastmonth = DateTime.DaysInMonth(iyear, imonth)
            getData(New DateTime(iyear, imonth, 1, 0, 0, 0), New DateTime(iyear, imonth, idayslastmonth, 23, 59, 59), tabName)
        ElseIf tabName = "TabPagePeriod" Then
            iyear = wfdateTimeDayPicker.Value.Year
            imonth = wfdateTimeDayPicker.Value.Month
            tillyear = wfdateTimeTillPeriodPicker.Value.Year
            tillimonth = wfdateTimeTillPeriodPicker.Value.Month
            idayslastmonth = DateTime.DaysInMonth(tillyear, tillimonth)
            getData(New DateTime(iyear, imonth, 1, 0, 0, 0), New DateTime(tillyear, tillimonth, idayslastmonth, 23, 59, 59), tabName)

        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Also fires when the previous and next buttons change the value, which is how those buttons
    ''' reload the grid.
    ''' </summary>
    Private Sub wfdateDayTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wfdateTimeDayPicker.ValueChanged
        If lf = 0 Then Exit Sub
        'proceed loading if set to true

        Dim selectedTabItem As TabItem = CType(TabControl1.SelectedItem, TabItem)

        loadPage(selectedTabItem.Name.ToString) 'load data

    End Sub
    ''' <summary>
    ''' Steps back a day on the Day tab or a month on the Month tab; it does nothing on Period,
    ''' where the button is collapsed.
    ''' </summary>
    Private Sub btnPreviousDay_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim selectedTabItem As TabItem = CType(TabControl1.SelectedItem, TabItem)
        If selectedTabItem.Name.ToString = "TabPageDay" Then
            wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddDays(-1)
        ElseIf selectedTabItem.Name.ToString = "TabPageMonth" Then
            wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddMonths(-1)
        End If
    End Sub
    ''' <summary>
    ''' AddMonths clamps the day: 31 January plus one month becomes the last day of February.
    ''' </summary>
    Private Sub btnNextDay_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim selectedTabItem As TabItem = CType(TabControl1.SelectedItem, TabItem)
        If selectedTabItem.Name.ToString = "TabPageDay" Then
            wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddDays(1)
        ElseIf selectedTabItem.Name.ToString = "TabPageMonth" Then
            wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddMonths(1)
        End If
    End Sub

    ''' <summary>
    ''' Binds the first returned table to the grid, which must have Discount, UnitPrice, OrderQty,
    ''' ContractNo, ConversionRate and OrderType columns. It then sums the net value, chooses which
    ''' optional columns to show and writes the caption. Any exception is logged, and getTotals is
    ''' then skipped.
    ''' </summary>
    Private Sub getData(ByVal fromDate As DateTime, ByVal tillDate As DateTime, ByVal tabname As String)

        Try
            Dim myService As IreportsPlanning = CType(Activator.GetObject(GetType(IreportsPlanning), locationURI), IreportsPlanning)
            Dim dsParameters As New dtDSParameters
            dsParameters.Date1 = fromDate
            dsParameters.Date2 = tillDate
            dsParameters.AccountID = SelectedCustomerID
            dsParameters.strEntity = "all"
            dgv1.DataSource = myService.PeriodOrdersReceivedload(dsParameters, My.Settings.UserID, m_UserS).Tables(0)

            dgv1.Columns("Discount").DefaultCellStyle.Format = "N2"
            dgv1.Columns("UnitPrice").DefaultCellStyle.Format = "N2"
            Dim totNetvalue As Decimal
            Dim showContractNo As Boolean, showConversionRate As Boolean
            showContractNo = False
            showConversionRate = False
            ' Net value per line is UnitPrice × OrderQty × (1 − Discount/100); for example, 10 × 5
            ' × (1 − 20/100) = 40. ContractNo is shown if any line has one, and ConversionRate if
            ' any line's rate differs from 1.
            For i = 0 To dgv1.Rows.Count - 1
                If dgv1.Rows(i).Cells("ContractNo").Value <> "" Then showContractNo = True
                If dgv1.Rows(i).Cells("ConversionRate").Value <> 1 Then showConversionRate = True
                totNetvalue += dgv1.Rows(i).Cells("UnitPrice").Value * dgv1.Rows(i).Cells("OrderQty").Value * (1 - dgv1.Rows(i).Cells("Discount").Value / 100)
            Next
            If showContractNo = True Then
                dgv1.Columns("ContractNo").Visible = True
            Else
                dgv1.Columns("ContractNo").Visible = False
            End If
            If showConversionRate = True Then
                dgv1.Columns("ConversionRate").Visible = True
            Else
                dgv1.Columns("ConversionRate").Visible = False
            End If

            ' The caption doubles as the print filter line: a long date for Day, month name and
            ' year for Month, and "from to" month names for Period.
            If tabname = "TabPageDay" Then
                lblCaptionText.Text = fromDate.ToLongDateString + "   Order Lines: " + dgv1.Rows.Count.ToString + "  Net Value: " & currSymbol & " " + totNetvalue.ToString("N2")

            ElseIf tabname = "TabPageMonth" Then
                Dim iyear, imonth, idayslastmonth As Integer
                iyear = fromDate.Year
                imonth = fromDate.Month
                idayslastmonth = DateTime.DaysInMonth(iyear, imonth)
                lblCaptionText.Text = glPeriods.returnMonthName(imonth) + " " + iyear.ToString + "   Order Lines: " + dgv1.Rows.Count.ToString + "  Net Value: " & currSymbol & " " + totNetvalue.ToString("N2")
            ElseIf tabname = "TabPagePeriod" Then
                Dim iyear, imonth, idayslastmonth, tillyear, tillimonth As Integer
                iyear = fromDate.Year
                imonth = fromDate.Month
                tillyear = tillDate.Year
                tillimonth = tillDate.Month
                idayslastmonth = DateTime.DaysInMonth(tillyear, tillimonth)
                lblCaptionText.Text = glPeriods.returnMonthName(imonth) + " " + iyear.ToString + " to " + glPeriods.returnMonthName(tillimonth) + " " + tillyear.ToString + "   Order Lines: " + dgv1.Rows.Count.ToString + "  Net Value: " & currSymbol & " " + totNetvalue.ToString("N2")


            End If
            ' get Totals

            getTotals()

        Catch ex As Exception
            Dim strError As String = Title + " , Error - Unable to load data "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try
    End Sub
    ''' <summary>
    ''' For each order type, sums the net value of grid lines whose OrderType matches exactly
    ''' (case-sensitive), so a type with no lines gets 0.00. The number goes in Totals and text such
    ''' as "Sales :  $ 40.00" goes in Both, which the ListBox displays and printing reuses.
    ''' </summary>
    Private Sub getTotals()
        Try
            For k = 0 To dtTypeTotals.Rows.Count - 1

                Dim valueT As Decimal = 0
                For i = 0 To dgv1.Rows.Count - 1
                    If String.Compare(dgv1.Rows(i).Cells("OrderType").Value, dtTypeTotals.Rows(k)!OrderType) = 0 Then
                        valueT += dgv1.Rows(i).Cells("OrderQty").Value * dgv1.Rows(i).Cells("UnitPrice").Value * (1 - dgv1.Rows(i).Cells("Discount").Value / 100)
                    End If
                Next
                dtTypeTotals.Rows(k).Item("Both") = dtTypeTotals.Rows(k)!OrderType + " :  " + currSymbol + " " + valueT.ToString("N2")
                dtTypeTotals.Rows(k).Item("Totals") = valueT
            Next k
            ' AcceptChanges commits the edits before the table's view is bound to the list.
            dtTypeTotals.AcceptChanges()
            ListBoxTotals.DisplayMemberPath = "Both"
            ListBoxTotals.ItemsSource = dtTypeTotals.DefaultView
            lblTypeTotals.Text = "Type Totals :" + currSymbol
        Catch ex As Exception
            Dim exStr As String = Title + ",unable to get totals "
            ErrorMsgWrite.WriteMsg(exStr, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Changing the end month reloads the current tab, which matters only for Period, the only tab
    ''' that shows this picker.
    ''' </summary>
    Private Sub wfdateTimeTillPeriodPicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wfdateTimeTillPeriodPicker.ValueChanged
        If lf = 0 Then Exit Sub
        'proceed loading if set to true

        Dim selectedTabItem As TabItem = CType(TabControl1.SelectedItem, TabItem)

        loadPage(selectedTabItem.Name.ToString) 'load data

    End Sub

End Class
