' Shows the shipped order lines for one day, one month or a range of months in a hosted WinForms
' grid (dgv1), for all customers or for one chosen customer, with a net total and per-order-type
' subtotals. Page_Loaded styles the grid and loads the order-type table from a remote
' administration service, caching it. It then sets lf to 1 and loads the selected tab. loadPage
' turns the picker values into an inclusive date range. getData fetches the lines from a remote
' reports service, binds them and writes the caption, then getTotals fills dtTypeTotals, which
' ListBoxTotals displays. Printing keeps the next row and the page count in fields across
' PrintPage callbacks.
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Navigation
Imports SharedFunctions

Partial Public Class mas_rpt_soe_shipped

    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' lp is the index of the next grid row to print and pc the number of pages printed so far.
    ''' Both persist between PrintPage callbacks and are reset by printGrid before each job.
    ''' </summary>
    Private lp, pc As Integer
    ''' <summary>
    ''' Filled by the first oeAttributesDB call. While it holds any table, the remote call is
    ''' skipped.
    ''' </summary>
    Dim dsoeAttributesCache As New DataSet
    ''' <summary>
    ''' Sent with My.Settings.UserID on every remote call and handed to the customer dialog. The
    ''' caller sets it through the write-only UserS property.
    ''' </summary>
    Private m_UserS As String
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' Gate flag. Starts at 0, so the tab and picker handlers, setPage and loadPage do nothing
    ''' until Page_Loaded sets it to 1.
    ''' </summary>
    Private lf As Integer
    ''' <summary>
    ''' 0 after choosing all customers, otherwise the chosen account. getData sends it as AccountID.
    ''' </summary>
    Private SelectedCustomerID As Integer
    ''' <summary>
    ''' The default currency from settings, replaced by the chosen customer's currency. It prefixes
    ''' the caption total and every type subtotal.
    ''' </summary>
    Private currSymbol As String = My.Settings.CurrencySymbol
    ''' <summary>
    ''' One row per order type, copied from the attribute cache, plus the Totals and Both columns
    ''' that getTotals fills. The print header reads Both from it.
    ''' </summary>
    Dim dtTypeTotals As New DataTable

#Region "Form events"
    ''' <summary>
    ''' The grid must be styled and dtTypeTotals built before loadPage, because getTotals iterates
    ''' dtTypeTotals. lf must be 1 before setPage and loadPage, because both return at once while it
    ''' is 0.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        statBarSettings()
        gridStyle()
        oeAttributesDB()
        lf = 1
        Dim tabitem As TabItem
        tabitem = CType(TabControl1.SelectedItem, TabItem)
        setPage(tabitem.Name.ToString)
        loadPage(tabitem.Name.ToString)

    End Sub
    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            Dim strError As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the admin dialog modally and disposes of it whatever the result.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim myAdmin As New frmAdmin

        If myAdmin.ShowDialog = Windows.Forms.DialogResult.OK Then

        End If
        myAdmin.Dispose()

    End Sub
    ''' <summary>
    ''' Returns to the previous page in the navigation history, or to HomePage.xaml when there is
    ''' none. Failures are logged through ErrorMsgWrite.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try

    End Sub
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' close or de-activate all forms
        Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myAbout As New frmAbout
        myAbout.Show()

    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()

    End Sub
    ''' <summary>
    ''' Navigates this page's navigation service to the absolute manual URL in settings.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
            ns.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try

    End Sub
    ''' <summary>
    ''' Same close behaviour as mnuClose_Click: go back if possible, else go to HomePage.xaml.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try
    End Sub
    ''' <summary>
    ''' Passes the DataTable that getData last bound to the grid to the Excel export helper.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


        Dim excelP As New pmsPrintFunctions.ExcelPrintData
        excelP.CopyToExcel(CType(dgv1.DataSource, DataTable), "")

    End Sub
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        printGrid()


    End Sub
    ''' <summary>
    ''' Prints landscape after the user confirms the print dialog. lp and pc are zeroed only on OK,
    ''' just before Print, so every job starts at the first row and at page 1.
    ''' </summary>
    Private Sub printGrid()

        Dim pd As New Drawing.Printing.PrintDocument

        pd.DefaultPageSettings.Landscape = True
        pd.DocumentName = Me.Title

        AddHandler pd.PrintPage, AddressOf printDoc_PrintPage

        Dim printDiag As New Windows.Forms.PrintDialog
        printDiag.Document = pd
        Dim prnD As Windows.Forms.DialogResult = printDiag.ShowDialog()

        If prnD = Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            pd.Print()

        End If
    End Sub
    ''' <summary>
    ''' Called once per page. Draws the account name, title, filter caption, the customer if any,
    ''' the type totals, a rule, the column headers, as many double-spaced rows as fit, and a
    ''' footer. HasMorePages then tells the PrintDocument whether to call again, continuing from lp.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, _
        ByVal e As Drawing.Printing.PrintPageEventArgs)

        Dim font As Drawing.Font

        Try
            Dim plinesPerPage As New Single
            Dim column, colWidth, items, printItems, columns, i As Integer
            ' An empty grid produces a blank page with no header.
            If dgv1.Rows.Count = 0 Then
                Exit Sub

            End If
            Dim headerfnt As New Drawing.Font("Times New Roman", 14, Drawing.FontStyle.Bold)
            Dim contentfnt As New Drawing.Font("Arial", 10)
            font = New Drawing.Font("Arial", 7)

            Dim leftMargin As Single = e.MarginBounds.Left
            Dim topMargin As Single = e.MarginBounds.Top

            ' calculate the number of lines per page from the height
            ' of the font and the size of the Bounds
            Dim fontHeight As Single = font.GetHeight(e.Graphics)
            ' The spacing step is taken from the Arial 10 content font, not the bold header font.
            Dim headerfontHeight As Single = contentfnt.GetHeight(e.Graphics)

            e.Graphics.DrawString(My.Settings.AccountName, headerfnt, _
                    Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin += headerfontHeight
            topMargin += headerfontHeight

            e.Graphics.DrawString(Me.Title, contentfnt, _
                    Drawing.Brushes.Black, leftMargin, topMargin)

            topMargin = topMargin + headerfontHeight + fontHeight
            e.Graphics.DrawString("filter: " & lblCaptionText.Text, font, _
                    Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin = topMargin + headerfontHeight
            ' A string comparison with "" is true for any non-empty text, so the customer line
            ' appears only after a customer has been selected.
            If lblselectedCustomerName.Text > "" Then
                e.Graphics.DrawString("customer: " & lblselectedCustomerName.Text, font, _
               Drawing.Brushes.Black, leftMargin, topMargin)

                topMargin = topMargin + headerfontHeight
            End If

            Dim printTotals As String = ""
            Dim delimeter As String = ""
            ' Joins the Both text of each type row, with ",  " after every entry except the last.
            ' ListBoxTotals is bound to dtTypeTotals.DefaultView, so its item count matches the
            ' table's rows.
            For i = 0 To ListBoxTotals.Items.Count - 1
                If i < ListBoxTotals.Items.Count - 1 Then delimeter = ",  " Else delimeter = " "
                printTotals = printTotals + " " + dtTypeTotals.Rows(i)("Both") + delimeter

            Next
            e.Graphics.DrawString("type totals: " & printTotals, font, _
           Drawing.Brushes.Black, leftMargin, topMargin)

            topMargin = topMargin + headerfontHeight

            Dim pageUpLeft As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Left, CInt(topMargin))
            Dim pageUpRight As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Right, CInt(topMargin))

            e.Graphics.DrawLine(System.Drawing.Pens.Black, pageUpLeft, pageUpRight)
            topMargin = topMargin + fontHeight

            ' The printable width is split equally among the visible columns only. colWidth is an
            ' Integer, so a width of 1000 over 3 columns gives 333 each.
            For column = 0 To dgv1.Columns.Count - 1
                If (dgv1.Columns(column).Visible) Then
                    printItems = printItems + 1
                End If
            Next
            colWidth = e.MarginBounds.Right - e.MarginBounds.Left
            colWidth = colWidth / printItems
            Dim trimFormat As Drawing.StringFormat = New Drawing.StringFormat()
            trimFormat.Trimming = Drawing.StringTrimming.EllipsisCharacter
            ' Print each column
            For columns = 0 To dgv1.Columns.Count - 1
                If (dgv1.Columns(columns).Visible) Then
                    Dim r0 As New System.Drawing.RectangleF(leftMargin, topMargin, colWidth, fontHeight)
                    e.Graphics.DrawString(dgv1.Columns(columns).HeaderText.ToString(), font, _
                                          System.Drawing.Brushes.Black, r0, trimFormat)
                    leftMargin += colWidth
                End If
            Next
            topMargin += headerfontHeight
            ' Move the left margin back
            leftMargin = e.MarginBounds.Left

            ' calculate the printable after increasing the print area
            plinesPerPage = CInt((e.MarginBounds.Bottom - 25 - topMargin) / (fontHeight + fontHeight))
            items = 0
            While items < plinesPerPage
                ' Stops early on the last page once every grid row has been printed.
                If lp = dgv1.Rows.Count Then Exit While
                For column = 0 To dgv1.Columns.Count - 1
                    If (dgv1.Columns(column).Visible) Then
                        Dim printArea As New System.Drawing.RectangleF(leftMargin, topMargin, colWidth, fontHeight)

                        ' Cells are trimmed with an ellipsis except in the column with the highest
                        ' index, whose text is drawn untrimmed.
                        If column < dgv1.Columns.Count - 1 Then
                            trimFormat.Trimming = Drawing.StringTrimming.EllipsisCharacter
                        Else
                            trimFormat.Trimming = Drawing.StringTrimming.None
                        End If

                        ' Date cells are reparsed from their formatted text and printed as short
                        ' dates, which drops the time. Empty date cells fall through to the
                        ' plain-text branch.
                        If dgv1.Rows(lp).Cells(column).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows(lp).Cells(column).FormattedValue) <> "" Then

                            e.Graphics.DrawString(DateTime.Parse(dgv1.Rows(lp).Cells(column).FormattedValue.ToString).ToShortDateString, _
                                    font, Drawing.Brushes.Black, printArea, trimFormat)
                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(column).FormattedValue.ToString(), _
                               font, Drawing.Brushes.Black, printArea, trimFormat)
                        End If
                        leftMargin += colWidth
                    End If
                Next
                topMargin += fontHeight
                topMargin += fontHeight
                ' Move the left margin back
                leftMargin = e.MarginBounds.Left
                items += 1
                ' Add to the item counter
                lp += 1
            End While

            ' if more lines exist, print another page.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True

                ' Print another page
            Else
                e.HasMorePages = False

            End If
            ' Footer: a rule 15 units above the bottom margin, with the page number and the print
            ' date and user drawn at the margin itself.
            Dim pageDownLeft As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim pageDownRight As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)

            e.Graphics.DrawLine(System.Drawing.Pens.Black, pageDownLeft, pageDownRight)
            pc = pc + 1
            e.Graphics.DrawString("Page: " + pc.ToString(), font, _
                                       System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)

            e.Graphics.DrawString(" Date Printed: " + Now() + "  Printed by: " & My.Settings.UserName, _
                                 font, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            trimFormat.Dispose()
            headerfnt.Dispose()
            contentfnt.Dispose()
            font.Dispose()
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub


#End Region
#Region "Local Pub and Functions"
    ''' <summary>
    ''' Calls the remote service only while the cache is empty. Each call takes a fresh copy of
    ''' table 0, so the columns added below never touch the cache and are never added twice to the
    ''' same table. The table must contain OrderTypeID and OrderType columns.
    ''' </summary>
    Private Sub oeAttributesDB()

        If dsoeAttributesCache.Tables.Count = 0 Then
            Dim oeattribObject As rem_gen.Iadministration = CType(Activator.GetObject(GetType(rem_gen.Iadministration), locationURI), rem_gen.Iadministration)
            dsoeAttributesCache = oeattribObject.oeAttributesload(My.Settings.UserID, m_UserS).Copy


        End If
        dtTypeTotals = dsoeAttributesCache.Tables(0).Copy

        dtTypeTotals.Columns.Add("Totals", GetType(String))
        dtTypeTotals.Columns.Add("Both", GetType(String))
        ' Hidden mapping keeps Both and OrderTypeID out of serialised output of the table.
        dtTypeTotals.Columns("Both").ColumnMapping = MappingType.Hidden
        dtTypeTotals.Columns("OrderTypeID").ColumnMapping = MappingType.Hidden

    End Sub
    Private Sub gridStyle()

        With Me.dgv1

            .SelectionMode = Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Drawing.Color.Black
            .BackgroundColor = Drawing.SystemColors.Window
            .BorderStyle = Windows.Forms.BorderStyle.None
            .ForeColor = Drawing.Color.Black
            ' override selection to hide coloured background and white foreground  
            .DefaultCellStyle.SelectionForeColor = Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue

            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            .RowHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver

        End With

    End Sub
    ''' <summary>
    ''' Returns to all customers by clearing the label, restoring the default currency and setting
    ''' the ID to 0, then reloads the current tab. It also forces lf to 1.
    ''' </summary>
    Private Sub RadioAllCustomers_click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        lblselectedCustomerName.Text = ""
        currSymbol = My.Settings.CurrencySymbol
        SelectedCustomerID = 0
        gridStyle()
        lf = 1
        Dim tabitem As TabItem
        tabitem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(tabitem.Name.ToString)
    End Sub
    ''' <summary>
    ''' On OK, adopts the chosen account's currency and ID, shows the ID then the name in the label,
    ''' and reloads. On cancel nothing changes. Using disposes of the dialog either way.
    ''' </summary>
    Private Sub RadioSelectCustomer_click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Using dialog As New frmSelectCustGLAccountDialog()
        dialog.UserID = My.Settings.UserID
        dialog.UserS = m_UserS
        dialog.ShowDialog()
        If dialog.DialogResult = Windows.Forms.DialogResult.OK Then
            currSymbol = dialog.CurrencySymbol
            Dim accountIDSelected As Integer = dialog.AccountID
            lblselectedCustomerName.Text = accountIDSelected.ToString & "   " & dialog.AccountName
            SelectedCustomerID = dialog.AccountID

            Dim tabitem As TabItem
            tabitem = CType(TabControl1.SelectedItem, TabItem)
            loadPage(tabitem.Name.ToString)

        End If
        End Using

    End Sub
    ''' <summary>
    ''' A tab switch reconfigures the date controls for the new tab before loading, so loadPage
    ''' reads the pickers in the right mode.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If lf = 0 Then Exit Sub
        Dim tabitem As TabItem
        tabitem = CType(TabControl1.SelectedItem, TabItem)
        setPage(tabitem.Name.ToString)
        loadPage(tabitem.Name.ToString)
    End Sub
    ''' <summary>
    ''' Starts from the single-picker layout with stepping buttons shown and the second picker
    ''' hidden, then adjusts per tab. Month and Period show only month and year, because loadPage
    ''' ignores the day there. Period hides the stepping buttons, which only handle Day and Month,
    ''' and shows the till picker.
    ''' </summary>
    Private Sub setPage(ByVal tabname As String)
        If lf = 0 Then Exit Sub

        btnPreviousDay.Visibility = Windows.Visibility.Visible
        btnNextDay.Visibility = Windows.Visibility.Visible
        wfPicker2.Visibility = Windows.Visibility.Hidden
        Label2.Visibility = Windows.Visibility.Hidden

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
            btnPreviousDay.Visibility = Windows.Visibility.Hidden
            btnNextDay.Visibility = Windows.Visibility.Hidden
            wfdateTimeDayPicker.Format = Windows.Forms.DateTimePickerFormat.Custom
            wfdateTimeDayPicker.CustomFormat = "MMMM  yyyy"
            wfPicker2.Visibility = Windows.Visibility.Visible
            wfdateTimeTillPeriodPicker.Visible = True
            wfdateTimeTillPeriodPicker.Format = Windows.Forms.DateTimePickerFormat.Custom
            wfdateTimeTillPeriodPicker.CustomFormat = "MMMM  yyyy"

        End If
    End Sub
    ''' <summary>
    ''' Builds an inclusive range from 00:00:00 on the first day to 23:59:59 on the last. For
    ''' example, Month with February 2024 gives 1 Feb 00:00:00 to 29 Feb 23:59:59 through
    ''' DaysInMonth. Period with March to May 2023 gives 1 Mar to 31 May 23:59:59. Any other tab
    ''' name loads nothing.
    ''' </summary>
    Private Sub loadPage(ByVal tabName As String)
        If lf = 0 Then Exit Sub
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        If tabName = "TabPageDay" Then
            Dim yr1 As Integer = wfdateTimeDayPicker.Value.Year
            Dim mo1 As Integer = wfdateTimeDayPicker.Value.Month
            Dim day1 As Integer = wfdateTimeDayPicker.Value.Day
            Dim fDate As New DateTime(yr1, mo1, day1, 0, 0, 0)
            Dim tDate As New DateTime(yr1, mo1, day1, 23, 59, 59)
            getData(fDate, tDate, tabName)

        ElseIf tabName = "TabPageMonth" Then

            Dim yr1 As Integer = wfdateTimeDayPicker.Value.Year
            Dim mo1 As Integer = wfdateTimeDayPicker.Value.Month
            Dim totdays As Integer = DateTime.DaysInMonth(yr1, mo1)
            Dim fDate As New DateTime(yr1, mo1, 1, 0, 0, 0)
            Dim tDate As New DateTime(yr1, mo1, totdays, 23, 59, 59)
            getData(fDate, tDate, tabName)
        ElseIf tabName = "TabPagePeriod" Then
            Dim yr1 As Integer = wfdateTimeDayPicker.Value.Year
            Dim mo1 As Integer = wfdateTimeDayPicker.Value.Month
            Dim yr2 As Integer = wfdateTimeTillPeriodPicker.Value.Year
            Dim mo2 As Integer = wfdateTimeTillPeriodPicker.Value.Month
            Dim totdays As Integer = DateTime.DaysInMonth(yr2, mo2)
            Dim fDate As New DateTime(yr1, mo1, 1, 0, 0, 0)
            Dim tDate As New DateTime(yr2, mo2, totdays, 23, 59, 59)
            getData(fDate, tDate, tabName)

        End If
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Any change of the main picker, including one made by the stepping buttons, reloads the
    ''' current tab once lf is 1.
    ''' </summary>
    Private Sub wfdateDayTimePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wfdateTimeDayPicker.ValueChanged
        If lf = 0 Then Exit Sub
        Dim tabitem As TabItem
        tabitem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(tabitem.Name.ToString)

    End Sub

    ''' <summary>
    ''' Changing the picker value raises ValueChanged, which does the reload. AddMonths clamps the
    ''' day, so 31 March minus one month gives the end of February, and only the month and year are
    ''' used on that tab. On the Period tab the button is hidden and this does nothing.
    ''' </summary>
    Private Sub btnPreviousDay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tabitem As TabItem
        tabitem = CType(TabControl1.SelectedItem, TabItem)

        If tabitem.Name.ToString = "TabPageDay" Then
            wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddDays(-1)
        ElseIf tabitem.Name.ToString = "TabPageMonth" Then
            wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddMonths(-1)
        End If
    End Sub
    ''' <summary>
    ''' Mirror of btnPreviousDay_Click, stepping forward one day or one month.
    ''' </summary>
    Private Sub btnNextDay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tabitem As TabItem
        tabitem = CType(TabControl1.SelectedItem, TabItem)

        If tabitem.Name.ToString = "TabPageDay" Then
            wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddDays(1)
        ElseIf tabitem.Name.ToString = "TabPageMonth" Then
            wfdateTimeDayPicker.Value = wfdateTimeDayPicker.Value.AddMonths(1)
        End If
    End Sub
    ''' <summary>
    ''' Creates a new remote proxy per call, sends the range and SelectedCustomerID, and binds the
    ''' first returned table. The result must contain the Discount, UnitPrice, AccountID,
    ''' QtyShipped, ContractNo, ConversionRate and OrderType columns. A missing column throws, and
    ''' the exception is logged.
    ''' </summary>
    Private Sub getData(ByVal fromDate As DateTime, ByVal tillDate As DateTime, ByVal tabname As String)


        Try
            Dim ReportsPObject As rem_gen.IreportsPlanning = CType(Activator.GetObject(GetType(rem_gen.IreportsPlanning), locationURI), rem_gen.IreportsPlanning)
            Dim eParams As New rem_gen.dtDSParameters
            eParams.Date1 = fromDate
            eParams.Date2 = tillDate
            eParams.AccountID = SelectedCustomerID
            dgv1.DataSource = ReportsPObject.SalesPeriodload(eParams, My.Settings.UserID, m_UserS).Tables(0)

            dgv1.Columns("Discount").DefaultCellStyle.Format = "N2"
            dgv1.Columns("UnitPrice").DefaultCellStyle.Format = "N2"
            dgv1.Columns("AccountID").Visible = False
            Dim totShipments As Decimal
            Dim row As Integer
            For row = 0 To dgv1.Rows.Count - 1

                ' Net value of a line is UnitPrice × QtyShipped × (1 − Discount/100). For example,
                ' 10.00 × 3 × (1 − 15/100) = 25.50. The cell values are Objects, so the arithmetic
                ' is late-bound.
                totShipments = totShipments + dgv1.Rows(row).Cells("UnitPrice").Value * dgv1.Rows(row).Cells("QtyShipped").Value * ((1.0 - dgv1.Rows(row).Cells("Discount").Value / 100.0))

            Next

            ' These columns stay in the bound table but are hidden in the grid, so printing skips
            ' them as well.
            dgv1.Columns("ContractNo").Visible = False
            dgv1.Columns("ConversionRate").Visible = False
            If tabname = "TabPageDay" Then
                ' Caption format: the period text, then the line count and the net total with the
                ' current currency symbol. The print header reprints it as the filter.
                lblCaptionText.Text = fromDate.ToLongDateString & "   Order Lines: " & dgv1.Rows.Count.ToString & "  Net Shipments: " & currSymbol & " " & totShipments.ToString("N2")


            ElseIf tabname = "TabPageMonth" Then
                Dim yr1 As Integer = fromDate.Year
                Dim mo1 As Integer = fromDate.Month
                Dim totdays As Integer = DateTime.DaysInMonth(yr1, mo1)

                lblCaptionText.Text = glPeriods.returnMonthName(mo1) & " " & yr1.ToString & "   Order Lines: " & dgv1.Rows.Count.ToString & "  Net Shipments: " & currSymbol & " " & totShipments.ToString("N2")


            ElseIf tabname = "TabPagePeriod" Then
                Dim yr1 As Integer = fromDate.Year
                Dim mo1 As Integer = fromDate.Month
                Dim yr2 As Integer = tillDate.Year
                Dim mo2 As Integer = tillDate.Month
                Dim totdays As Integer = DateTime.DaysInMonth(yr2, mo2)

                lblCaptionText.Text = glPeriods.returnMonthName(mo1) & " " & yr1.ToString & " to " & glPeriods.returnMonthName(mo2) & " " & yr2.ToString & "   Order Lines: " & dgv1.Rows.Count.ToString & "  Net Shipments: " & currSymbol & " " & totShipments.ToString("N2")

            End If
            ' Must run after binding, because the subtotals are read from the grid rows just
            ' loaded.
            getTotals()
        Catch ex As Exception

            Dim strError As String = Me.Title & " , Error - Unable to load Orders Completed Report "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)

        End Try

    End Sub
    ''' <summary>
    ''' For each order-type row, sums the net value of grid lines whose OrderType text equals the
    ''' type's. It stores the number in Totals and "type :  symbol amount" in Both. A type with no
    ''' lines gets 0.00. The list box is then rebound to show Both.
    ''' </summary>
    Private Sub getTotals()

        Try
            Dim type, row As Integer
            Dim subtot As Decimal

            For type = 0 To dtTypeTotals.Rows.Count - 1
                subtot = 0
                For row = 0 To dgv1.Rows.Count - 1
                    ' String.Compare without options is case-sensitive, so types that differ only
                    ' in letter case are not matched.
                    If String.Compare(dgv1.Rows(row).Cells("OrderType").Value, dtTypeTotals.Rows(type)("OrderType")) = 0 Then
                        subtot = subtot + dgv1.Rows(row).Cells("QtyShipped").Value * dgv1.Rows(row).Cells("UnitPrice").Value * ((1.0 - dgv1.Rows(row).Cells("Discount").Value / 100.0))
                    End If
                Next
                dtTypeTotals.Rows(type)("Both") = dtTypeTotals.Rows(type)("OrderType") + " :  " + currSymbol + " " + subtot.ToString("N2")
                dtTypeTotals.Rows(type)("Totals") = subtot

            Next
            dtTypeTotals.AcceptChanges()
            ListBoxTotals.DisplayMemberPath = "Both"
            ListBoxTotals.ItemsSource = dtTypeTotals.DefaultView
            lblTypeTotals.Text = "Type Totals :" & currSymbol
        Catch ex As Exception
            Dim strError As String = Me.Title & ",unable to get totals "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' A change of the till picker (Period tab) reloads, gated by lf like the main picker.
    ''' </summary>
    Private Sub wfdateTimeTillPeriodPicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wfdateTimeTillPeriodPicker.ValueChanged
        If lf = 0 Then Exit Sub

        Dim tabitem As TabItem
        tabitem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(tabitem.Name.ToString)


    End Sub
#End Region

End Class
