' Shows the cash-book transactions of one bank account for a chosen accounting period or date
' range, fetched through remoting proxies at locationURI, in a WinForms DataGridView on a WPF
' page. On load, the account id is read from the current user's registry, the balance labels are
' filled, the grid columns are built, the period list is filled and the first load runs. fromDate,
' tillDate and usePeriodDate are shared by the period combo, the date dialog and
' loadJournalDetails, and lf keeps the combo from loading before setup ends. The grid can be
' printed page by page, with lp and pc keeping position between PrintPage calls, exported to
' Excel, or have its ledger 2 and 3 rows passed to a posting dialog.
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class acc_bank_ledger_page
    ''' <summary>
    ''' Set through the write-only UserS property and passed unchanged to each server call and to
    ''' the child windows opened from this page.
    ''' </summary>
    Private m_UserS As String

    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"

    ''' <summary>
    ''' lf stays 0 until Page_Loaded has filled the period combo, then becomes 1; lp is the next
    ''' grid row to print and pc the pages printed so far, both reset before each print job.
    ''' </summary>
    Private lf, lp, pc As Integer
    ''' <summary>
    ''' The range currently shown; a fromDate still equal to Nothing (the default Date) means no
    ''' range has been chosen yet.
    ''' </summary>
    Private fromDate, tillDate As Date
    ''' <summary>
    ''' True after a period is picked in the combo, False after dates are picked in the dialog;
    ''' loadJournalDetails recomputes the range from the period only while it is True.
    ''' </summary>
    Private usePeriodDate As Boolean
    ''' <summary>
    ''' Row i matches combo item i; row 0 is the "This Day" row added by loadLedgerPeriods.
    ''' </summary>
    Private dtAccountPeriods As New DataTable

    ''' <summary>
    ''' Read from the registry on load, 0 if absent; ledgerBal sets it back to 0 when the server
    ''' does not return exactly one account row.
    ''' </summary>
    Private bankAccountID As Integer

    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The order matters: the account id must be read before statBarSettings, and the periods
        ' must exist before loadJournalDetails indexes dtAccountPeriods.
        Try

            ' Registry errors are swallowed here so the page still loads, with bankAccountID left
            ' at 0.
            Try
                Dim oRegkey As Microsoft.Win32.RegistryKey
                Dim regPath = "SOFTWARE\Beltevex\BCJ"
                oRegkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(regPath, True)
                If IsNothing(oRegkey) Then
                Else
                    ' A missing value falls back to "0", which CInt turns into account 0.
                    bankAccountID = CInt(oRegkey.GetValue("bankaccountID", "0"))
                End If
                oRegkey.Close()
            Catch ex As Exception
            End Try

            statBarSettings()

            '   rem  load data 
            setdgvJournal_Style()

            '  select first 
            loadLedgerPeriods()
            ' lf is set only after loadLedgerPeriods, because its SelectedIndex = 0 raises
            ' SelectionChanged, which returns while lf is 0; this explicit call then does the
            ' single first load, using the period because fromDate is still Nothing.
            lf = 1
            loadJournalDetails()

        Catch ex As Exception
            Dim msg As String
            msg = Me.Title + " , Error  - unable to load "

            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the balance and account labels through ledgerBal; errors are reported instead of
    ''' stopping the page load.
    ''' </summary>
    Private Sub statBarSettings()
        Try
            If Not ledgerBal() Then Return

        Catch ex As Exception
            Dim msg As String
            msg = Me.Title + "  Error - unable to apply settngs  "

            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

#Region "Menu options"
    ''' <summary>
    ''' Opens frmAdmin modally and disposes it once it closes.
    ''' </summary>
    Private Sub mnuConnect_Click(sender As Object, e As EventArgs)

       Dim oFrmAdmin As frmAdmin
        oFrmAdmin = New frmAdmin
       If oFrmAdmin.ShowDialog = DialogResult.OK Then

       End If
        oFrmAdmin.Dispose()

    End Sub

    ''' <summary>
    ''' Returns to the previous page in the navigation history, or to HomePage.xaml when there is
    ''' none; btnOK_Click does the same.
    ''' </summary>
    Private Sub mnuClose_Click(sender As Object, e As EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim myNavigationService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                myNavigationService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If


        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As EventArgs)
        ' Ends the whole application, not just this page.
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(sender As Object, e As EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(sender As Object, e As EventArgs)
        Dim oAbout As frmAbout
        oAbout = New frmAbout
        oAbout.Show()
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Navigates this page's host to the manual URL from settings; an invalid URL throws in the Uri
    ''' constructor and is reported by the Catch.
    ''' </summary>
    Private Sub getHelpFile()
        Try

            Dim myNavigationService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ' The final True asks WPF to sandbox the external content.
            myNavigationService.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)

        Catch ex As Exception
            Dim msg As String
            msg = Me.Title + " , Error  - unable to load help file url "

            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

#End Region

    Private Sub btnOK_Click(sender As Object, e As EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim myNavigationService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                myNavigationService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            Dim msg As String
            msg = Me.Title + " , Error  - unable to close "

            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

#Region "Datatable Print"
    Private Sub btnPrintDatatable_Click(sender As Object, e As EventArgs)

        ' Printing is refused when no printer is installed, so the print dialog is never shown
        ' without a target.
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Me.Title)
            Return
        End If

        stdprint()

    End Sub

    Private Sub stdprint()
        setdgvJournal_Print()
    End Sub

    ''' <summary>
    ''' Builds a landscape PrintDocument named after the page title, with dgvJournal_Print as its
    ''' per-page handler.
    ''' </summary>
    Private Sub setdgvJournal_Print()

        Dim oPD As System.Drawing.Printing.PrintDocument = New System.Drawing.Printing.PrintDocument
        oPD.DefaultPageSettings.Landscape = True
        oPD.DocumentName = Me.Title
        AddHandler oPD.PrintPage, AddressOf dgvJournal_Print
        Dim pDialog As System.Windows.Forms.PrintDialog = New System.Windows.Forms.PrintDialog
        pDialog.Document = oPD
        Dim result As DialogResult = pDialog.ShowDialog
        If result = System.Windows.Forms.DialogResult.OK Then
            ' lp and pc are reset only when the user confirms, so each job starts at grid row 0
            ' and page 1.
            lp = 0
            pc = 0
            oPD.Print()
        End If

    End Sub

    ''' <summary>
    ''' Called once per page: draws the header (account name, title, bank account, date range,
    ''' totals), a rule, the column headers, as many rows as fit starting at lp, then the footer,
    ''' and asks for another page while rows remain.
    ''' </summary>
    Private Sub dgvJournal_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try

            Using fnt12B As System.Drawing.Font = New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold), _
                fnt10 As System.Drawing.Font = New System.Drawing.Font("Arial", 10), _
                fnt08 As System.Drawing.Font = New System.Drawing.Font("Arial", 7)

            Dim x As Single
            Dim y As Single

            x = e.MarginBounds.Left
            y = e.MarginBounds.Top
            Dim lineheight As Single = fnt08.GetHeight(e.Graphics)
            Dim line10height As Single = fnt10.GetHeight(e.Graphics)

            e.Graphics.DrawString(My.Settings.AccountName, fnt12B, System.Drawing.Brushes.Black, x, y)
            y += line10height
            y += line10height

            e.Graphics.DrawString(Me.Title, fnt10, System.Drawing.Brushes.Black, x, y)
            y += line10height

            y += lineheight
            e.Graphics.DrawString(lblSelectedBankAccount.Text, fnt08, System.Drawing.Brushes.Black, x, y)

            y += line10height
            e.Graphics.DrawString("filter: " + txtCaptionText.Text, fnt08, System.Drawing.Brushes.Black, x, y)
            y += line10height
            e.Graphics.DrawString("totals: " + txtInvoiceTotals.Text, fnt08, System.Drawing.Brushes.Black, x, y)
            y += line10height

            Dim lineTPoint As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Left, CInt(y))
            Dim lineBPoint As System.Drawing.Point = New System.Drawing.Point(e.MarginBounds.Right, CInt(y))

            e.Graphics.DrawLine(System.Drawing.Pens.Black, lineTPoint, lineBPoint)
            y += +lineheight

            ' Counts visible columns so the printable width is split equally among them.
            Dim j, w As Integer
            Dim i As Integer = 0
            For j = 0 To dgvJournal.Columns.Count - 1
                If dgvJournal.Columns(j).Visible Then
                    i = i + 1
                End If
            Next

            w = e.MarginBounds.Right - e.MarginBounds.Left
            ' With the 11 visible columns built in setdgvJournal_Style and a margin width of 1000,
            ' each column gets CInt(1000 / 11) = 91 units.
            w = CInt(w / i)
            Dim stringFormat As New System.Drawing.StringFormat()
            stringFormat.Trimming = System.Drawing.StringTrimming.EllipsisCharacter

            For j = 0 To dgvJournal.Columns.Count - 1
                If dgvJournal.Columns(j).Visible Then
                    Dim rectHeader As New System.Drawing.RectangleF(x, y, w, lineheight)
                    e.Graphics.DrawString(dgvJournal.Columns(j).HeaderText.ToString, fnt08, System.Drawing.Brushes.Black, rectHeader, stringFormat)
                    x += rectHeader.Width
                End If
            Next j
            y += line10height
            x = e.MarginBounds.Left

            ' Each row takes two small-font line heights, and 25 units are kept free above the
            ' footer rule at Bottom - 15; with Bottom 1050, y 250 and lineheight 12 this gives
            ' CInt(775 / 24) = 32 rows.
            Dim linesPerPage As Single = CInt((e.MarginBounds.Bottom - 25 - y) / (lineheight + lineheight))
            Dim k As Integer = 0

            While k < linesPerPage
                ' lp keeps its value between pages, so each page continues where the last stopped
                ' and the loop ends early on the last page.
                If lp = dgvJournal.Rows.Count Then
                    Exit While
                End If

                For j = 0 To dgvJournal.Columns.Count - 1
                    If dgvJournal.Columns(j).Visible Then
                        Dim rect As New System.Drawing.RectangleF(x, y, w, lineheight)
                        ' Every column but the grid's final one is cut with an ellipsis when too
                        ' wide for its cell.
                        If j < dgvJournal.Columns.Count - 1 Then
                            stringFormat.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                        Else
                            stringFormat.Trimming = System.Drawing.StringTrimming.None
                        End If

                        ' Date cells are redrawn as short dates; empty formatted values skip the
                        ' parse and print as empty text.
                        If dgvJournal.Rows(lp).Cells(j).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvJournal.Rows(lp).Cells(j).FormattedValue) <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgvJournal.Rows(lp).Cells(j).FormattedValue.ToString).ToShortDateString, fnt08, System.Drawing.Brushes.Black, rect, stringFormat)
                        Else
                            e.Graphics.DrawString(dgvJournal.Rows(lp).Cells(j).FormattedValue.ToString, fnt08, System.Drawing.Brushes.Black, rect, stringFormat)
                        End If

                        x += rect.Width
                    End If
                Next j

                y += lineheight
                y += lineheight

                x = e.MarginBounds.Left
                k += 1
                lp = lp + 1
            End While


            ' HasMorePages = True makes PrintDocument raise PrintPage again for the rows from lp
            ' on.
            If lp < dgvJournal.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            lineTPoint = New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            lineBPoint = New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)

            e.Graphics.DrawLine(System.Drawing.Pens.Black, lineTPoint, lineBPoint)

            ' pc counts the pages of this job, so the footer shows 1, 2, 3 and so on.
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, fnt08, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)


            e.Graphics.DrawString("Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, fnt08, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            stringFormat.Dispose()
            End Using
        Catch ex As Exception
            Dim msg As String
            msg = Me.Title + " , Error  - unable to print transactions  "

            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try

    End Sub
#End Region

#Region "datatable to excel"
    Private Sub btnExcelDatatable_Click(sender As System.Object, e As System.EventArgs)
        stdexcel()
    End Sub

    ''' <summary>
    ''' Hands the grid's bound table to the Excel exporter, hidden columns included; CType throws if
    ''' the data source is not a DataTable.
    ''' </summary>
    Private Sub stdexcel()
        Dim DataPrinter As New pmsPrintFunctions.ExcelPrintData
        DataPrinter.CopyToExcel(CType(dgvJournal.DataSource, DataTable), "")
    End Sub
#End Region

#Region "bank banlance"
    ''' <summary>
    ''' Asks the server for the balance of bankAccountID and shows it; only a result of exactly one
    ''' row counts as found.
    ''' </summary>
    Private Function ledgerBal() As Boolean
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim GLdata As rem_gen.IglAccountsform = DirectCast(Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)
            Dim glCdata As New rem_gen.glExtTransactionsdata          ' contains control ledger data

            glCdata.AccountID = bankAccountID
            Dim tblaccount As New DataTable
            ' Copy gives this page its own table detached from the one the proxy returned.
            tblaccount = GLdata.loadAccountBalance(glCdata, My.Settings.UserID, m_UserS).Copy
            If tblaccount.Rows.Count = 1 Then
                ' ok
                lblBankBalance.Text = "Balance: " + tblaccount.Rows(0)!BalancePrefix + " " + My.Settings.CurrencySymbol + " " + CDec(tblaccount.Rows(0)!Balance).ToString("N2")
                lblSelectedBankAccount.Text = "Bank Account: " + bankAccountID.ToString + "  " + tblaccount.Rows(0)!AccountName
            Else
                lblBankBalance.Text = "Balance:   not available"
                lblSelectedBankAccount.Text = "Bank Account: " + bankAccountID.ToString + "  not available"
                ' Zeroing the id means later journal loads ask for account 0 instead of the
                ' unknown account.
                bankAccountID = 0
            End If

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        Catch ex As Exception
            Dim msg As String
            msg = Me.Title + ",  Error - unable to get bank account details "

            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Function
#End Region


#Region "Search Period"
    ''' <summary>
    ''' Builds the period table from the accounting year start in settings and fills the combo with
    ''' each row's PeriodEnd text.
    ''' </summary>
    Private Sub loadLedgerPeriods()
        Try
            ' The table is cleared here but then replaced by the copy on the next lines.
            dtAccountPeriods.Clear()
            Dim window As DateTime = CDate(My.Settings.AccYrStart)
            dtAccountPeriods = SharedFunctions.glPeriods.GLperiods(window).Copy
            Dim myRow As DataRow
            myRow = dtAccountPeriods.NewRow
            myRow("PeriodEnd") = "This Day"
            ' The inserted row starts now, so picking index 0 shows transactions from today.
            myRow("PeriodStart") = Now
            ' Inserting at 0 keeps combo index and table row index aligned, which
            ' loadJournalDetails relies on.
            dtAccountPeriods.Rows.InsertAt(myRow, 0)
            dtAccountPeriods.AcceptChanges()
            cmbSelectedPeriod.Items.Clear()
            Dim i As Integer
            For i = 0 To dtAccountPeriods.Rows.Count - 1
                cmbSelectedPeriod.Items.Add(dtAccountPeriods.Rows(i)("PeriodEnd"))
            Next
            If cmbSelectedPeriod.Items.Count > 0 Then
                ' This raises SelectionChanged, which does nothing while lf is still 0 during page
                ' load.
                cmbSelectedPeriod.SelectedIndex = 0
            End If
        Catch ex As Exception
            Dim msg = Me.Title + ", Error - unable to load periods.  "

            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try

    End Sub
#End Region

#Region "datatable Bindings and Style"
    ''' <summary>
    ''' Sets up a read-only, full-row-select grid and adds its columns by hand; AutoGenerateColumns
    ''' is False, so only these columns appear, bound by DataPropertyName to the server table.
    ''' </summary>
    Private Sub setdgvJournal_Style()

        With Me.dgvJournal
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
            ' In Fill mode each FillWeight is a share of the width, so Name at 130 is 1.625 times
            ' as wide as Date at 80.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            .ReadOnly = True

            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .RowHeadersVisible = False
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            Dim invDateColumn As New DataGridViewTextBoxColumn()
            With invDateColumn
                .DataPropertyName = "Date"
                .Name = "Date"
                .HeaderText = "Date"
                .DefaultCellStyle.Format = "d"
                .FillWeight = 80
            End With
            .Columns.Add(invDateColumn)

            Dim AccountIDColumn As New DataGridViewTextBoxColumn()
            With AccountIDColumn
                .DataPropertyName = "AccountID"
                .Name = "AccountID"
                .HeaderText = "Account"
                .FillWeight = 80
            End With
            .Columns.Add(AccountIDColumn)

            Dim AccountCityColumn As New DataGridViewTextBoxColumn()
            With AccountCityColumn
                .DataPropertyName = "Account"
                .Name = "Account"
                .HeaderText = "Name"
                .FillWeight = 130
            End With
            .Columns.Add(AccountCityColumn)

            Dim aInvoiceNoColumn As New DataGridViewTextBoxColumn()
            aInvoiceNoColumn.DataPropertyName = "InvoiceNo"
            aInvoiceNoColumn.Name = "InvoiceNo"
            aInvoiceNoColumn.HeaderText = "Invoice"
            aInvoiceNoColumn.FillWeight = 85
            .Columns.Add(aInvoiceNoColumn)

            Dim journalNoColumn As New DataGridViewTextBoxColumn()
            journalNoColumn.DataPropertyName = "JournalNo"
            ' This column gets no Name, so unlike the others it cannot be looked up with
            ' Cells("...").
            journalNoColumn.HeaderText = "JournalNo"
            journalNoColumn.FillWeight = 75
            .Columns.Add(journalNoColumn)


            Dim referenceColumn As New DataGridViewTextBoxColumn()
            referenceColumn.DataPropertyName = "Reference"
            referenceColumn.Name = "Reference"
            referenceColumn.HeaderText = "Reference"
            referenceColumn.FillWeight = 115
            .Columns.Add(referenceColumn)

            Dim drColumn As New DataGridViewTextBoxColumn()
            drColumn.DataPropertyName = "Dr"
            drColumn.Name = "Dr"
            drColumn.HeaderText = "Dr"
            drColumn.FillWeight = 80
            .Columns.Add(drColumn)

            Dim crColumn As New DataGridViewTextBoxColumn()
            crColumn.DataPropertyName = "Cr"
            crColumn.Name = "Cr"
            crColumn.HeaderText = "Cr"
            crColumn.FillWeight = 80
            .Columns.Add(crColumn)

            Dim balanceColumn As New DataGridViewTextBoxColumn()
            balanceColumn.DataPropertyName = "Balance"
            balanceColumn.Name = "Balance"
            balanceColumn.HeaderText = "Balance"
            balanceColumn.FillWeight = 120
            .Columns.Add(balanceColumn)

            Dim paymentdiscountColumn As New DataGridViewTextBoxColumn()
            paymentdiscountColumn.DataPropertyName = "Discount"
            paymentdiscountColumn.Name = "Discount"
            paymentdiscountColumn.HeaderText = "Discount"
            paymentdiscountColumn.FillWeight = 75
            .Columns.Add(paymentdiscountColumn)

            ' Posted is a check box column; btnTransferToGeneralLedger_Click reads it to find rows
            ' still to post.
            Dim BoolColumn As New DataGridViewCheckBoxColumn()
            BoolColumn.DataPropertyName = "Posted"
            BoolColumn.Name = "Posted"
            BoolColumn.HeaderText = "Posted"
            BoolColumn.FillWeight = 60
            .Columns.Add(BoolColumn)

            Dim ConversionRateColumn As New DataGridViewTextBoxColumn()
            ConversionRateColumn.DataPropertyName = "ConversionRate"
            ConversionRateColumn.Name = "ConversionRate"
            ConversionRateColumn.HeaderText = "Rate"
            ' ConversionRate and Ledger are hidden but stay bound; Ledger is read by the totals,
            ' the double-click and the transfer, and hidden columns are also left out of printing.
            ConversionRateColumn.Visible = False
            .Columns.Add(ConversionRateColumn)


            Dim invLedgerColumn As New DataGridViewTextBoxColumn()
            invLedgerColumn.DataPropertyName = "Ledger"
            invLedgerColumn.Name = "Ledger"
            invLedgerColumn.Name = "Ledger"
            invLedgerColumn.Visible = False
            .Columns.Add(invLedgerColumn)

        End With


    End Sub
#End Region

#Region "load journal"

    ''' <summary>
    ''' Ignored until Page_Loaded sets lf; afterwards a pick switches to period mode and reloads the
    ''' journal.
    ''' </summary>
    Private Sub cmbSelectedPeriod_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Return
        usePeriodDate = True
        loadJournalDetails()
        ' Marks the routed event handled so it goes no further along the element tree.
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Loads the cash book of the bank account for the chosen period, or for the dates picked
    ''' with Select Dates, and shows the range with the totals received and paid.
    ''' </summary>
    Private Sub loadJournalDetails()
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' The range comes from the selected period in period mode or on the first load; dialog
            ' dates are kept otherwise. Index 0, the "This Day" row, is flagged to periodEnd with
            ' True.
            If usePeriodDate = True Or fromDate = Nothing Then
                fromDate = CDate(dtAccountPeriods.Rows(cmbSelectedPeriod.SelectedIndex).Item("PeriodStart")).Date
                tillDate = SharedFunctions.glPeriods.periodEnd(fromDate, cmbSelectedPeriod.SelectedIndex = 0)
            End If
            Dim cj As rem_gen.IcJgJ = DirectCast(Activator.GetObject(GetType(rem_gen.IcJgJ), locationURI), rem_gen.IcJgJ)
            Dim glCdata As New rem_gen.glExtTransactionsdata
            glCdata.AccountID = bankAccountID
            glCdata.fromDate = fromDate
            glCdata.tillDate = tillDate
            ' The grid is bound to the server's table first, because received and paid below sum
            ' the grid's rows.
            dgvJournal.DataSource = cj.cjTrnsLoad(glCdata, My.Settings.UserID, m_UserS)
            txtCaptionText.Text = fromDate.ToShortDateString + " - " + tillDate.ToShortDateString
            txtInvoiceTotals.Text = "Received: " + My.Settings.CurrencySymbol + " " + received("all").ToString("N2") + "   Paid: " + My.Settings.CurrencySymbol + " " + paid("all").ToString("N2")
            journalCaptionText()
        Catch ex As Exception
            Dim msg As String = Me.Title + ",  Error - unable to load journal "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Lets the user pick a custom range in frmbcjrFromToDLG and reloads with it.
    ''' </summary>
    Private Sub btnSelectNewDate_Click(sender As Object, e As EventArgs)
        ' use dates in popup 
        Using dlg As New frmbcjrFromToDLG
        ' The pickers are preset only when the dates are not below their MinDate, since a default
        ' Date would be out of range for them.
        If fromDate >= dlg.DateTimePicker1.MinDate Then dlg.DateTimePicker1.Value = fromDate
        If tillDate >= dlg.DateTimePicker2.MinDate Then dlg.DateTimePicker2.Value = tillDate

        dlg.ShowDialog()
        If dlg.DialogResult = DialogResult.OK Then
            If dlg.cancel Then
                Return
            End If
            ' Clearing usePeriodDate makes loadJournalDetails keep these dates instead of the
            ' period's.
            usePeriodDate = False
            fromDate = dlg.fromDate
            tillDate = dlg.tillDate
            loadJournalDetails()
        End If
        End Using
    End Sub

    ''' <summary>
    ''' Sums the Cr column over the grid's rows, either for every row ("all") or only for rows whose
    ''' Ledger is 2 ("pl"), 3 ("sl") or 1 ("gl"); empty Cr cells are skipped, so values 100, "" and
    ''' 25.5 give 125.5.
    ''' </summary>
    Private Function paid(ByVal ledger As String) As Decimal
        Dim i As Integer
        Dim totPaid As Decimal

        For i = 0 To dgvJournal.Rows.Count - 1
            If ledger = "all" Then
                If dgvJournal.Rows(i).Cells("Cr").Value <> "" Then
                    totPaid = CDec(dgvJournal.Rows(i).Cells("Cr").Value) + totPaid
                End If
            ElseIf ledger = "pl" And dgvJournal.Rows(i).Cells("Ledger").Value = 2 Then
                If dgvJournal.Rows(i).Cells("Cr").Value <> "" Then
                    totPaid = CDec(dgvJournal.Rows(i).Cells("Cr").Value) + totPaid
                End If

            ElseIf ledger = "sl" And dgvJournal.Rows(i).Cells("Ledger").Value = 3 Then
                If dgvJournal.Rows(i).Cells("Cr").Value <> "" Then
                    totPaid = CDec(dgvJournal.Rows(i).Cells("Cr").Value) + totPaid
                End If
            ElseIf ledger = "gl" And dgvJournal.Rows(i).Cells("Ledger").Value = 1 Then
                If dgvJournal.Rows(i).Cells("Cr").Value <> "" Then
                    totPaid = CDec(dgvJournal.Rows(i).Cells("Cr").Value) + totPaid
                End If
            End If
        Next
        Return totPaid
    End Function

    ''' <summary>
    ''' Same as paid, but over the Dr column; loadJournalDetails shows it as Received.
    ''' </summary>
    Private Function received(ByVal ledger As String) As Decimal
        Dim i As Integer
        Dim totRec As Decimal
        For i = 0 To dgvJournal.Rows.Count - 1
            If ledger = "all" Then
                If dgvJournal.Rows(i).Cells("Dr").Value <> "" Then
                    totRec = CDec(dgvJournal.Rows(i).Cells("Dr").Value) + totRec
                End If
            ElseIf ledger = "pl" And dgvJournal.Rows(i).Cells("Ledger").Value = 2 Then
                If dgvJournal.Rows(i).Cells("Dr").Value <> "" Then
                    totRec = CDec(dgvJournal.Rows(i).Cells("Dr").Value) + totRec
                End If
            ElseIf ledger = "sl" And dgvJournal.Rows(i).Cells("Ledger").Value = 3 Then
                If dgvJournal.Rows(i).Cells("Dr").Value <> "" Then
                    totRec = CDec(dgvJournal.Rows(i).Cells("Dr").Value) + totRec
                End If
            ElseIf ledger = "gl" And dgvJournal.Rows(i).Cells("Ledger").Value = 1 Then
                If dgvJournal.Rows(i).Cells("Dr").Value <> "" Then
                    totRec = CDec(dgvJournal.Rows(i).Cells("Dr").Value) + totRec
                End If
            End If
        Next
        Return totRec
    End Function

    ''' <summary>
    ''' Jumps to the 1-based row number typed in the text box, scrolling it to the top and selecting
    ''' its first cell; numbers above the row count are ignored.
    ''' </summary>
    Private Sub btnGetRowJournal_Click(sender As Object, e As EventArgs)
        If SharedFunctions.WholeNumber.valid(txtCurrentRowJournal.Text) Then
            Dim rowNo As Integer = CInt(txtCurrentRowJournal.Text)
            If rowNo > dgvJournal.Rows.Count Then Return
            dgvJournal.FirstDisplayedScrollingRowIndex = rowNo - 1
            dgvJournal.CurrentCell = dgvJournal.Rows(rowNo - 1).Cells(0)
            journalCaptionText()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the row caption in step with the row the user clicked.
    ''' </summary>
    Private Sub dgvJournal_Click(sender As Object, e As EventArgs) Handles dgvJournal.Click
        journalCaptionText()
    End Sub

    ''' <summary>
    ''' Steps one row up from the current cell; the first row has no previous row, so nothing
    ''' changes there.
    ''' </summary>
    Private Sub btnPreviousJournal_Click(sender As Object, e As EventArgs)
        If dgvJournal.SelectedRows.Count > 0 Then
            If dgvJournal.SelectedRows(0).Index > 0 Then
                dgvJournal.CurrentCell = dgvJournal.Rows(dgvJournal.CurrentCell.RowIndex - 1).Cells(0)
                journalCaptionText()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Steps one row down from the current cell, stopping at the last row.
    ''' </summary>
    Private Sub btnNextJournal_Click(sender As Object, e As EventArgs)
        If dgvJournal.SelectedRows.Count > 0 Then
            If dgvJournal.SelectedRows(0).Index < dgvJournal.Rows.Count - 1 Then
                dgvJournal.CurrentCell = dgvJournal.Rows(dgvJournal.CurrentCell.RowIndex + 1).Cells(0)
                journalCaptionText()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the 1-based position of the selected row; with no selection row stays -1, so it reads
    ''' "Row 0 of N".
    ''' </summary>
    Private Sub journalCaptionText()
        Dim row As Integer = -1

        If Me.dgvJournal.SelectedRows.Count > 0 Then
            row = Me.dgvJournal.SelectedRows(0).Index
        End If

        lblRowJournal.Text = "Row " + (row + 1).ToString + " of " + dgvJournal.Rows.Count.ToString
        txtCurrentRowJournal.Text = (row + 1).ToString
    End Sub

#End Region

#Region "Double Click"
    ''' <summary>
    ''' Opens GeneralLedgerWindow for the selected row's account, passing its AccountID and name,
    ''' but only for rows whose Ledger is 1.
    ''' </summary>
    Private Sub dgTransactions_DoubleClick(sender As Object, e As EventArgs) Handles dgvJournal.DoubleClick
        If dgvJournal.SelectedRows.Count = 0 Then Return

        ' Only normal transactions allowed.
        If dgvJournal.SelectedRows(0).Cells("Ledger").Value = 1 Then
            Dim oJournalEntryWindow As GeneralLedgerWindow
            oJournalEntryWindow = New GeneralLedgerWindow
            oJournalEntryWindow.UserS = m_UserS
            oJournalEntryWindow.m_AccountID = CInt(dgvJournal.SelectedRows(0).Cells("AccountID").Value)
            oJournalEntryWindow.m_AccountName = CStr(dgvJournal.SelectedRows(0).Cells("Account").Value)
            oJournalEntryWindow.ShowDialog()
            If oJournalEntryWindow.DialogResult = True Then
            End If
        End If
    End Sub
#End Region

#Region "Send to General Ledger"
    ''' <summary>
    ''' Opens the posting dialog only when at least one row from ledger 2 or 3 is not yet posted;
    ''' otherwise it tells the user there is nothing to post.
    ''' </summary>
    Private Sub btnTransferToGeneralLedger_Click(sender As Object, e As EventArgs)
        Dim i As Integer
        Dim blnToPost As Boolean = False

        For i = 0 To dgvJournal.Rows.Count - 1

            ' The scan stops at the first unposted row it finds, since one is enough to allow
            ' posting.
            If dgvJournal.Rows(i).Cells("Posted").Value = False And dgvJournal.Rows(i).Cells("Ledger").Value = 2 Then ' pl
                blnToPost = True
                Exit For
            ElseIf dgvJournal.Rows(i).Cells("Posted").Value = False And dgvJournal.Rows(i).Cells("Ledger").Value = 3 Then '  sl
                blnToPost = True
                Exit For
            End If
        Next

        If blnToPost = False Then
            MessageBox.Show("No transactions to be posted in this period", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Using oPostJournalDlg As New frmSIJglPostDLG
        oPostJournalDlg.Text = "Post to General Ledger"
        oPostJournalDlg.UserID = My.Settings.UserID
        oPostJournalDlg.Ledger = "cb"
        oPostJournalDlg.UserS = m_UserS
        ' The dialog gets the whole bound table, posted rows included, and "cb" as its ledger
        ' code.
        oPostJournalDlg.dtTransactions = CType(dgvJournal.DataSource, DataTable)
        ' Any result but None counts as closed by the user; the journal is reloaded to show the
        ' new posted state unless the dialog set cancel.
        If oPostJournalDlg.ShowDialog <> DialogResult.None Then
            If oPostJournalDlg.cancel Then
                Return
            End If
            loadJournalDetails()
        End If
        End Using
    End Sub
#End Region

#Region "Text page requirements"
    ''' <summary>
    ''' Marks Backspace as handled so the key goes no further along its routed event path.
    ''' </summary>
    Private Sub BackKey_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Back Then
            e.Handled = True
        End If
    End Sub

    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)
        saveIndexes()
    End Sub

    Private Sub saveIndexes()

    End Sub
#End Region
End Class
