' Shows quotation lists and sent quotation documents for a chosen day or month in a Windows Forms
' grid on a WPF page, with one tab per list. From there the user can print, export, open, edit,
' rename or delete entries. Every data load goes through loadPage. It turns the date picker and
' month check box into a from/till range, fetches rows from a remote service proxy obtained with
' Activator.GetObject at locationURI, and writes the item count and any total into the caption.
' The lf flag holds back loading until Page_Loaded has styled the grid, so events raised while the
' page is built do not query the service. Printing shares lp and pc with printDoc_PrintPage so
' that each printed page continues where the previous one stopped.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Navigation
Imports rem_gen
Imports sharedfunctions

Public Class soe_nc_main_page
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & _
                My.Settings.ConnectPort.ToString + "/SrvMgr" 'returns service url for BSE components
    ''' <summary>
    ''' Passed with every remote call and to the edit dialog. It is only set from outside through
    ''' UserS, so it stays Nothing if the caller never sets it.
    ''' </summary>
    Dim m_UserS As String
    ''' <summary>
    ''' Load gate: 0, the field default, makes loadPage and the date and month handlers return
    ''' early. Page_Loaded sets it to 1, and nothing here sets it back.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' Index of the next grid row to print. It is reset to 0 in printGrid and advanced row by row
    ''' across PrintPage calls, so each page continues from the previous one.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Page counter for the footer, reset together with lp before each print run and incremented
    ''' once per printed page.
    ''' </summary>
    Dim pc As Integer

    ''' <summary>
    ''' Write-only. Callers must set it before the page loads, since Page_Loaded immediately runs
    ''' the first remote query with m_UserS.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Order matters: the grid is styled and lf set to 1 before the first loadPage. Otherwise
    ''' loadPage would only set the caption to Status and return.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        statBarSettings()
        gridStyle()
        lf = 1
        Dim tbSel As TabItem = TabControl1.SelectedItem

        loadPage(tbSel.Name.ToString)

    End Sub
    ''' <summary>
    ''' A non-empty account name shows the company in dark blue, while an empty one switches the
    ''' text to red with a warning. Both cases show the database file name as the tooltip.
    ''' </summary>
    Private Sub statBarSettings()
        Try
            lblStatus.Foreground = Brushes.DarkBlue
            lblStatusUser.Text = "   User: " & My.Settings.UserName & " - " & UserRole.Name(My.Settings.UserType)
            lblStatusUser.ToolTip = "Last Login: " & My.Settings.UserLastLogin.ToString
            If My.Settings.AccountName > "" Then 'display selected company
                lblStatus.Text = "Company: " & My.Settings.AccountName
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB
            ElseIf My.Settings.AccountName = "" Then
                lblStatus.Foreground = Brushes.Red
                lblStatus.Text = "Company: No Company has been defined"
                lblStatus.ToolTip = "Database file name: " & My.Settings.CurrentDB
            End If
        Catch ex As Exception
            ' Any failure here is logged through ErrorMsgWrite, and Page_Loaded still goes on to
            ' style the grid and load data.
            Dim strSource As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the admin form modally. The page takes no action on OK, and the form is disposed once
    ''' it closes, whatever the result.
    ''' </summary>
    Private Sub mnuConnect_Click(sender As System.Object, e As System.EventArgs)
        Dim frm As New frmAdmin()
        Dim result As System.Windows.Forms.DialogResult
        result = frm.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
        End If
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Returns to the previous journal entry if there is one, otherwise to HomePage.xaml.
    ''' btnOK_Click does exactly the same.
    ''' </summary>
    Private Sub mnuClose_Click(sender As System.Object, e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim ns As NavigationService
                ns = NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(sender As System.Object, e As System.EventArgs)
        ' Ends the whole application, not just this page.
        Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(sender As System.Object, e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(sender As System.Object, e As System.EventArgs)
        'open about form
        Dim frm As New frmAbout()
        frm.Show()
    End Sub


    Private Sub btnHelp_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Navigates this page's frame to the absolute manual URL from settings. A malformed URL makes
    ''' the Uri constructor throw, and that is logged instead of surfacing.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim ns As NavigationService
            ns = NavigationService.GetNavigationService(Me)
            ns.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim ns As NavigationService
                ns = NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' The grid's DataSource is cast to DataTable with no Try, so a source of another type makes
    ''' CType throw here.
    ''' </summary>
    Private Sub btnExcelDatatable_Click(sender As System.Object, e As System.EventArgs)
        Dim excelS As New pmsPrintFunctions.ExcelPrintData
        excelS.CopyToExcel(CType(dgv1.DataSource, System.Data.DataTable), "")
    End Sub

    Private Sub btnPrintDatatable_Click(sender As System.Object, e As System.EventArgs)
        ' Nothing is printed for an empty grid, so no page holding only headers is produced.
        If dgv1.Rows.Count = 0 Then
            Exit Sub
        End If
        printGrid()
    End Sub
    ''' <summary>
    ''' Prints only after the user confirms the print dialog. lp and pc are reset just before Print,
    ''' so a repeated print starts again at row 0 and page 1.
    ''' </summary>
    Private Sub printGrid()
        Dim pd As New System.Drawing.Printing.PrintDocument
        pd.DefaultPageSettings.Landscape = True
        Dim tbSel As TabItem = TabControl1.SelectedItem
        pd.DocumentName = tbSel.Name.ToString
        AddHandler pd.PrintPage, AddressOf printDoc_PrintPage

        Dim ppdiag As New System.Windows.Forms.PrintDialog
        ppdiag.Document = pd
        Dim result As System.Windows.Forms.DialogResult
        result = ppdiag.ShowDialog

        If result = Windows.Forms.DialogResult.OK Then

            lp = 0
            pc = 0
            pd.Print()
        End If
    End Sub
    ''' <summary>
    ''' Called by PrintDocument once per page. It redraws the header block on every page, then draws
    ''' as many rows as fit starting at lp, and sets HasMorePages while rows remain.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, _
                             ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim pFont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim pFontCourier As New System.Drawing.Font("Arial", 10)
            Dim pFont12 As New System.Drawing.Font("Arial", 7)
            Dim xPos As Single
            Dim yPos As Single
            Dim hText As Integer
            Dim lineHeight1 As Single 'retrieve the height of the using the font
            xPos = e.MarginBounds.Left
            yPos = e.MarginBounds.Top
            lineHeight1 = pFont12.GetHeight(e.Graphics)
            Dim lineHeight2 As Single 'retrieve the height of the  using the font
            lineHeight2 = pFontCourier.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, _
           pFont, _
           System.Drawing.Brushes.Black, _
           xPos, yPos)
            ' Each header line advances by lineHeight2 plus lineHeight1, mixing the heights of the
            ' two Arial fonts.
            yPos += lineHeight2
            yPos += lineHeight1

            Dim tbSel As TabItem = TabControl1.SelectedItem
            e.Graphics.DrawString(Me.Title & "  " & tbSel.Header.ToString, pFontCourier, _
                                            System.Drawing.Brushes.Black, _
                                            xPos, yPos)
            yPos += lineHeight2
            yPos += lineHeight1
            e.Graphics.DrawString("filter and status: " & txtCaptionText.Text, pFont12, _
                                            System.Drawing.Brushes.Black, _
                                            xPos, yPos)
            yPos += lineHeight2

            Dim p1 As New System.Drawing.Point(e.MarginBounds.Left, yPos)
            Dim p2 As New System.Drawing.Point(e.MarginBounds.Right, yPos)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)
            yPos += lineHeight1
            Dim i As Integer
            Dim nCols As Integer = 0
            Dim j As Integer
            ' Counts only visible columns, because hidden ones such as Date are skipped when
            ' drawing and must not take up width.
            For j = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(j).Visible = True Then
                    nCols = nCols + 1
                End If
            Next
            'for column width
            hText = e.MarginBounds.Right - e.MarginBounds.Left
            ' Each visible column gets an equal share of the printable width, stored as an
            ' Integer. For example, 1000 units over 3 columns gives 333, leaving a small unused
            ' strip at the right.
            hText = hText / nCols
            Dim sf As New System.Drawing.StringFormat
            ' Headers that do not fit their cell are cut with an ellipsis.
            sf.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
            For i = 0 To dgv1.Columns.Count - 1
                If dgv1.Columns(i).Visible = True Then
                    'Define the boundaries for the text.
                    Dim r1 As New System.Drawing.RectangleF(xPos, yPos, hText, lineHeight1)
                    e.Graphics.DrawString _
                                 (dgv1.Columns(i).HeaderText.ToString, pFont12, _
                                 System.Drawing.Brushes.Black, r1, sf)
                    xPos = xPos + hText
                End If
            Next
            yPos += lineHeight2
            xPos = e.MarginBounds.Left

            ' Each row uses two lineHeight1 steps, and 25 units at the bottom are kept for the
            ' footer. For example, bottom 1000, yPos 200 and lineHeight1 11 give 775 / 22 = 35.2,
            ' stored as 35 rows.
            Dim nRowPerPage As Integer = (((e.MarginBounds.Bottom - 25) - yPos) / (lineHeight1 + lineHeight1))
            Dim k As Integer
            k = 0
            Do While k < nRowPerPage
                ' Stops early on the last page once every row has been printed.
                If lp = dgv1.Rows.Count Then
                    Exit Do
                End If

                For i = 0 To dgv1.Columns.Count - 1
                    If dgv1.Columns(i).Visible = True Then
                        'Define the boundaries for the text.
                        Dim r1 As New System.Drawing.RectangleF(xPos, yPos, hText, lineHeight1)

                        ' Text in the collection's last column is not trimmed, so it can run past
                        ' its cell at the right. All other columns end with an ellipsis.
                        If i < dgv1.Columns.Count - 1 Then
                            sf.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                        Else
                            sf.Trimming = System.Drawing.StringTrimming.None
                        End If
                        'alter text alignment and style
                        If dgv1.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgv1.Rows(lp).Cells(i).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgv1.Rows(lp).Cells(i).FormattedValue.ToString).ToShortDateString, pFont12, System.Drawing.Brushes.Black, r1, sf)

                        Else
                            e.Graphics.DrawString(dgv1.Rows(lp).Cells(i).FormattedValue.ToString, pFont12, System.Drawing.Brushes.Black, r1, sf)

                        End If
                        xPos = xPos + r1.Width

                    End If
                Next
                yPos += lineHeight1
                yPos += lineHeight1
                xPos = e.MarginBounds.Left

                k = k + 1
                lp = lp + 1
            Loop
            ' HasMorePages makes PrintDocument raise PrintPage again, and that call continues at
            ' the current lp.
            If lp < dgv1.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' The footer rule sits 15 units above the margin bottom. The page number goes at the
            ' right and the print date and user at the left, both drawn at the margin bottom
            ' itself.
            Dim p3 As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim p4 As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p3, p4)
            pc = pc + 1
            e.Graphics.DrawString("Page: " & pc.ToString, pFont12, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, pFont12, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' The StringFormat and fonts created for this page are disposed at the end of each
            ' call.
            sf.Dispose()
            pFont.Dispose()
            pFontCourier.Dispose()
            pFont12.Dispose()

        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Styles the grid for row selection: whole-row selection, no adding or deleting rows through
    ''' the grid, alternating row colours and fill-width columns. AutoGenerateColumns must stay
    ''' True, because loadPage addresses columns by the names in the returned data, such as
    ''' TotalValue and QuotationID.
    ''' </summary>
    Private Sub gridStyle()
        With Me.dgv1
            ' Cells enter edit mode on focus. loadPage then makes QuotationID read-only per tab,
            ' while the other columns stay editable.
            .EditMode = Windows.Forms.DataGridViewEditMode.EditOnEnter
            .SelectionMode = Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black

            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = Windows.Forms.BorderStyle.None
            .ForeColor = System.Drawing.Color.Black

            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue

            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = False

            'header styles
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
        End With
    End Sub
    ''' <summary>
    ''' Reloads the current tab for the new date. The lf check stops this while the picker is set up
    ''' before Page_Loaded.
    ''' </summary>
    Private Sub wfdateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles wfdateTimePicker.ValueChanged
        If lf = 0 Then
            Exit Sub
        End If
        Dim tbSel As TabItem = TabControl1.SelectedItem
        loadPage(tbSel.Name.ToString)

    End Sub

    ''' <summary>
    ''' Moves the picker one day back. The resulting ValueChanged event does the reload.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(-1)
    End Sub

    ''' <summary>
    ''' Moves the picker one day forward. As with the previous button, the reload comes from
    ''' ValueChanged.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(1)
    End Sub

    ''' <summary>
    ''' Switches between day and month ranges by reloading. Marking the click handled stops it
    ''' routing further up.
    ''' </summary>
    Private Sub ChkMonth_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If
        Dim tbSel As TabItem = TabControl1.SelectedItem
        loadPage(tbSel.Name.ToString)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Reloads for the newly selected tab, relying on loadPage's own lf check for calls before
    ''' Page_Loaded. Marking the event handled stops it bubbling to ancestors.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim tbSel As TabItem = TabControl1.SelectedItem
        loadPage(tbSel.Name.ToString)
        e.Handled = True

    End Sub
    ''' <summary>
    ''' Central refresh: sets the caption to Status and returns if the page is not loaded yet.
    ''' Otherwise it builds the date range, fetches rows for the tab name, adjusts columns and
    ''' buttons, and rewrites the caption. A tab name matching no branch leaves the grid's previous
    ''' data in place but still updates the caption.
    ''' </summary>
    Private Sub loadPage(ByVal tabName As String)
        txtCaptionText.Text = "Status"
        If lf = 0 Then
            Exit Sub
        End If
        Dim FromDate As Date
        Dim sReportName As String
        Dim tillDate As Date
        Dim TotalValue As Decimal
        Dim storeID As Integer
        Dim daysOfInterest As Integer
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' The delete and rename buttons are hidden first, and only the customer tab branch
            ' shows them again.
            btnDeleteQuote.Visibility = Windows.Visibility.Collapsed
            btnUpdateQuoteName.Visibility = Windows.Visibility.Collapsed
            ' update end of current day
            If Not ChkMonth.IsChecked = True Then
                ' Day mode covers the picked date from 00:00:00 to 23:59:59.
                FromDate = New Date(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 0, 0, 0)
                tillDate = New Date(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, wfdateTimePicker.Value.Day, 23, 59, 59)
            Else
                FromDate = New Date(wfdateTimePicker.Value.Year, wfdateTimePicker.Value.Month, 1, 0, 0, 0)
                'get last day of the selected month
                storeID = wfdateTimePicker.Value.Year
                daysOfInterest = wfdateTimePicker.Value.Month
                Dim nDay As Integer = DateTime.DaysInMonth(storeID, daysOfInterest)
                tillDate = New Date(storeID, daysOfInterest, nDay, 23, 59, 59)
            End If
            TotalValue = 0
            sReportName = ""
            If tabName = "TabPageNewQuotations" Then
                btnModifyQuote.Visibility = System.Windows.Visibility.Visible
                btnPDFOpen.Visibility = Windows.Visibility.Hidden
                Dim buildBSE As IorderEntry
                ' A new proxy to the remote order entry interface is obtained on each load, and no
                ' connection is kept between calls.
                buildBSE = CType(Activator.GetObject(GetType(IorderEntry), locationURI), IorderEntry)

                Dim Params As New dtDSParameters
                Params.Date1 = FromDate
                Params.Date2 = tillDate

                ' The arguments 1, 2, 0 select this tab's list, while the customer tab passes 1,
                ' 1, 0 to the same method.
                dgv1.DataSource = buildBSE.load_quote_index(Params, 1, 2, 0, My.Settings.UserID, m_UserS) 'load quotations
                ' These column names must exist in the returned table. Otherwise an exception ends
                ' the load, and the error is logged.
                dgv1.Columns("Date").Visible = False
                dgv1.Columns("LastContacted").DefaultCellStyle.Format = "d"
                dgv1.Columns("TotalValue").DefaultCellStyle.Format = "N2"
                dgv1.Columns("QuotationID").ReadOnly = True

                Dim i As Integer
                ' Sums TotalValue over all rows, e.g. 100.00 and 250.50 give 350.50, shown with
                ' two decimals after the currency symbol.
                For i = 0 To dgv1.Rows.Count - 1 'loop through each document and show total
                    TotalValue = TotalValue + dgv1.Rows(i).Cells("TotalValue").Value
                Next
                sReportName = "   Total Value:  " & My.Settings.CurrencySymbol & " " & TotalValue.ToString("N2")
            ElseIf tabName = "TabPageCurrentCustomer" Then
                btnModifyQuote.Visibility = System.Windows.Visibility.Collapsed
                btnPDFOpen.Visibility = Windows.Visibility.Collapsed
                btnDeleteQuote.Visibility = Windows.Visibility.Visible
                btnUpdateQuoteName.Visibility = Windows.Visibility.Visible
                Dim buildBSE As IorderEntry
                buildBSE = CType(Activator.GetObject(GetType(IorderEntry), locationURI), IorderEntry)

                Dim Params As New dtDSParameters
                Params.Date1 = FromDate
                Params.Date2 = tillDate

                dgv1.DataSource = buildBSE.load_quote_index(Params, 1, 1, 0, My.Settings.UserID, m_UserS) 'load customer quotations

                dgv1.Columns("AccountID").Visible = False
                dgv1.Columns("CurrencySymbol").Visible = False
                dgv1.Columns("ConversionRate").Visible = False
                dgv1.Columns("Date").Visible = False
                dgv1.Columns("TotalValue").DefaultCellStyle.Format = "N2"
                dgv1.Columns("QuotationID").ReadOnly = True

                Dim i As Integer 'covert Foreign value to local value 
                For i = 0 To dgv1.Rows.Count - 1 'loop through each document and show total
                    ' Each row is divided by its own ConversionRate before summing, e.g. 200 at
                    ' rate 2 adds 100. The ConversionRate column is hidden but still supplies the
                    ' value used here.
                    TotalValue = TotalValue + (dgv1.Rows(i).Cells("TotalValue").Value / dgv1.Rows(i).Cells("ConversionRate").Value)

                Next
                sReportName = "   Total Value:  " & My.Settings.CurrencySymbol & " " & TotalValue.ToString("N2")
            ElseIf tabName = "TabPageDocuments" Then
                btnModifyQuote.Visibility = System.Windows.Visibility.Collapsed
                btnPDFOpen.Visibility = Windows.Visibility.Visible
                Dim dtBSE As IBse
                dtBSE = CType(Activator.GetObject(GetType(IBse), locationURI), IBse)
                Dim dt As New glExtTransactionsdata
                dt.fromDate = FromDate
                dt.tillDate = tillDate
                dt.intEntity2 = 4 'get quotations
                ' This tab uses the general service interface with its own parameter object. No
                ' total is computed, so sReportName stays empty and the caption shows only the
                ' item count.
                dgv1.DataSource = dtBSE.loadDocsSent(dt, My.Settings.UserID, m_UserS)
            End If

            ' Day mode shows the long date and month mode the month name and year, each followed
            ' by the row count and any total.
            If ChkMonth.IsChecked = False Then
                txtCaptionText.Text = wfdateTimePicker.Value.ToLongDateString & "   Total Items: " & dgv1.Rows.Count.ToString + sReportName

            Else
                txtCaptionText.Text = SharedFunctions.glPeriods.returnMonthName(wfdateTimePicker.Value.Month) & " " & _
                    wfdateTimePicker.Value.Year.ToString & "   Total Items: " & dgv1.Rows.Count.ToString + sReportName
            End If

        Catch ex As Exception
            ' The logged message names the tab header. The cursor reset after the Try runs whether
            ' or not the load failed.
            Dim stabP As System.Windows.Controls.TabItem = TabControl1.SelectedItem
            Dim strSource As String = Me.Title & " , Error  - unable to load  " + stabP.Header
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub
    ''' <summary>
    ''' Opens the selected row's document from its FilePath and DocumentName. The folder is checked
    ''' first, so a missing directory gives a message instead of a failed start.
    ''' </summary>
    Private Sub btnPDFOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        If My.Computer.FileSystem.DirectoryExists(dgv1.SelectedRows(0).Cells("FilePath").Value) = False Then
            System.Windows.Forms.MessageBox.Show("File path invalid", "File Open", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' Disposing the Process object only releases its handle; the started program keeps
            ' running.
            Using Proc As New System.Diagnostics.Process
            Dim StartInfo As System.Diagnostics.ProcessStartInfo
            StartInfo = New System.Diagnostics.ProcessStartInfo(dgv1.SelectedRows(0).Cells("FilePath").Value + "\" + dgv1.SelectedRows(0).Cells("DocumentName").Value)
            Proc.StartInfo = StartInfo
            Proc.Start()
            End Using
        Catch ex As Exception
            Dim strSource As String = Me.Title & ",  Error - unable to open file "
            ' Errors here are shown to the user in a message box rather than logged.
            System.Windows.Forms.MessageBox.Show("Error - unable to open file" + ex.Message.ToString, "File Open", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
        End Try

    End Sub
    ''' <summary>
    ''' Edits the selected quote in a modal dialog, passing the same user value and the QuotationID.
    ''' The tab is reloaded only when the dialog returns True.
    ''' </summary>
    Private Sub btnModifyQuote_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgv1.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        Dim frm As New soe_quo_nc_edit_win_dlg()
        frm.UserS = m_UserS
        frm.QuotationID = CInt(dgv1.SelectedRows(0).Cells("QuotationID").Value)
        frm.ShowDialog()
        Dim tbSel As TabItem
        If frm.DialogResult = True Then
            tbSel = TabControl1.SelectedItem
            loadPage(tbSel.Name.ToString)

        End If

    End Sub
    ''' <summary>
    ''' Lets the user change the selected quote's name and status. It sends the new name and status
    ''' ID with mode 1, then copies the new values into the grid row without reloading.
    ''' </summary>
    Private Sub btnUpdateQuoteName_Click(sender As System.Object, e As System.EventArgs)
        If dgv1.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim Dia As Windows.Forms.DialogResult
            Dim buildSE As IorderEntry
            buildSE = CType(Activator.GetObject(GetType(IorderEntry), locationURI), IorderEntry)
            Dim newIndex As Integer = 0
            Using frmL As New frmMasNewQuoStatusUpdateDLG() 'change status
            frmL.cmbQuotationStatus.Text = dgv1.SelectedRows(0).Cells("Status").Value
            frmL.txtQuoName.Text = dgv1.SelectedRows(0).Cells("QuotationName").Value
            frmL.ShowDialog()
            Dia = frmL.DialogResult
            If Dia = Windows.Forms.DialogResult.OK Then
                ' A Cancel flag set by the dialog skips the update even after OK. Exit Try still
                ' reaches the cursor reset below, and Using disposes the dialog.
                If frmL.Cancel Then
                    Exit Try
                End If
                newIndex = frmL.NewStatusID
                buildSE.updateQuoteName(CInt(dgv1.SelectedRows(0).Cells("QuotationID").Value), frmL.txtQuoName.Text, _
                                        newIndex, 1, My.Settings.UserID, m_UserS)
                ' The grid row is updated locally so the change shows without another query.
                dgv1.SelectedRows(0).Cells("QuotationName").Value = frmL.txtQuoName.Text
                dgv1.SelectedRows(0).Cells("Status").Value = frmL.cmbQuotationStatus.Text

            End If
            End Using
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to update Quotation Reference "
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Asks for confirmation, then calls updateQuoteName for the selected quote with an empty name,
    ''' status 0 and mode 99. It then removes the row and reloads the current tab.
    ''' </summary>
    Private Sub btnDeleteQuote_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim result As String
        If dgv1.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        result = System.Windows.Forms.MessageBox.Show("Delete Quote?", Me.Title, System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question)
        If result = MessageBoxResult.OK Then
            Try
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Dim buildBSE As IorderEntry
                buildBSE = CType(Activator.GetObject(GetType(IorderEntry), locationURI), IorderEntry)
                buildBSE.updateQuoteName(CInt(dgv1.SelectedRows(0).Cells("QuotationID").Value), "", 0, 99, My.Settings.UserID, m_UserS)
                ' Removing the row updates the view at once, and the loadPage that follows
                ' replaces the data from the service.
                dgv1.Rows.RemoveAt(dgv1.SelectedRows(0).Index)
                Dim tbSel As TabItem = TabControl1.SelectedItem
                loadPage(tbSel.Name.ToString)
            Catch ex As Exception
                Dim strSource As String = Title + " , Error  - unable to delete quote "
                ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
            End Try
        Else
            Exit Sub
        End If
    End Sub
End Class
