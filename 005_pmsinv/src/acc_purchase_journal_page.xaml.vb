' A WPF page that lists purchase invoices for an accounting period or a chosen date range in a
' hosted Windows Forms DataGridView, fetching them from a .NET Remoting service. It can also print
' them page by page, export them to Excel, step between rows, open the lines of one invoice and
' post unposted rows to the general ledger. Page_Loaded builds the grid columns and the period
' list, then loads the data. After that, a period change or the Select Dates dialog sets fromDate,
' tillDate and usePeriodDate before loadJournalDetails runs again. Printing keeps its place across
' PrintPage callbacks in the fields lp and pc.
Imports pmsPrintFunctions
Imports SharedFunctions
Imports System.Windows.Input
Imports System.Windows.Navigation
Imports System.Data.SqlClient
Imports System.Windows.Threading
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms

Partial Public Class acc_purchase_journal_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Remoting endpoint built from the connection settings, with "/SrvMgr" as the object path;
    ''' loadJournalDetails passes it to Activator.GetObject to get the service proxy.
    ''' </summary>
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Stays 0 until Page_Loaded has filled the period combo, so the SelectionChanged raised while
    ''' loadLedgerPeriods sets the first index is ignored and only one initial load runs.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' Rows are kept in the same order as the items of cmbSelectedPeriod, because
    ''' loadJournalDetails finds a period's start by the combo's SelectedIndex; row 0 is the added
    ''' "This Day" entry.
    ''' </summary>
    Private dtAccountPeriods As New DataTable
    Dim m_UserS As String
    ''' <summary>
    ''' The value is passed to InvoiceTrns and to the invoice and posting dialogs, so it has to be
    ''' set before the page loads if the first query is to carry it.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' Index of the next grid row to print, carried from one PrintPage call to the next; pc below
    ''' is the running page number, and both are reset before each print job.
    ''' </summary>
    Private lp As Integer
    Private pc As Integer

    ''' <summary>
    ''' A Date left at its default equals Nothing, which loadJournalDetails treats as no range
    ''' chosen yet and fills from the selected period.
    ''' </summary>
    Private fromDate As Date
    Private tillDate As Date
    ''' <summary>
    ''' True after a period is picked, False after custom dates are confirmed; it decides whether
    ''' loadJournalDetails overwrites fromDate and tillDate from the period list.
    ''' </summary>
    Private usePeriodDate As Boolean
#Region "Page Control"
    ''' <summary>
    ''' The order matters: the grid columns must exist before data is bound because
    ''' AutoGenerateColumns is off, and the periods must be loaded before loadJournalDetails reads
    ''' dtAccountPeriods by the combo index. lf is set only after that, so the selection change
    ''' raised during loading does not start a second load.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            statBarSettings()
            setdgvJournal_Style()
            loadLedgerPeriods()
            lf = 1
            loadJournalDetails()
        Catch ex As Exception
            Dim msg As String = Title + " , Error  - unable to load "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    Private Sub statBarSettings()
        Try
        Catch ex As Exception
            Dim msg As String = Title + "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try

    End Sub

    Private Sub mnuConnect_Click(sender As Object, e As System.EventArgs)
        Dim connectDbOption As New frmAdmin
        Dim res As DialogResult = connectDbOption.ShowDialog

        If res = Windows.Forms.DialogResult.OK Then
        End If
        connectDbOption.Dispose()
    End Sub

    ''' <summary>
    ''' Returns to the previous page in the navigation history, or to HomePage.xaml when there is
    ''' none; btnOK_Click does the same.
    ''' </summary>
    Private Sub mnuClose_Click(sender As Object, e As System.EventArgs)
        Try

            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim objNavigate As NavigationService
                objNavigate = NavigationService.GetNavigationService(Me)
                objNavigate.Navigate(New Uri("HomePage.xaml", System.UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As System.EventArgs)
        'close the application
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(sender As Object, e As System.EventArgs)
        getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(sender As Object, e As System.EventArgs)
        Dim dlg As New frmAbout
        dlg.Show()
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Any exception, including a UriFormatException from a malformed manualURL setting, is caught
    ''' and reported through ErrorMsgWrite instead of reaching the page.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim objNavigate As NavigationService
            objNavigate = NavigationService.GetNavigationService(Me)
            objNavigate.Navigate(New Uri(My.Settings.manualURL), System.UriKind.Absolute, True)
        Catch ex As Exception
            Dim msg As String = Title + " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
#End Region

    Private Sub btnOK_Click(sender As Object, e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim objNavigate As NavigationService
                objNavigate = NavigationService.GetNavigationService(Me)
                objNavigate.Navigate(New Uri("HomePage.xaml", System.UriKind.Relative))
            End If

        Catch ex As Exception
            Dim msg As String = Title + " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try

    End Sub

#Region "Print"
    Private Sub btnPrintDatatable_Click(sender As Object, e As System.EventArgs)
        ' The check is done before any dialog opens, so with no printer the user only gets the
        ' message.
        If PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Title)
            Exit Sub
        End If
        stdprint()
    End Sub

    Private Sub stdprint()
        setdgvJournal_Print()
    End Sub
    ''' <summary>
    ''' Prints landscape, and dgvJournal_Print is called once per page for as long as it sets
    ''' HasMorePages. lp and pc are reset only when the user confirms the dialog, so every job
    ''' starts at row 0 and page 1 even after an earlier job.
    ''' </summary>
    Private Sub setdgvJournal_Print()
        Dim prndat As New PrintDocument
        prndat.DefaultPageSettings.Landscape = True
        prndat.DocumentName = Title
        AddHandler prndat.PrintPage, AddressOf dgvJournal_Print

        Dim dlg As New PrintDialog()
        dlg.Document = prndat
        Dim result As DialogResult = dlg.ShowDialog()

        If (result = System.Windows.Forms.DialogResult.OK) Then
            lp = 0
            pc = 0
            prndat.Print()
        End If
    End Sub
    ''' <summary>
    ''' Each call draws the account name, the title, the filter line, the column headers, as many
    ''' rows as fit starting at lp, and a footer. It then tells the PrintDocument whether another
    ''' page is needed.
    ''' </summary>
    Private Sub dgvJournal_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim fntGroup As New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim fntHead As New Font("Arial", 10)
            Dim fntDetails As New Font("Arial", 7)
            Dim startX As Single = e.MarginBounds.Left
            Dim startY As Single = e.MarginBounds.Top
            ' HeaderHeight comes from the 7-point details font and sizes both header and row
            ' cells, while LineHeight from the 10-point font spaces the title block.
            Dim HeaderHeight As Single = fntDetails.GetHeight(e.Graphics)
            Dim LineHeight As Single = fntHead.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, fntGroup, Brushes.Black, startX, startY)
            startY += LineHeight
            startY += LineHeight

            e.Graphics.DrawString(Title, fntHead, Brushes.Black, startX, startY)
            startY += LineHeight
            startY += LineHeight

            ' txtCaptionText holds the date range and totals written by loadJournalDetails, so the
            ' printed filter line matches what is on screen.
            e.Graphics.DrawString("filter: " + txtCaptionText.Text, fntDetails, Brushes.Black, startX, startY)

            startY += LineHeight

            Dim p1 As New Point(e.MarginBounds.Left, CInt(startY))
            Dim p2 As New Point(e.MarginBounds.Right, CInt(startY))
            e.Graphics.DrawLine(Pens.Black, p1, p2)

            startY += HeaderHeight
            ' Calculate Cell Width
            Dim j As Integer
            ' Only visible columns are printed. Of the twelve columns added in
            ' setdgvJournal_Style, AccountID and ConversionRate are hidden, which leaves ten.
            Dim vColCnt As Integer = 0
            For j = 0 To dgvJournal.Columns.Count - 1
                If dgvJournal.Columns(j).Visible = True Then
                    vColCnt = vColCnt + 1
                End If
            Next
            Dim cellWidth As Integer
            cellWidth = e.MarginBounds.Right - e.MarginBounds.Left
            ' The printable width is split evenly; for example, 900 units of margin width over ten
            ' visible columns gives 90 per cell. If no column were visible, the division would
            ' give infinity, CInt would throw, and the Catch would report it.
            cellWidth = CInt(cellWidth / vColCnt)

            Dim stringFormat As New StringFormat()
            stringFormat.Trimming = StringTrimming.EllipsisCharacter

            For j = 0 To dgvJournal.Columns.Count - 1
                If dgvJournal.Columns(j).Visible = True Then
                    Dim rect As New RectangleF(startX, startY, cellWidth, HeaderHeight)
                    e.Graphics.DrawString(dgvJournal.Columns(j).HeaderText.ToString(), fntDetails, Brushes.Black, rect, stringFormat)
                    startX += cellWidth
                End If

            Next


            'Do next rows - i.e. More Text
            startY += LineHeight
            startX = e.MarginBounds.Left

            Dim j2 As Integer

            ' Rows per page is the space left between the headers and the bottom margin less a
            ' 25-unit footer band, divided by a row pitch of two detail-font heights. For example,
            ' (700 - 25 - 150) / (2 × 11) = 23.9, which CInt rounds to 24.
            Dim lc As Single = CInt((e.MarginBounds.Bottom - 25 - startY) / (HeaderHeight + HeaderHeight))

            j2 = 0
            Do While j2 < lc

                ' Ends the page early once every row is printed; because lp is a field, the next
                ' page resumes at the first unprinted row.
                If lp = dgvJournal.Rows.Count Then Exit Do

                'Do each column of the grid on the current line
                For i As Integer = 0 To dgvJournal.Columns.Count - 1
                    If dgvJournal.Columns(i).Visible = True Then
                        Dim ColumnText As New RectangleF(startX, startY, cellWidth, HeaderHeight)
                        ' Every column but the last is cut with an ellipsis when too long; the
                        ' last is drawn without trimming.
                        If i < dgvJournal.Columns.Count - 1 Then
                            stringFormat.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            stringFormat.Trimming = StringTrimming.None
                        End If

                        ' Date cells are reparsed and shown as short dates; empty formatted values
                        ' skip the parse so a missing date prints as blank instead of throwing.
                        If dgvJournal.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvJournal.Rows(lp).Cells(i).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgvJournal.Rows(lp).Cells(i).FormattedValue.ToString()).ToShortDateString(), fntDetails, Brushes.Black, ColumnText, stringFormat)
                        Else
                            e.Graphics.DrawString(dgvJournal.Rows(lp).Cells(i).FormattedValue.ToString(), fntDetails, Brushes.Black, ColumnText, stringFormat)
                        End If
                        startX += ColumnText.Width
                    End If
                Next

                startY += HeaderHeight
                startY += HeaderHeight
                startX = e.MarginBounds.Left
                j2 += 1
                lp += 1
            Loop

            ' Setting HasMorePages to True makes the PrintDocument raise PrintPage again, and lp
            ' carries the position into that call.
            If lp < dgvJournal.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            Dim p3 As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim p4 As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, p3, p4)
            ' Incremented before drawing, so the first page reads "Page: 1".
            pc += 1
            e.Graphics.DrawString("Page: " + pc.ToString, fntDetails, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)

            ' The footer text is drawn at MarginBounds.Bottom, inside the bottom margin and below
            ' the rule drawn 15 units above it.
            e.Graphics.DrawString("Date Printed: " & Now() & "  Printed by: " + My.Settings.UserName, fntDetails, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' The fonts and format are created on each call, so they are disposed on each call
            ' too.
            stringFormat.Dispose()
            fntGroup.Dispose()
            fntHead.Dispose()
            fntDetails.Dispose()

        Catch ex As Exception
            Dim msg As String = Title + " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
#End Region
#Region "excel"
    Private Sub btnExcelDatatable_Click(sender As Object, e As System.EventArgs)
        stdexcel()
    End Sub
    ''' <summary>
    ''' Passes the grid's bound data, as returned by InvoiceTrns, rather than the grid's visible
    ''' columns.
    ''' </summary>
    Private Sub stdexcel()
        Dim fx As New pmsPrintFunctions.ExcelPrintData()
        fx.CopyToExcel(dgvJournal.DataSource, "")
    End Sub

#End Region

    ''' <summary>
    ''' Builds the period list from the account year start, puts a "This Day" row with PeriodStart
    ''' set to now at index 0, and fills the combo with the PeriodEnd values in the same order.
    ''' Setting SelectedIndex to 0 raises SelectionChanged, which is ignored while lf is still 0.
    ''' </summary>
    Private Sub loadLedgerPeriods()
        Try
            dtAccountPeriods.Clear()
            ' Copy lets the extra row be inserted without changing the table returned by
            ' GLperiods.
            dtAccountPeriods = glPeriods.GLperiods(My.Settings.AccYrStart).Copy

            Dim drNew As DataRow
            drNew = dtAccountPeriods.NewRow
            drNew.Item("PeriodEnd") = "This Day"
            drNew.Item("PeriodStart") = Now()
            dtAccountPeriods.Rows.InsertAt(drNew, 0)
            ' Marks the inserted row as unchanged so the table holds no pending edits.
            dtAccountPeriods.AcceptChanges()
            cmbSelectedPeriod.Items.Clear()
            For Each row As DataRow In dtAccountPeriods.Rows
                cmbSelectedPeriod.Items.Add(row("PeriodEnd"))
            Next
            If cmbSelectedPeriod.Items.Count > 0 Then
                cmbSelectedPeriod.SelectedIndex = 0
            End If
        Catch ex As Exception
            Dim msg As String = Title + ", Error - unable to load periods.  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Sets up a read-only, full-row-select grid. Its columns are bound by DataPropertyName to the
    ''' columns of the table returned by InvoiceTrns. The column Names are the keys that setTotals,
    ''' loadInvoiceDetails, the double-click handler and the posting check use in Cells(...).
    ''' FillWeight sets each column's share of the width.
    ''' </summary>
    Private Sub setdgvJournal_Style()
        With dgvJournal
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False

            .RowsDefaultCellStyle.BackColor = Color.White

            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = Color.Black

            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            ' With auto-generation off, only the columns defined below appear, whatever extra
            ' columns the returned table holds.
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            ' set column style
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            Dim dgvSoDate As New DataGridViewTextBoxColumn
            dgvSoDate.DataPropertyName = "Date"
            dgvSoDate.Name = "Date"
            dgvSoDate.HeaderText = "Date"
            dgvSoDate.DefaultCellStyle.Format = "d"
            dgvSoDate.FillWeight = 75
            .Columns.Add(dgvSoDate)

            Dim dgvAccountID As New DataGridViewTextBoxColumn
            dgvAccountID.DataPropertyName = "AccountID"
            dgvAccountID.Name = "AccountID"
            ' Hidden, but read when an invoice is opened; ConversionRate below is hidden for the
            ' same reason.
            dgvAccountID.Visible = False
            .Columns.Add(dgvAccountID)


            Dim dgvAccountName As New DataGridViewTextBoxColumn
            dgvAccountName.DataPropertyName = "AccountName"
            dgvAccountName.Name = "AccountName"
            dgvAccountName.HeaderText = "Account"
            dgvAccountName.FillWeight = 125
            .Columns.Add(dgvAccountName)


            Dim dgvSoInvoiceNo As New DataGridViewTextBoxColumn
            dgvSoInvoiceNo.DataPropertyName = "InvoiceNo"
            dgvSoInvoiceNo.Name = "InvoiceNo"
            dgvSoInvoiceNo.HeaderText = "InvoiceNo"
            dgvSoInvoiceNo.FillWeight = 80
            .Columns.Add(dgvSoInvoiceNo)

            Dim dgvJournalNo As New DataGridViewTextBoxColumn
            dgvJournalNo.DataPropertyName = "JournalNo"
            dgvJournalNo.Name = "JournalNo"
            dgvJournalNo.HeaderText = "Journal"
            dgvJournalNo.FillWeight = 55
            .Columns.Add(dgvJournalNo)

            Dim dgvSoAmount As New DataGridViewTextBoxColumn
            dgvSoAmount.DataPropertyName = "Net"
            dgvSoAmount.Name = "Net"
            dgvSoAmount.HeaderText = "Net"
            dgvSoAmount.FillWeight = 75
            .Columns.Add(dgvSoAmount)

            Dim dgvSoTax As New DataGridViewTextBoxColumn
            dgvSoTax.DataPropertyName = "Tax"
            dgvSoTax.Name = "Tax"
            dgvSoTax.HeaderText = "Tax"
            dgvSoTax.FillWeight = 75
            .Columns.Add(dgvSoTax)

            Dim dgvSoShipping As New DataGridViewTextBoxColumn
            dgvSoShipping.DataPropertyName = "Shipping"
            dgvSoShipping.Name = "Shipping"
            dgvSoShipping.HeaderText = "Shipping"
            dgvSoShipping.FillWeight = 70
            .Columns.Add(dgvSoShipping)

            Dim dgvSoInvoiceValue As New DataGridViewTextBoxColumn
            dgvSoInvoiceValue.DataPropertyName = "Gross"
            dgvSoInvoiceValue.Name = "Gross"
            dgvSoInvoiceValue.HeaderText = "Gross"
            dgvSoInvoiceValue.FillWeight = 80
            .Columns.Add(dgvSoInvoiceValue)

            Dim dgvRemaining As New DataGridViewTextBoxColumn
            dgvRemaining.DataPropertyName = "Remaining"
            dgvRemaining.Name = "Remaining"
            dgvRemaining.HeaderText = "Remaining"
            dgvRemaining.FillWeight = 75
            .Columns.Add(dgvRemaining)

            Dim dgvPosted As New DataGridViewCheckBoxColumn
            dgvPosted.DataPropertyName = "Posted"
            dgvPosted.Name = "Posted"
            dgvPosted.HeaderText = "Posted"
            dgvPosted.FillWeight = 50
            .Columns.Add(dgvPosted)

            Dim dgvConversionRate As New DataGridViewTextBoxColumn
            dgvConversionRate.DataPropertyName = "ConversionRate"
            dgvConversionRate.Name = "ConversionRate"
            dgvConversionRate.HeaderText = "Rate"
            dgvConversionRate.Visible = False
            .Columns.Add(dgvConversionRate)

        End With
    End Sub

    ''' <summary>
    ''' A period change switches back to period dates, so a custom range chosen earlier is replaced.
    ''' </summary>
    Private Sub cmbSelectedPeriod_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        usePeriodDate = True
        loadJournalDetails()
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Loads the purchase invoices of the chosen period, or of the dates picked with Select
    ''' Dates, and shows the range with the totals.
    ''' </summary>
    Private Sub loadJournalDetails()
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' Dates come from the period list when a period was picked or when no date is set yet.
            ' The second argument of periodEnd is True only for index 0, the "This Day" row.
            If usePeriodDate = True Or fromDate = Nothing Then
                fromDate = CDate(dtAccountPeriods.Rows(cmbSelectedPeriod.SelectedIndex).Item("PeriodStart")).Date
                tillDate = glPeriods.periodEnd(fromDate, cmbSelectedPeriod.SelectedIndex = 0)
            End If
            ' Activator.GetObject returns a proxy for the remote object at locationURI; the call
            ' to InvoiceTrns is what reaches the server.
            Dim pj As rem_gen.Ipj = CType(Activator.GetObject(GetType(rem_gen.Ipj), locationURI), rem_gen.Ipj)
            Dim sAd As New rem_gen.glExtTransactionsdata
            sAd.fromDate = fromDate
            sAd.tillDate = tillDate
            dgvJournal.DataSource = pj.InvoiceTrns(sAd, My.Settings.UserID, m_UserS)
            ' setTotals reads the grid rows, so it has to run after the new DataSource is bound.
            txtCaptionText.Text = fromDate.ToShortDateString + " - " + tillDate.ToShortDateString + "    " + setTotals()
            journalCaptionText()
        Catch ex As Exception
            Dim msg As String = Title + " , Error  - unable to load journal "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the date dialog on the current range; confirming it switches off period mode and
    ''' reloads with the chosen dates.
    ''' </summary>
    Private Sub btnSelectNewDate_Click(sender As Object, e As System.EventArgs)
        Dim dlg2 As New frmbcjrFromToDLG

        ' A picker's Value cannot be set below its MinDate without an ArgumentOutOfRangeException.
        ' An unset fromDate is the year-1 default, so that picker keeps its own value.
        If fromDate >= dlg2.DateTimePicker1.MinDate Then dlg2.DateTimePicker1.Value = fromDate
        If tillDate >= dlg2.DateTimePicker2.MinDate Then dlg2.DateTimePicker2.Value = tillDate
        dlg2.ShowDialog()

        If dlg2.DialogResult = Windows.Forms.DialogResult.OK Then

            ' The dialog's cancel flag is checked even after an OK result, and a cancel leaves the
            ' current range and data unchanged.
            If dlg2.cancel = True Then dlg2.Dispose() : Exit Sub
            usePeriodDate = False
            fromDate = dlg2.fromDate
            tillDate = dlg2.tillDate

            loadJournalDetails()
        End If
        dlg2.Dispose()
    End Sub
    ''' <summary>
    ''' Sums Net, Tax and Shipping over all grid rows; the total is their sum, not the Gross column.
    ''' For example, Net 100, Tax 20 and Shipping 5 give "Total Invoices: &lt;symbol&gt; 125.00",
    ''' followed by the three subtotals in N2 format.
    ''' </summary>
    Private Function setTotals() As String
        Dim Row As Integer
        Dim vnet, vship, vtax As Decimal
        For Row = 0 To dgvJournal.Rows.Count - 1
            vnet = dgvJournal.Rows(Row).Cells("Net").Value + vnet
            vtax = dgvJournal.Rows(Row).Cells("Tax").Value + vtax
            vship = dgvJournal.Rows(Row).Cells("Shipping").Value + vship

        Next
        Return "Total Invoices: " + My.Settings.CurrencySymbol + " " + (vnet + vtax + vship).ToString("N2") + "  Subtotals:   Net: " + My.Settings.CurrencySymbol + " " + vnet.ToString("N2") + "   Shipping: " + My.Settings.CurrencySymbol + " " + vship.ToString("N2") + "   Tax: " + My.Settings.CurrencySymbol + " " + vtax.ToString("N2")

    End Function

#Region "current row"
    Private Sub btnGetRowJournal_Click(sender As Object, e As System.EventArgs)
        If WholeNumber.valid(txtCurrentRowJournal.Text) Then
            ' The typed number is 1-based and is turned into a 0-based row index below; numbers
            ' above the row count are ignored.
            Dim vRowNumber As Integer = txtCurrentRowJournal.Text
            If vRowNumber <= dgvJournal.Rows.Count Then
                dgvJournal.FirstDisplayedScrollingRowIndex = vRowNumber - 1
                dgvJournal.CurrentCell = dgvJournal.Rows(vRowNumber - 1).Cells(0)
                journalCaptionText()
            End If
        End If
    End Sub
    Private Sub dgvJournal_Click(sender As Object, e As System.EventArgs) Handles dgvJournal.Click
        journalCaptionText()
    End Sub
    Private Sub btnPreviousJournal_Click(sender As Object, e As System.EventArgs)
        ' Moves up one row only when a row is selected and it is not the first;
        ' btnNextJournal_Click mirrors this at the last row.
        If dgvJournal.SelectedRows.Count > 0 AndAlso dgvJournal.SelectedRows(0).Index > 0 Then
            dgvJournal.CurrentCell = dgvJournal.Rows(dgvJournal.CurrentCell.RowIndex - 1).Cells(0)
            journalCaptionText()
        End If
    End Sub
    Private Sub btnNextJournal_Click(sender As Object, e As System.EventArgs)
        If dgvJournal.SelectedRows.Count > 0 AndAlso dgvJournal.SelectedRows(0).Index < dgvJournal.Rows.Count - 1 Then
            dgvJournal.CurrentCell = dgvJournal.Rows(dgvJournal.CurrentCell.RowIndex + 1).Cells(0)
            journalCaptionText()
        End If
    End Sub
    ''' <summary>
    ''' Shows the selected row as 1-based. With no selection vRow stays -1, so the label reads "Row
    ''' 0 of N". Index 4 of 20 rows shows "Row 5 of 20".
    ''' </summary>
    Private Sub journalCaptionText()
        Dim vRow As Integer = -1
        If dgvJournal.SelectedRows.Count > 0 Then
            vRow = dgvJournal.SelectedRows(0).Index
        End If
        lblRowJournal.Text = "Row " + (vRow + 1).ToString + " of " + dgvJournal.Rows.Count.ToString
        txtCurrentRowJournal.Text = (vRow + 1).ToString
    End Sub
#End Region


    ''' <summary>
    ''' Double-click and the Invoice Details button take the same path, opening the selected invoice
    ''' with the ledger code "PL".
    ''' </summary>
    Private Sub dgTransactions_DoubleClick(sender As Object, e As System.EventArgs) Handles dgvJournal.DoubleClick
        If dgvJournal.SelectedRows.Count = 0 Then Exit Sub

        Dim vInvoice, vAccount As String
        Dim vAccountID As Integer
        vAccount = dgvJournal.SelectedRows(0).Cells("AccountName").Value
        vInvoice = dgvJournal.SelectedRows(0).Cells("InvoiceNo").Value
        vAccountID = dgvJournal.SelectedRows(0).Cells("AccountID").Value

        Dim stype As String = "PL"
        loadInvoiceDetails(vInvoice, vAccountID, stype, vAccount)

    End Sub
    Private Sub btnInvoiceDetails_Click(sender As Object, e As System.Windows.RoutedEventArgs)

        If dgvJournal.SelectedRows.Count = 0 Then Exit Sub

        Dim vInvoice, vAccount As String
        Dim vAccountID As Integer
        vAccount = dgvJournal.SelectedRows(0).Cells("AccountName").Value
        vInvoice = dgvJournal.SelectedRows(0).Cells("InvoiceNo").Value
        vAccountID = dgvJournal.SelectedRows(0).Cells("AccountID").Value

        Dim stype As String = "PL"
        loadInvoiceDetails(vInvoice, vAccountID, stype, vAccount)

    End Sub
    ''' <summary>
    ''' Passes the selected row's amounts to the invoice-lines dialog, each multiplied by its
    ''' ConversionRate and rounded to four places. For example, Net 100 at rate 1.25 gives 125.0000.
    ''' The amounts are read from SelectedRows(0), so the selection must still be the row whose
    ''' invoice number was passed in.
    ''' </summary>
    Private Sub loadInvoiceDetails(ByVal InvoiceNo As String, ByVal AccountID As Integer, ByVal Ledger As String, ByVal AccountName As String)

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim InvoicesDlg As New frmInvoiceLinesDLG
        InvoicesDlg.InvoiceNo = InvoiceNo
        InvoicesDlg.AccountID = AccountID
        InvoicesDlg.UserID = My.Settings.UserID
        InvoicesDlg.UserS = m_UserS
        InvoicesDlg.shipping = Decimal.Round(dgvJournal.SelectedRows(0).Cells("Shipping").Value * dgvJournal.SelectedRows(0).Cells("ConversionRate").Value, 4)
        InvoicesDlg.tax = Decimal.Round(dgvJournal.SelectedRows(0).Cells("Tax").Value * dgvJournal.SelectedRows(0).Cells("ConversionRate").Value, 4)
        InvoicesDlg.Remaining = Decimal.Round(dgvJournal.SelectedRows(0).Cells("Remaining").Value * dgvJournal.SelectedRows(0).Cells("ConversionRate").Value, 4)
        InvoicesDlg.netValue = Decimal.Round(dgvJournal.SelectedRows(0).Cells("Net").Value * dgvJournal.SelectedRows(0).Cells("ConversionRate").Value, 4)
        InvoicesDlg.Ledger = Ledger
        InvoicesDlg.InvoiceDate = dgvJournal.SelectedRows(0).Cells("Date").Value
        InvoicesDlg.Text = "Account:  " + AccountName + "      Invoice No " + InvoiceNo
        InvoicesDlg.AccountName = AccountName

        InvoicesDlg.ShowDialog()

        If InvoicesDlg.DialogResult = Windows.Forms.DialogResult.OK Then

        End If
        InvoicesDlg.Dispose()
    End Sub

    ''' <summary>
    ''' Opens the posting dialog only if at least one row has Posted False. The dialog gets the
    ''' whole bound table, and the journal is reloaded afterwards so the Posted flags show the new
    ''' state.
    ''' </summary>
    Private Sub btnTransferToGeneralLedger_Click(sender As Object, e As System.EventArgs)
        'post unposted
        Dim vRow As Integer
        Dim vUnposted As Boolean = False

        For vRow = 0 To dgvJournal.Rows.Count - 1
            If dgvJournal.Rows(vRow).Cells("Posted").Value = False Then
                vUnposted = True
            End If
        Next

        If Not vUnposted Then
            MessageBox.Show("No transactions to be posted in this period", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim dlg As New frmSIJglPostDLG

        dlg.Text = "Post to General Ledger"
        dlg.UserID = My.Settings.UserID
        dlg.Ledger = "pj"
        dlg.UserS = m_UserS

        dlg.dtTransactions = dgvJournal.DataSource

        ' The DialogResult is converted to Boolean, so any result other than None enters the
        ' block; the dialog's cancel flag then decides whether the data is reloaded.
        If dlg.ShowDialog Then
            If dlg.cancel = True Then dlg.Dispose() : Exit Sub
            loadJournalDetails()
        End If
        dlg.Dispose()
    End Sub
    Private Sub BackKey_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
    End Sub
    Private Sub Page_UnLoaded(sender As Object, e As System.EventArgs)
        saveIndexes()

    End Sub
    Private Sub saveIndexes()
    End Sub

End Class
