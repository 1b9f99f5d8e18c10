' Shows a sales journal page: the invoices for a date range come from a remote service, fill a
' grid, and have their totals summed into a caption, from where they can be printed, exported to
' Excel, opened line by line, or posted to the general ledger. On load the page styles the grid,
' then fills the period combo, then opens the selection gate and loads the journal for the first
' period. The range in fromDate and tillDate is shared by the period combo and the date dialog,
' and usePeriodDate decides which of the two sets it on the next load. Printing keeps its row and
' page counters in fields, so each PrintPage call picks up where the last one stopped.
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Windows.Navigation
Imports SharedFunctions


Partial Public Class acc_sales_journal_page

    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Load gate that starts at 0, so cmbSelectedPeriod_SelectionChanged does nothing while
    ''' loadLedgerPeriods fills and selects the combo; Page_Loaded sets it to 1 only after the
    ''' periods are in place.
    ''' </summary>
    Private lf As Integer
    ''' <summary>
    ''' Period rows in the same order as the combo items, with a "This Day" row at index 0, so the
    ''' combo's SelectedIndex can be used directly as a row index here.
    ''' </summary>
    Private dtAccountPeriods As New DataTable
    ''' <summary>
    ''' Passed on to the journal service and to the invoice and posting dialogs; it is set only
    ''' through the write-only UserS property.
    ''' </summary>
    Private m_UserS As String
    ''' <summary>
    ''' Index of the next grid row to print; it is reset to 0 before each print job and kept across
    ''' PrintPage calls so that each page continues from the row the previous page stopped at.
    ''' </summary>
    Private lp As Integer
    ''' <summary>
    ''' Page number counter for the print footer, reset with lp and raised once for each page drawn.
    ''' </summary>
    Private pc As Integer
    ''' <summary>
    ''' Date range of the current query. While fromDate still holds its default value,
    ''' loadJournalDetails takes the range from the selected period and ignores the usePeriodDate
    ''' flag.
    ''' </summary>
    Dim fromDate As Date
    Dim tillDate As Date


    ''' <summary>
    ''' True after a period is picked in the combo, False after dates are chosen in the date dialog;
    ''' when it is False, loadJournalDetails keeps the dialog's dates instead of recomputing them.
    ''' </summary>
    Private usePeriodDate As Boolean
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property
    ''' <summary>
    ''' The order matters: the grid columns must exist before data is bound, and loadJournalDetails
    ''' reads dtAccountPeriods by combo index, so the periods are loaded first. lf is raised only
    ''' after the combo's own selection change has already been ignored.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim errmsg As String
        Try
            statBarSettings()
            setdgvJournal_Style()
            loadLedgerPeriods()
            lf = 1
            loadJournalDetails()
        Catch ex As System.Exception
            errmsg = Title & " , Error  - unable to load "
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, True)
        End Try
    End Sub

    Private Sub statBarSettings()
        Dim errmsg As String
        Try


        Catch ex As System.Exception
            errmsg = Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the admin dialog modally and ignores its result; the form is disposed once it closes.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim admDlg As New frmAdmin
        If admDlg.ShowDialog() = DialogResult.OK Then
        End If
        admDlg.Dispose()

    End Sub
    ''' <summary>
    ''' Returns to the previous page in the navigation history when there is one; otherwise it
    ''' navigates to the home page, so the page can always be left.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim nav As NavigationService = NavigationService.GetNavigationService(Me)
                nav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Ends the whole application, not just this page.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()

    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dlg As New frmAbout
        dlg.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Navigates this page's frame to the manual URL from settings; a malformed URL or a navigation
    ''' failure is caught and reported through ErrorMsgWrite.
    ''' </summary>
    Private Sub getHelpFile()
        Dim errmsg As String
        Try
            Dim Nav As NavigationService = NavigationService.GetNavigationService(Me)
            Nav.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As System.Exception
            errmsg = Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, True)
        End Try
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim errmsg As String
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim nav As NavigationService = NavigationService.GetNavigationService(Me)
                nav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As System.Exception
            errmsg = Title & " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Checks for installed printers first, so the print dialog is never opened when there is no
    ''' printer to choose.
    ''' </summary>
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Title)
            Exit Sub
        Else
            stdprint()
        End If
    End Sub
    Private Sub stdprint()
        setdgvJournal_Print()
    End Sub

    ''' <summary>
    ''' The page handler is attached before the dialog opens, but lp and pc are reset only when the
    ''' user confirms with OK, so every confirmed job starts at row 0 and page 1.
    ''' </summary>
    Private Sub setdgvJournal_Print()
        Dim pd As New System.Drawing.Printing.PrintDocument
        pd.DefaultPageSettings.Landscape = True
        pd.DocumentName = Title
        AddHandler pd.PrintPage, AddressOf dgvJournal_Print
        Dim printDialog As New PrintDialog()
        printDialog.Document = pd
        Dim result As DialogResult = printDialog.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            pd.Print()
        End If

    End Sub
    ''' <summary>
    ''' Runs once for each printed page. It draws the account name, the title, the filter line, a
    ''' rule and the column headers, then as many double-spaced grid rows as fit, then a footer with
    ''' the page number, the print time and the user. The visible column count and the fonts are
    ''' rebuilt on every call.
    ''' </summary>
    Private Sub dgvJournal_Print(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Dim printFont As Font
        Dim c As Integer
        Dim colwidth As Integer
        Dim fHeader As Font
        Dim h, x, y As Single
        Dim i As Integer
        Dim rows As Integer
        Dim lineHeight As Single
        Dim lineHeightHead As Single
        Dim drawFormat As StringFormat
        Dim fLine As Font
        Dim sOutputText As String
        Dim newX As Single
        Dim p1, p2, p3, p4 As Point
        Dim TextRect As RectangleF
        Dim Pen As Pen
        Dim Brush As Brush
        Dim Padding As Single
        Dim TextFont As Font
        Dim TextHeight As Single
        Dim maxColumns = 0
        Dim errmsg As String


        Try
            fHeader = New Font("Times New Roman", 14, FontStyle.Bold)
            fLine = New Font("Arial", 10)
            printFont = New Font("Arial", 7)
            ' Drawing starts at the top-left corner of the margins; y moves down one header line
            ' height per step.
            x = e.MarginBounds.Left
            y = e.MarginBounds.Top
            lineHeight = printFont.GetHeight(e.Graphics)
            lineHeightHead = fLine.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, fHeader, Brushes.Black, x, y)
            y += (lineHeightHead)
            y += (lineHeightHead)
            e.Graphics.DrawString(Title, fLine, Brushes.Black, x, y)
            y += (lineHeightHead)
            y += (lineHeightHead)
            ' The filter line repeats the on-screen caption, which holds the date range and the
            ' totals from setTotals.
            e.Graphics.DrawString("filter: " & Me.txtCaptionText.Text, printFont, Brushes.Black, x, y)
            y += (lineHeightHead)
            p1 = New Point(e.MarginBounds.Left, y)
            p2 = New Point(e.MarginBounds.Right, y)
            e.Graphics.DrawLine(Pens.Black, p1, p2)
            y += lineHeight
            ' All visible columns share the printable width equally. With the columns defined in
            ' setdgvJournal_Style, AccountID and ConversionRate are hidden, which leaves 10
            ' visible columns.
            For c = 0 To dgvJournal.Columns.Count - 1
                If dgvJournal.Columns(c).Visible = True Then
                    maxColumns += 1
                End If
            Next
            colwidth = e.MarginBounds.Right - e.MarginBounds.Left
            ' colwidth is an Integer, so the quotient is rounded. For example, a margin width of
            ' 900 split over 10 columns gives 90 units each.
            colwidth = colwidth / maxColumns
            drawFormat = New StringFormat()
            drawFormat.Trimming = StringTrimming.EllipsisCharacter  '  EllipsisCharacter = 2
            For c = 0 To dgvJournal.Columns.Count - 1
                If dgvJournal.Columns(c).Visible = True Then
                    TextRect = New RectangleF(x, y, colwidth, lineHeight)
                    e.Graphics.DrawString(dgvJournal.Columns(c).HeaderText.ToString, printFont, Brushes.Black, TextRect, drawFormat)
                    x += colwidth
                End If
            Next
            y += lineHeightHead
            x = e.MarginBounds.Left
            ' Each row takes two line heights, and 25 units are kept free above the bottom margin.
            ' For example, 600 units of free space with a line height of 12 gives 600 / 24 = 25
            ' rows on this page.
            rows = (e.MarginBounds.Bottom - 25 - y) / (lineHeight + lineHeight)
            i = 0
            Do While i < rows
                ' lp reaching the row count means every row has been drawn, possibly part way down
                ' this page.
                If lp = dgvJournal.Rows.Count Then Exit Do
                For c = 0 To dgvJournal.Columns.Count - 1
                    If dgvJournal.Columns(c).Visible = True Then
                        TextRect = New RectangleF(x, y, colwidth, lineHeight)
                        ' Only the grid's last column, index Count - 1, is drawn without trimming;
                        ' the others end in an ellipsis when the text does not fit.
                        If c < dgvJournal.Columns.Count - 1 Then
                            drawFormat.Trimming = StringTrimming.EllipsisCharacter  '  EllipsisCharacter = 2
                        Else
                            drawFormat.Trimming = StringTrimming.None
                        End If
                        ' Cells whose value type is DateTime and whose formatted text is not empty
                        ' are parsed again and printed in short date form; empty date cells fall
                        ' through to the plain text branch.
                        If dgvJournal.Rows(lp).Cells(c).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvJournal.Rows(lp).Cells(c).FormattedValue) <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgvJournal.Rows(lp).Cells(c).FormattedValue.ToString).ToShortDateString, printFont, Brushes.Black, TextRect, drawFormat)
                        Else
                            e.Graphics.DrawString(dgvJournal.Rows(lp).Cells(c).FormattedValue.ToString, printFont, Brushes.Black, TextRect, drawFormat)
                        End If
                        ' Moves right by one column width, the same width used for the headers, so
                        ' the values line up under their headers.
                        x += TextRect.Width   'BoundsWidth
                    End If
                Next
                y += lineHeight
                y += lineHeight
                x = e.MarginBounds.Left
                i += 1
                lp += 1
            Loop
            ' Setting HasMorePages to True makes the PrintDocument raise PrintPage again, and the
            ' next call resumes from lp.
            If lp < dgvJournal.Rows.Count Then 'have moved e.graphics to new page, need to print remaind
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' The footer rule sits 15 units above the bottom margin; the page number and the print
            ' date are drawn starting at the bottom margin line.
            p3 = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            p4 = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, p3, p4)
            pc = pc + 1
            e.Graphics.DrawString("Page: " & pc.ToString, printFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, printFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)

        Catch ex As System.Exception
            errmsg = Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, True)
        Finally
            If fHeader IsNot Nothing Then fHeader.Dispose()
            If fLine IsNot Nothing Then fLine.Dispose()
            If printFont IsNot Nothing Then printFont.Dispose()
            If drawFormat IsNot Nothing Then drawFormat.Dispose()
        End Try

    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        stdexcel()
    End Sub
    ''' <summary>
    ''' Hands the grid's bound data source, the table returned by the service, to the Excel export
    ''' helper.
    ''' </summary>
    Private Sub stdexcel()
        Dim ep As New pmsPrintFunctions.ExcelPrintData
        ep.CopyToExcel(dgvJournal.DataSource, "")

    End Sub
    ''' <summary>
    ''' Builds the period list from the accounting year start in settings and works on a copy of the
    ''' returned table before inserting a "This Day" row at the top, whose start is the current
    ''' time. The combo items are taken from the PeriodEnd column in row order, so item i is row i.
    ''' </summary>
    Private Sub loadLedgerPeriods()
        Dim i As Integer
        Dim row As DataRow
        Dim errmsg As String
        Try
            dtAccountPeriods.Clear()
            dtAccountPeriods = glPeriods.GLperiods(CDate(My.Settings.AccYrStart)).Copy
            row = dtAccountPeriods.NewRow
            row("PeriodEnd") = "This Day"
            row("PeriodStart") = Now
            dtAccountPeriods.Rows.InsertAt(row, 0)
            dtAccountPeriods.AcceptChanges()
            Me.cmbSelectedPeriod.Items.Clear()
            For i = 0 To dtAccountPeriods.Rows.Count - 1
                Me.cmbSelectedPeriod.Items.Add(dtAccountPeriods.Rows(i)("PeriodEnd"))
            Next
            If cmbSelectedPeriod.Items.Count > 0 Then
                ' Selecting the first item, "This Day", raises SelectionChanged; on first load lf
                ' is still 0, so no journal load runs from here.
                Me.cmbSelectedPeriod.SelectedIndex = 0
            End If
        Catch ex As Exception
            errmsg = Title & ", Error - unable to load periods.  "
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Sets up fixed, read-only columns; AutoGenerateColumns is off, so only fields named by
    ''' DataPropertyName are shown. The column Names are used by setTotals, loadInvoiceDetails, the
    ''' posting check and the double-click handler, and the hidden AccountID and ConversionRate
    ''' columns exist only to carry data for those. In Fill mode, the FillWeight values set each
    ''' column's share of the width.
    ''' </summary>
    Private Sub setdgvJournal_Style()
        With dgvJournal
            .EditMode = DataGridViewEditMode.EditOnEnter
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
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True

            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver
            Dim colDate As New DataGridViewTextBoxColumn
            colDate.DataPropertyName = "Date"
            colDate.Name = "Date"
            colDate.HeaderText = "Date"
            colDate.DefaultCellStyle.Format = "d"
            colDate.FillWeight = 75
            .Columns.Add(colDate)
            Dim colAccountID As New DataGridViewTextBoxColumn
            colAccountID.DataPropertyName = "AccountID"
            colAccountID.Name = "AccountID"
            colAccountID.Visible = False
            .Columns.Add(colAccountID)
            Dim colAccountName As New DataGridViewTextBoxColumn
            colAccountName.DataPropertyName = "AccountName"
            colAccountName.Name = "AccountName"
            colAccountName.HeaderText = "Account"
            colAccountName.FillWeight = 125
            .Columns.Add(colAccountName)
            Dim colInvoiceNo As New DataGridViewTextBoxColumn
            colInvoiceNo.DataPropertyName = "InvoiceNo"
            colInvoiceNo.Name = "InvoiceNo"
            colInvoiceNo.HeaderText = "InvoiceNo"
            colInvoiceNo.FillWeight = 80
            .Columns.Add(colInvoiceNo)
            Dim colJournalNo As New DataGridViewTextBoxColumn
            colJournalNo.DataPropertyName = "JournalNo"
            colJournalNo.Name = "JournalNo"
            colJournalNo.HeaderText = "Journal"
            colJournalNo.FillWeight = 55
            .Columns.Add(colJournalNo)
            Dim colNet As New DataGridViewTextBoxColumn
            colNet.DataPropertyName = "Net"
            colNet.Name = "Net"
            colNet.HeaderText = "Net"
            colNet.FillWeight = 75
            .Columns.Add(colNet)
            Dim colTax As New DataGridViewTextBoxColumn
            colTax.DataPropertyName = "Tax"
            colTax.Name = "Tax"
            colTax.HeaderText = "Tax"
            colTax.FillWeight = 75
            .Columns.Add(colTax)
            Dim colShipping As New DataGridViewTextBoxColumn
            colShipping.DataPropertyName = "Shipping"
            colShipping.Name = "Shipping"
            colShipping.HeaderText = "Shipping"
            colShipping.FillWeight = 70
            .Columns.Add(colShipping)
            Dim colGross As New DataGridViewTextBoxColumn
            colGross.DataPropertyName = "Gross"
            colGross.Name = "Gross"
            colGross.HeaderText = "Gross"
            colGross.FillWeight = 80
            .Columns.Add(colGross)
            Dim colRemaining As New DataGridViewTextBoxColumn
            colRemaining.DataPropertyName = "Remaining"
            colRemaining.Name = "Remaining"
            colRemaining.HeaderText = "Remaining"
            colRemaining.FillWeight = 75
            .Columns.Add(colRemaining)
            Dim colPosted As New DataGridViewCheckBoxColumn
            colPosted.DataPropertyName = "Posted"
            colPosted.Name = "Posted"
            colPosted.HeaderText = "Posted"
            colPosted.FillWeight = 50
            .Columns.Add(colPosted)
            Dim colConversionRate As New DataGridViewTextBoxColumn
            colConversionRate.DataPropertyName = "ConversionRate"
            colConversionRate.Name = "ConversionRate"
            colConversionRate.HeaderText = "Rate"
            colConversionRate.Visible = False
            .Columns.Add(colConversionRate)

        End With
    End Sub
    ''' <summary>
    ''' Ignored until the page has finished loading. Afterwards, choosing a period replaces any
    ''' custom dates from the date dialog.
    ''' </summary>
    Private Sub cmbSelectedPeriod_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        usePeriodDate = True
        loadJournalDetails()
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Loads the sales invoices of the chosen period, or of the dates picked with Select Dates,
    ''' and shows the range with the totals.
    ''' </summary>
    Private Sub loadJournalDetails()
        Dim errmsg As String
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' The range is taken from the period row at the combo index. periodEnd gets True only
            ' for index 0, the "This Day" row, whose start is the current time with its time part
            ' removed by .Date.
            If usePeriodDate = True Or fromDate = Nothing Then
                fromDate = CDate(dtAccountPeriods.Rows(cmbSelectedPeriod.SelectedIndex).Item("PeriodStart")).Date
                tillDate = glPeriods.periodEnd(fromDate, cmbSelectedPeriod.SelectedIndex = 0)
            End If
            ' Activator.GetObject only creates a remoting proxy for the endpoint; the server is
            ' first contacted by the Invoices call below.
            Dim sj As rem_gen.Isj = CType(Activator.GetObject(GetType(rem_gen.Isj), locationURI), rem_gen.Isj)
            Dim sAd As New rem_gen.glExtTransactionsdata
            sAd.fromDate = fromDate
            sAd.tillDate = tillDate
            ' The returned table becomes the grid source, and each predefined column picks its
            ' field by DataPropertyName.
            dgvJournal.DataSource = sj.Invoices(sAd, My.Settings.UserID, m_UserS)
            ' setTotals reads the grid rows, so it must run after the new data source is bound.
            ' The same caption text is later printed as the filter line.
            txtCaptionText.Text = fromDate.ToShortDateString & " - " & tillDate.ToShortDateString & "    " & setTotals()
            journalCaptionText()
        Catch ex As Exception
            errmsg = Title & " , Error  - unable to load journal "
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' The pickers are pre-filled only when the current dates are not below their MinDate, because
    ''' setting a DateTimePicker value below MinDate throws. A confirmed, non-cancelled dialog
    ''' clears usePeriodDate so that loadJournalDetails keeps these dates.
    ''' </summary>
    Private Sub btnSelectNewDate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Using dlg As New frmbcjrFromToDLG
        If fromDate >= dlg.DateTimePicker1.MinDate Then dlg.DateTimePicker1.Value = fromDate
        If tillDate >= dlg.DateTimePicker2.MinDate Then dlg.DateTimePicker2.Value = tillDate
        dlg.ShowDialog()
        If dlg.DialogResult = DialogResult.OK Then
            If dlg.cancel = True Then Exit Sub
            usePeriodDate = False
            fromDate = dlg.fromDate
            tillDate = dlg.tillDate
            loadJournalDetails()

        End If
        End Using
    End Sub
    ''' <summary>
    ''' Sums the Net, Tax and Shipping cells of all grid rows into Decimals; the total is their sum,
    ''' and the Gross column is not used. For example, Net 100, Tax 20 and Shipping 5 give "Total
    ''' Invoices: 125.00". An empty grid gives 0.00 everywhere.
    ''' </summary>
    Private Function setTotals() As String
        Dim sNet As Decimal
        Dim sTax As Decimal
        Dim sShipping As Decimal

        For i = 0 To dgvJournal.Rows.Count - 1
            sNet = dgvJournal.Rows(i).Cells("Net").Value + sNet
            sTax = dgvJournal.Rows(i).Cells("Tax").Value + sTax
            sShipping = dgvJournal.Rows(i).Cells("Shipping").Value + sShipping
        Next
        Return "Total Invoices: " & My.Settings.CurrencySymbol & " " & (sNet + sTax + sShipping).ToString("N2") & "  Subtotals:   Net: " & My.Settings.CurrencySymbol & " " & sNet.ToString("N2") & "   Shipping: " & My.Settings.CurrencySymbol & " " & sShipping.ToString("N2") & "   Tax: " & My.Settings.CurrencySymbol & " " & sTax.ToString("N2")

    End Function

    ''' <summary>
    ''' Jumps to a 1-based row number typed by the user. The text must pass WholeNumber.valid, and a
    ''' number greater than the row count is ignored. Row n is index n - 1 and is scrolled to the
    ''' top before it is made current.
    ''' </summary>
    Private Sub btnGetRowJournal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If WholeNumber.valid(txtCurrentRowJournal.Text) = False Then Exit Sub
        Dim i As Integer
        i = txtCurrentRowJournal.Text
        If i <= dgvJournal.Rows.Count Then
            dgvJournal.FirstDisplayedScrollingRowIndex = i - 1
            dgvJournal.CurrentCell = dgvJournal.Rows(i - 1).Cells(0)
            journalCaptionText()
        End If

    End Sub
    Private Sub dgvJournal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvJournal.Click
        journalCaptionText()
    End Sub
    ''' <summary>
    ''' Moving the current cell also moves the selection, because the grid uses FullRowSelect;
    ''' journalCaptionText then reads the new selected row. Nothing happens on the first row.
    ''' </summary>
    Private Sub btnPreviousJournal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvJournal.SelectedRows.Count > 0 Then
            If dgvJournal.SelectedRows(0).Index > 0 Then
                dgvJournal.CurrentCell = dgvJournal.Rows(dgvJournal.CurrentCell.RowIndex - 1).Cells(0)
                journalCaptionText()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Mirrors the previous-row button and stops at the last row.
    ''' </summary>
    Private Sub btnNextJournal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvJournal.SelectedRows.Count > 0 Then
            If dgvJournal.SelectedRows(0).Index < dgvJournal.Rows.Count - 1 Then
                dgvJournal.CurrentCell = dgvJournal.Rows(dgvJournal.CurrentCell.RowIndex + 1).Cells(0)
                journalCaptionText()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shows the selected row as a 1-based position; with no selection, CurR stays -1 and the label
    ''' reads "Row 0 of N".
    ''' </summary>
    Private Sub journalCaptionText()
        Dim CurR As Integer
        CurR = -1
        If dgvJournal.SelectedRows.Count > 0 Then
            CurR = dgvJournal.SelectedRows(0).Index
        End If
        lblRowJournal.Text = "Row " & (CurR + 1).ToString & " of " & dgvJournal.Rows.Count.ToString
        txtCurrentRowJournal.Text = (CurR + 1).ToString
    End Sub
    ''' <summary>
    ''' Opens the invoice lines for the selected row in the sales ledger "SL", exactly as the
    ''' Invoice Details button does; without a selection it does nothing.
    ''' </summary>
    Private Sub dgTransactions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvJournal.DoubleClick
        Dim Ledger As String
        Dim InvoiceNo As String
        Dim AccountID As Integer
        Dim AccountName As String
        If dgvJournal.SelectedRows.Count = 0 Then Exit Sub
        AccountName = CType(dgvJournal.SelectedRows(0).Cells("AccountName").Value, String)
        InvoiceNo = CType(dgvJournal.SelectedRows(0).Cells("InvoiceNo").Value, String)
        AccountID = dgvJournal.SelectedRows(0).Cells("AccountID").Value
        Ledger = "SL"
        loadInvoiceDetails(InvoiceNo, AccountID, Ledger, AccountName)
    End Sub
    Private Sub btnInvoiceDetails_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim Ledger As String
        Dim InvoiceNo As String
        Dim AccountID As Integer
        Dim AccountName As String
        If dgvJournal.SelectedRows.Count = 0 Then Exit Sub
        AccountName = CType(dgvJournal.SelectedRows(0).Cells("AccountName").Value, String)
        InvoiceNo = CType(dgvJournal.SelectedRows(0).Cells("InvoiceNo").Value, String)
        AccountID = dgvJournal.SelectedRows(0).Cells("AccountID").Value
        Ledger = "SL"
        loadInvoiceDetails(InvoiceNo, AccountID, Ledger, AccountName)
    End Sub

    ''' <summary>
    ''' Fills and shows the invoice lines dialog for the currently selected row. Its result is
    ''' ignored, and the dialog is disposed afterwards.
    ''' </summary>
    Private Sub loadInvoiceDetails(ByVal InvoiceNo As String, ByVal AccountID As Integer, ByVal Ledger As String, ByVal AccountName As String)
        Dim errmsg As String
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim dlg As New frmInvoiceLinesDLG
        Dim viewOnly As Boolean
        dlg.InvoiceNo = InvoiceNo
        dlg.AccountID = AccountID
        dlg.UserID = My.Settings.UserID
        dlg.UserS = m_UserS

        ' Each amount is multiplied by the row's ConversionRate and rounded to 4 decimals. For
        ' example, Shipping 10 at rate 1.25 gives 12.5000.
        dlg.shipping = Decimal.Round(CDec(dgvJournal.SelectedRows(0).Cells("Shipping").Value * dgvJournal.SelectedRows(0).Cells("ConversionRate").Value), 4)
        dlg.tax = Decimal.Round(CDec(dgvJournal.SelectedRows(0).Cells("Tax").Value * dgvJournal.SelectedRows(0).Cells("ConversionRate").Value), 4)
        dlg.Remaining = Decimal.Round(CDec(dgvJournal.SelectedRows(0).Cells("Remaining").Value * dgvJournal.SelectedRows(0).Cells("ConversionRate").Value), 4)
        dlg.netValue = Decimal.Round(CDec(dgvJournal.SelectedRows(0).Cells("Net").Value * dgvJournal.SelectedRows(0).Cells("ConversionRate").Value), 4)

        dlg.Ledger = Ledger
        dlg.InvoiceDate = dgvJournal.SelectedRows(0).Cells("Date").Value
        dlg.Text = "Account:  " & AccountName & "      Invoice No " & InvoiceNo
        dlg.AccountName = AccountName
        dlg.ShowDialog()
        If dlg.DialogResult = DialogResult.OK Then

        End If
        dlg.Dispose()

    End Sub

    ''' <summary>
    ''' Posting is offered only when at least one row has Posted set to False; otherwise a message
    ''' is shown and nothing opens.
    ''' </summary>
    Private Sub btnTransferToGeneralLedger_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer
        Dim canPost As Boolean = False
        For i = 0 To dgvJournal.Rows.Count - 1
            If dgvJournal.Rows(i).Cells("Posted").Value = False Then
                canPost = True
            End If
        Next
        If canPost = False Then
            MessageBox.Show("No transactions to be posted in this period", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' The posting dialog receives the whole bound table, with ledger code "sj".
        Using dlg As New frmSIJglPostDLG
        dlg.Text = "Post to General Ledger"
        dlg.UserID = My.Settings.UserID
        dlg.Ledger = "sj"
        dlg.UserS = m_UserS
        dlg.dtTransactions = dgvJournal.DataSource
        ' The DialogResult is converted to Boolean, so any result other than None counts here; the
        ' dialog's cancel flag then decides whether the journal is reloaded to show the new posted
        ' state.
        If dlg.ShowDialog() Then
            If dlg.cancel = True Then Exit Sub
            loadJournalDetails()
        End If
        End Using
    End Sub


    Private Sub BackKey_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
    End Sub

    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As EventArgs)
        saveIndexes()
    End Sub
    Private Sub saveIndexes()

    End Sub
End Class
