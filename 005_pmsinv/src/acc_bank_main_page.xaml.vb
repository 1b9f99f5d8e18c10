' Shows the cash book of one bank ledger account on a WPF page. On load it builds the grid columns
' and the period list, fetches the account index from the remoting service, restores the last
' chosen account from the per-user registry, and then loads the balance and the transactions for
' the selected period. Changing the account or period, or picking dates, reloads the rows through
' loadJournalDetails, which also totals the Dr and Cr cells. The field lf stays at 0 while combo
' boxes are refilled, so their SelectionChanged handlers do nothing until loading ends. The grid
' can be printed page by page, with lp and pc carrying the position between PrintPage calls,
' copied to Excel, or handed to a posting dialog, and on unload the selection is written back to
' the registry.
Imports Microsoft.Win32
Imports System.Windows.Navigation

Partial Public Class acc_bank_main_page
 
    ''' <summary>
    ''' Passed unchanged, together with the user ID, on every remote call this page makes and to the
    ''' child windows it opens.
    ''' </summary>
    Private m_UserS As String
    ''' <summary>
    ''' Write-only, so the creator sets it but cannot read it back; it must be set before the page
    ''' loads, because Page_Loaded already sends it to the server.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Account index from the server; it is fetched only while empty, so later loadIndex calls
    ''' reuse it, and loadIndex edits its AccountName values in place.
    ''' </summary>
    Private dtIndex As New DataTable
    ''' <summary>
    ''' Set to 0 while the account and period lists are being refilled and to 1 afterwards; both
    ''' selection handlers return at once while it is 0, so selections made by code trigger no
    ''' reload.
    ''' </summary>
    Private lf As Integer
    ''' <summary>
    ''' Index of the next grid row to print; it is reset to 0 before each print job and advanced by
    ''' dgvJournal_Print, so each page continues where the last one stopped.
    ''' </summary>
    Private lp As Integer
    ''' <summary>
    ''' Page number for the printed footer; it is reset with lp and incremented once per PrintPage
    ''' call, so the first page shows 1.
    ''' </summary>
    Private pc As Integer

    Private dtBank As DataTable

    ''' <summary>
    ''' Rows behind cmbBankAccount, in the same order; row 0 is a placeholder with AccountID 0, so
    ''' the combo's SelectedIndex indexes straight into this table to get the AccountID.
    ''' </summary>
    Private dtGLBankFilter As New DataTable
    Private dsGLAttributesCache As DataSet
    Private dtGLIndex As DataTable
    ''' <summary>
    ''' Date range sent with the transaction request; it is filled from the selected period, or from
    ''' the date dialog when usePeriodDate is False.
    ''' </summary>
    Private fromDate As Date
    Private tillDate As Date
    ''' <summary>
    ''' True once a period is picked and False after dates are chosen in the dialog;
    ''' loadJournalDetails recalculates the range from the period only when this is True or fromDate
    ''' is still unset.
    ''' </summary>
    Private usePeriodDate As Boolean

    ''' <summary>
    ''' Accounting periods behind cmbSelectedPeriod, with an extra first row for the current day;
    ''' row indexes match the combo's item indexes.
    ''' </summary>
    Private dtAccountPeriods As New DataTable
    ''' <summary>
    ''' Order matters here: tableSchema must give dtGLBankFilter its columns before loadIndex adds
    ''' rows, and the periods must be listed before loadJournalDetails reads the selected period
    ''' row.
    ''' </summary>
    Private Sub Page_Loaded(sender As System.Object, e As System.EventArgs)
        Try
            statBarSettings()
            tableSchema()
            setdgvJournal_Style()
            loadLedgerPeriods()
            loadIndex(False)

            ' loadIndex has just set lf to 1, so it is cleared again to stop
            ' cmbBankAccount_SelectionChanged from loading while the stored index is applied.
            lf = 0
            Try
                Dim key As RegistryKey
                ' Reads the index saved by saveIndexes; a missing value gives 0, which is the
                ' placeholder row.
                key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\BCJ", True)
                If key IsNot Nothing Then
                    ' The value was stored as a string, so CInt converts it back; it is a position
                    ' in the list, not an account ID.
                    cmbBankAccount.SelectedIndex = CInt(key.GetValue("bankaccount", 0))
                End If
                key.Close()
            Catch ex As Exception
            End Try
            ledgerBal()
            ' The selection handlers are enabled only after this first load, so later changes by
            ' the user reload the grid.
            lf = 1
            loadJournalDetails()
        Catch ex As Exception
            Dim myTitle As String = Title & " , Error  - unable to load "
            ErrorMsgWrite.WriteMsg(myTitle, ex.Message, True)
        End Try
    End Sub
    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            Dim myTitle As String = Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(myTitle, ex.Message, True)
        End Try
    End Sub
    Private Sub mnuConnect_Click(sender As System.Object, e As System.EventArgs)
        Dim dlg As New frmAdmin
        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
        End If
        dlg.Dispose()
    End Sub
    ''' <summary>
    ''' Goes back in the navigation journal when possible; otherwise it navigates to HomePage.xaml,
    ''' so the page can still be left when it was opened directly.
    ''' </summary>
    Private Sub mnuClose_Click(sender As System.Object, e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim nav As NavigationService
                nav = NavigationService.GetNavigationService(Me)
                nav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try

    End Sub
    Private Sub mnuExit_Click(sender As System.Object, e As System.EventArgs)
        ' Shuts down the whole WPF application rather than only leaving this page.
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(sender As System.Object, e As System.EventArgs)
        Dim myDLG As New frmHelpDLG
        myDLG.Show()
    End Sub
    Private Sub mnuAdminAbout_Click(sender As System.Object, e As System.EventArgs)
        Dim myDLG As New frmAbout
        myDLG.Show()
    End Sub
    Private Sub btnHelp_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' New Uri with one argument needs an absolute URL, so a relative manualURL throws and is
    ''' reported by the handler below.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim nav As NavigationService
            nav = NavigationService.GetNavigationService(Me)
            nav.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim myTitle As String = Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(myTitle, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Same navigation as mnuClose_Click.
    ''' </summary>
    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim nav As NavigationService
                nav = NavigationService.GetNavigationService(Me)
                nav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim myTitle As String = Title & " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(myTitle, ex.Message, True)
        End Try
    End Sub
    
    Private Sub btnPrintDatatable_Click(sender As System.Object, e As System.EventArgs)
        ' Needs at least one installed printer before opening the print dialog; otherwise only a
        ' message is shown.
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
    ''' Builds a landscape PrintDocument whose PrintPage handler is dgvJournal_Print; lp and pc are
    ''' reset only after the dialog returns OK, so each job starts at grid row 0 and page 1.
    ''' </summary>
    Private Sub setdgvJournal_Print()
        Dim pdJournal As New System.Drawing.Printing.PrintDocument
        pdJournal.DefaultPageSettings.Landscape = True
        pdJournal.DocumentName = Title
        AddHandler pdJournal.PrintPage, AddressOf dgvJournal_Print
        Dim printDlg As New System.Windows.Forms.PrintDialog()
        printDlg.Document = pdJournal
        Dim result As System.Windows.Forms.DialogResult = printDlg.ShowDialog()
        If result = System.Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            pdJournal.Print()
        End If
    End Sub
    ''' <summary>
    ''' Draws one page per call: the header block, a rule, the visible column headers, as many grid
    ''' rows as fit starting at lp, and a footer. It sets HasMorePages while rows remain, so the
    ''' print system calls it again, and every page repeats the header.
    ''' </summary>
    Private Sub dgvJournal_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim font As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim font10 As New System.Drawing.Font("Arial", 10)
            Dim font7 As New System.Drawing.Font("Arial", 7)

            ' left moves across the columns and is reset to the margin after each row; top moves
            ' down the page.
            Dim left As Single = e.MarginBounds.Left
            Dim top As Single = e.MarginBounds.Top
            Dim l7Height As Single = font7.GetHeight(e.Graphics)
            Dim lineHeight As Single = font10.GetHeight(e.Graphics)
            Dim colWidth As Integer
            ' The account name from settings is printed in 14-point bold, followed by two 10-point
            ' line steps.
            e.Graphics.DrawString(My.Settings.AccountName, font, System.Drawing.Brushes.Black, left, top)
            top += lineHeight
            top += lineHeight
            e.Graphics.DrawString("Bank Transactions", font10, System.Drawing.Brushes.Black, left, top)
            top += lineHeight
            top += l7Height
            e.Graphics.DrawString("Account: " & cmbBankAccount.Text, font7, System.Drawing.Brushes.Black, left, top)
            top += lineHeight
            e.Graphics.DrawString("filter: " & txtCaptionText.Text, font7, System.Drawing.Brushes.Black, left, top)
            top += lineHeight
            e.Graphics.DrawString("totals: " & txtInvoiceTotals.Text, font7, System.Drawing.Brushes.Black, left, top)
            top += lineHeight

            Dim p1 As New System.Drawing.Point(e.MarginBounds.Left, CInt(top))
            Dim p2 As New System.Drawing.Point(e.MarginBounds.Right, CInt(top))
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)
            top += l7Height


            Dim i As Integer
            Dim numColumns As Integer
            ' Only visible columns are printed, so the hidden ConversionRate and Ledger columns
            ' take no width.
            For i = 0 To dgvJournal.Columns.Count - 1
                If dgvJournal.Columns(i).Visible Then
                    numColumns = numColumns + 1
                End If
            Next
            ' Every visible column gets an equal share of the margin width, ignoring the grid's
            ' FillWeight values; e.g. a width of 1000 with 11 visible columns gives CInt(1000/11)
            ' = 91 each.
            colWidth = e.MarginBounds.Right - e.MarginBounds.Left
            colWidth = CInt(colWidth / numColumns)

            Dim myStringFormat As New System.Drawing.StringFormat()
            ' Header and cell text too long for its cell is cut off with an ellipsis.
            myStringFormat.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
            For i = 0 To dgvJournal.Columns.Count - 1
                If dgvJournal.Columns(i).Visible Then
                    Dim rect As New System.Drawing.RectangleF(left, top, colWidth, l7Height)
                    e.Graphics.DrawString(dgvJournal.Columns(i).HeaderText.ToString, font7, System.Drawing.Brushes.Black, rect, myStringFormat)
                    left += rect.Width
                End If
            Next
            top += lineHeight
            left = e.MarginBounds.Left

            ' Number of rows that fit: each row takes two 7-point line heights, and 25 units are
            ' kept above the bottom margin; e.g. 600 units left with a line height of 11 gives
            ' CInt(600/22) = 27 rows.
            Dim num As Single = CInt((e.MarginBounds.Bottom - 25 - top) / (l7Height + l7Height))
            Dim n As Integer = 0
            While n < num
                ' Stops early on the last page once every grid row has been printed.
                If lp = dgvJournal.Rows.Count Then
                    Exit While
                End If
                For i = 0 To dgvJournal.Columns.Count - 1
                    If dgvJournal.Columns(i).Visible Then
                        Dim rect As New System.Drawing.RectangleF(left, top, colWidth, l7Height)
                        If i < dgvJournal.Columns.Count - 1 Then
                            myStringFormat.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                        Else
                            myStringFormat.Trimming = System.Drawing.StringTrimming.None
                        End If
                        ' Date cells that have text are parsed again and printed as short dates,
                        ' so any time part is dropped; empty date cells fall through to the plain
                        ' formatted value.
                        If dgvJournal.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvJournal.Rows(lp).Cells(i).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgvJournal.Rows(lp).Cells(i).FormattedValue.ToString).ToShortDateString, font7, System.Drawing.Brushes.Black, rect, myStringFormat)
                        Else
                            e.Graphics.DrawString(dgvJournal.Rows(lp).Cells(i).FormattedValue.ToString, font7, System.Drawing.Brushes.Black, rect, myStringFormat)
                        End If
                        left += rect.Width
                    End If
                Next
                ' Advances two 7-point line heights per row, which matches the divisor used to
                ' compute num.
                top += l7Height
                top += l7Height
                left = e.MarginBounds.Left
                n += 1
                lp += 1
            End While

            ' More pages are requested while rows remain; lp keeps its value, so the next call
            ' continues from that row.
            If lp < dgvJournal.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' The footer rule sits 15 units above the bottom margin, and the page number and print
            ' details are drawn at the margin line itself.
            Dim p1p1 As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim p1p2 As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1p1, p1p2)
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, font7, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)

            e.Graphics.DrawString("Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, font7, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' Fonts and the string format are created for each page, so they are disposed at the
            ' end of each call.
            font.Dispose()
            font10.Dispose()
            font7.Dispose()
            myStringFormat.Dispose()

        Catch ex As Exception
            Dim myTitle As String = Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(myTitle, ex.Message, True)
        End Try
    End Sub
    Private Sub btnExcelDatatable_Click(sender As System.Object, e As System.EventArgs)
        stdexcel()
    End Sub
    ''' <summary>
    ''' Exports the DataTable bound to the grid, which is the table last returned by cjTrnsLoad; the
    ''' cast needs that result to be a DataTable.
    ''' </summary>
    Private Sub stdexcel()
        Dim excelData As New pmsPrintFunctions.ExcelPrintData
        excelData.CopyToExcel(CType(dgvJournal.DataSource, DataTable), "")
    End Sub
    
    ''' <summary>
    ''' Builds dtAccountPeriods from the periods of the year that starts at the AccYrStart setting
    ''' and puts a This Day row first, so combo index 0 means the current day and index n means
    ''' period row n-1 of the year.
    ''' </summary>
    Private Sub loadLedgerPeriods()
        Try
            dtAccountPeriods.Clear()
            dtAccountPeriods = SharedFunctions.glPeriods.GLperiods(CDate(My.Settings.AccYrStart)).Copy
            Dim m As DataRow = dtAccountPeriods.NewRow
            ' The combo lists the PeriodEnd column, so this row's label goes there, while
            ' PeriodStart holds the current time.
            m("PeriodEnd") = "This Day"
            m("PeriodStart") = Now
            dtAccountPeriods.Rows.InsertAt(m, 0)
            dtAccountPeriods.AcceptChanges()
            cmbSelectedPeriod.Items.Clear()
            Dim count As Integer
            For count = 0 To dtAccountPeriods.Rows.Count - 1
                cmbSelectedPeriod.Items.Add(dtAccountPeriods.Rows(count).Item("PeriodEnd"))
            Next
            If cmbSelectedPeriod.Items.Count > 0 Then
                ' At page load lf is still 0, so selecting the first item here does not reload the
                ' grid.
                cmbSelectedPeriod.SelectedIndex = 0
            End If
        Catch ex As Exception
            Dim myTitle As String = Title & ", Error - unable to load periods.  "
            ErrorMsgWrite.WriteMsg(myTitle, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Makes the WinForms grid read-only with full-row selection and adds the columns by hand,
    ''' because AutoGenerateColumns is off; each DataPropertyName must match a column of the table
    ''' from cjTrnsLoad, and paid, received, the double-click handler and the posting check look
    ''' cells up by these Name values.
    ''' </summary>
    Private Sub setdgvJournal_Style()
        With dgvJournal
            .EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
            .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .ForeColor = System.Drawing.Color.Black

            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue

            .AutoGenerateColumns = False
            ' In Fill mode the columns share the grid width in proportion to their FillWeight
            ' values.
            .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True


            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .RowHeadersVisible = False
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
       
            Dim DateColumn As New System.Windows.Forms.DataGridViewTextBoxColumn()
            DateColumn.DataPropertyName = "Date"
            DateColumn.Name = "Date"
            DateColumn.HeaderText = "Date"
            ' The "d" format shows the date as a short date in the current culture.
            DateColumn.DefaultCellStyle.Format = "d"
            DateColumn.FillWeight = 80
            .Columns.Add(DateColumn)
            Dim acIDTextColumn As New System.Windows.Forms.DataGridViewTextBoxColumn()
            acIDTextColumn.DataPropertyName = "AccountID"
            acIDTextColumn.Name = "AccountID"
            acIDTextColumn.HeaderText = "Account"
            acIDTextColumn.FillWeight = 80
            .Columns.Add(acIDTextColumn)

            Dim accountTextColumn As New System.Windows.Forms.DataGridViewTextBoxColumn()
            accountTextColumn.DataPropertyName = "Account"
            accountTextColumn.Name = "Account"
            accountTextColumn.HeaderText = "Name"
            accountTextColumn.FillWeight = 130
            .Columns.Add(accountTextColumn)

            Dim invIDTextColumn As New System.Windows.Forms.DataGridViewTextBoxColumn()
            invIDTextColumn.DataPropertyName = "InvoiceNo"
            invIDTextColumn.Name = "InvoiceNo"
            invIDTextColumn.HeaderText = "Invoice"
            invIDTextColumn.FillWeight = 85
            .Columns.Add(invIDTextColumn)

            ' This column gets no Name, so it can only be reached by its index.
            Dim journalIDTextColumn As New System.Windows.Forms.DataGridViewTextBoxColumn()
            journalIDTextColumn.DataPropertyName = "JournalNo"
            journalIDTextColumn.HeaderText = "JournalNo"
            journalIDTextColumn.FillWeight = 75
            .Columns.Add(journalIDTextColumn)

            Dim referenceTextColumn As New System.Windows.Forms.DataGridViewTextBoxColumn()
            referenceTextColumn.DataPropertyName = "Reference"
            referenceTextColumn.Name = "Reference"
            referenceTextColumn.HeaderText = "Reference"
            referenceTextColumn.FillWeight = 115
            .Columns.Add(referenceTextColumn)

            Dim drtextColumn As New System.Windows.Forms.DataGridViewTextBoxColumn()
            drtextColumn.DataPropertyName = "Dr"
            drtextColumn.Name = "Dr"
            drtextColumn.HeaderText = "Dr"
            drtextColumn.FillWeight = 80
            .Columns.Add(drtextColumn)

            Dim crtextColumn As New System.Windows.Forms.DataGridViewTextBoxColumn()
            crtextColumn.DataPropertyName = "Cr"
            crtextColumn.Name = "Cr"
            crtextColumn.HeaderText = "Cr"
            crtextColumn.FillWeight = 80
            .Columns.Add(crtextColumn)

            Dim balancetextColumn As New System.Windows.Forms.DataGridViewTextBoxColumn()
            balancetextColumn.DataPropertyName = "Balance"
            balancetextColumn.Name = "Balance"
            balancetextColumn.HeaderText = "Balance"
            balancetextColumn.FillWeight = 120
            .Columns.Add(balancetextColumn)

            Dim discounttextColumn As New System.Windows.Forms.DataGridViewTextBoxColumn()
            discounttextColumn.DataPropertyName = "Discount"
            discounttextColumn.Name = "Discount"
            discounttextColumn.HeaderText = "Discount"
            discounttextColumn.FillWeight = 75
            .Columns.Add(discounttextColumn)

            ' Posted is read by btnTransferToGeneralLedger_Click to find rows that still need
            ' posting.
            Dim postedCheckBoxColumn As New System.Windows.Forms.DataGridViewCheckBoxColumn()
            postedCheckBoxColumn.DataPropertyName = "Posted"
            postedCheckBoxColumn.Name = "Posted"
            postedCheckBoxColumn.HeaderText = "Posted"
            postedCheckBoxColumn.FillWeight = 60
            .Columns.Add(postedCheckBoxColumn)

            Dim convRateColumn1 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            convRateColumn1.DataPropertyName = "ConversionRate"
            convRateColumn1.Name = "ConversionRate"
            convRateColumn1.HeaderText = "Rate"
            convRateColumn1.Visible = False
            .Columns.Add(convRateColumn1)

            ' The hidden Ledger column carries the ledger number that paid, received, the
            ' double-click handler and the posting check test against 1, 2 and 3.
            Dim ledgerColumn As New System.Windows.Forms.DataGridViewTextBoxColumn()
            ledgerColumn.DataPropertyName = "Ledger"
            ledgerColumn.Name = "Ledger"
            ledgerColumn.Visible = False
            .Columns.Add(ledgerColumn)

        End With
    End Sub

  
    ''' <summary>
    ''' dtGLBankFilter needs these two columns before loadIndex adds rows; ImportRow copies values
    ''' by matching column name, so rows from dtIndex keep only the ID and the name.
    ''' </summary>
    Private Sub tableSchema()
        dtGLBankFilter.Columns.Add("AccountID", GetType(System.Int32))
        dtGLBankFilter.Columns.Add("AccountName", GetType(System.String))
    End Sub
    ''' <summary>
    ''' Ignored while lf is 0; otherwise it reloads the transactions and the balance for the new
    ''' account and marks the routed event as handled.
    ''' </summary>
    Private Sub cmbBankAccount_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If
        getBankLedger()
        ledgerBal()
        e.Handled = True
    End Sub
    ''' <summary>
    ''' If the list holds only the placeholder row, no bank accounts were loaded, so the index is
    ''' loaded again first; if that fails, the grid is left as it is.
    ''' </summary>
    Private Sub getBankLedger()
        If dtGLBankFilter.Rows.Count = 1 Then
            If Not loadIndex(False) Then
                Exit Sub
            End If
        End If
        loadJournalDetails()
    End Sub

    ''' <summary>
    ''' Fills dtGLBankFilter and cmbBankAccount from the cached index. With all False only rows
    ''' whose AccountTypeID is 9 are kept, and " - " and the ID are appended to their names, e.g.
    ''' Current with ID 1200 becomes Current - 1200; with all True every account is listed
    ''' unchanged. Returns False after reporting an error.
    ''' </summary>
    Private Function loadIndex(ByVal all As Boolean) As Boolean
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' The server is asked only while the cache is empty.
            If dtIndex.Rows.Count = 0 Then
                Dim remObject As rem_gen.IglAccountsform
                remObject = CType(Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)
                dtIndex = remObject.loadAccountIndex1(0, My.Settings.UserID, m_UserS).Copy
            End If
            ' Keeps the account selection handler quiet while the items are cleared and added.
            lf = 0
            dtGLBankFilter.Clear()
            Dim p As DataRow = dtGLBankFilter.NewRow
            p("AccountID") = 0
            p("AccountName") = "No Bank Account Selected"
            dtGLBankFilter.Rows.Add(p)
            cmbBankAccount.Items.Clear()
            If all = False Then
                For Each r As DataRow In dtIndex.Rows
                    If r("AccountTypeID") = 9 Then
                        r("AccountName") = r("AccountName") + " - " + r("AccountID").ToString
                        dtGLBankFilter.ImportRow(r)
                    End If
                Next
            Else
                For Each r As DataRow In dtIndex.Rows
                    dtGLBankFilter.ImportRow(r)
                Next
            End If
            dtGLBankFilter.AcceptChanges()
            Dim count As Integer
            For count = 0 To dtGLBankFilter.Rows.Count - 1
                cmbBankAccount.Items.Add(dtGLBankFilter.Rows(count).Item("AccountName"))
            Next
            If cmbBankAccount.Items.Count > 0 Then
                ' After every refill the placeholder is selected, so the caller has to load any
                ' data itself.
                cmbBankAccount.SelectedIndex = 0
            End If
            lf = 1
            Return True
        Catch ex As Exception
            Dim myTitle As String = Title & ",  Error - unable to load index "
            ErrorMsgWrite.WriteMsg(myTitle, ex.Message, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Lists every account, not just type 9, in the bank combo; nothing is reloaded here, because
    ''' lf blocks the selection event during the refill.
    ''' </summary>
    Private Sub btnDisplayAllGLAccounts_Click(sender As System.Object, e As System.EventArgs)
        loadIndex(True)
    End Sub
    Private Sub btnGetBalance_Click(sender As System.Object, e As System.EventArgs)
        ledgerBal()
    End Sub
    ''' <summary>
    ''' Asks the server for the balance of the account behind the current combo index and shows it
    ''' with its BalancePrefix and the currency symbol; e.g. prefix Cr, symbol $ and balance 1234.5
    ''' give "Account Balance: Cr $ 1,234.50" in an English culture.
    ''' </summary>
    Private Function ledgerBal() As Boolean
        ' A negative index means the combo has no selection, so there is no row to read.
        If cmbBankAccount.SelectedIndex < 0 Then
            Exit Function
        End If
        Try
        Dim remObject As rem_gen.IglAccountsform
        remObject = CType(Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)
        Dim myData As New rem_gen.glExtTransactionsdata
        myData.AccountID = dtGLBankFilter.Rows(cmbBankAccount.SelectedIndex)("AccountID")
        Dim dtBalance As New DataTable
        dtBalance = remObject.loadAccountBalance(myData, My.Settings.UserID, m_UserS).Copy
        ' Any result other than exactly one row is shown as not available.
        If dtBalance.Rows.Count = 1 Then
            lblBalance.Text = "Account Balance: " + dtBalance.Rows(0)("BalancePrefix") + " " + My.Settings.CurrencySymbol + " " + CDec(dtBalance.Rows(0)("Balance")).ToString("N2")
        Else
            lblBalance.Text = "Account Balance:  Not Available"
        End If
        Catch ex As Exception
            Dim myTitle As String = Title & ",  Error - unable to get bank account details "
            ErrorMsgWrite.WriteMsg(myTitle, ex.Message, True)
        End Try

    End Function
    ''' <summary>
    ''' Makes the period the source of the dates again, replacing any range picked in the date
    ''' dialog, and then reloads.
    ''' </summary>
    Private Sub cmbSelectedPeriod_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If
        usePeriodDate = True
        loadJournalDetails()
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Loads the cash book of the selected bank account for the chosen period, or for the dates
    ''' picked with Select Dates, and shows the range with the totals received and paid.
    ''' </summary>
    Private Sub loadJournalDetails()
        ' Without a selected account there is no dtGLBankFilter row to take the AccountID from.
        If cmbBankAccount.SelectedIndex < 0 Then
            Exit Sub
        End If
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' The period row sets the range when a period was picked or no range exists yet
            ' (fromDate still holds Date's default); after the date dialog, the picked range is
            ' kept across account changes.
            If usePeriodDate = True Or fromDate = Nothing Then
                fromDate = CDate(dtAccountPeriods.Rows(cmbSelectedPeriod.SelectedIndex).Item("PeriodStart")).Date
                ' The second argument tells periodEnd whether the This Day row at index 0 is
                ' selected.
                tillDate = SharedFunctions.glPeriods.periodEnd(fromDate, cmbSelectedPeriod.SelectedIndex = 0)
            End If
            Dim cj As rem_gen.IcJgJ = CType(Activator.GetObject(GetType(rem_gen.IcJgJ), locationURI), rem_gen.IcJgJ)
            Dim myData As New rem_gen.glExtTransactionsdata
            ' The placeholder row sends AccountID 0.
            myData.AccountID = dtGLBankFilter.Rows(cmbBankAccount.SelectedIndex)("AccountID")
            myData.fromDate = fromDate
            myData.tillDate = tillDate
            ' The returned rows are bound straight to the grid, and the columns map to them
            ' through DataPropertyName.
            dgvJournal.DataSource = cj.cjTrnsLoad(myData, My.Settings.UserID, m_UserS)
            txtCaptionText.Text = fromDate.ToShortDateString + " - " + tillDate.ToShortDateString
            ' The totals are read from the grid cells after binding, so they cover exactly the
            ' rows just loaded: received sums Dr and paid sums Cr.
            txtInvoiceTotals.Text = "Received: " + My.Settings.CurrencySymbol + " " + received("all").ToString("N2") + "   Paid: " + My.Settings.CurrencySymbol + " " + paid("all").ToString("N2")
            journalCaptionText()
        Catch ex As Exception
            Dim myTitle As String = Title & ",  Error - unable to load journal "
            ErrorMsgWrite.WriteMsg(myTitle, ex.Message, True)
        End Try
    End Sub
    Private Sub btnSelectNewDate_Click(sender As System.Object, e As System.EventArgs)
        Using dlg As New frmbcjrFromToDLG
        ' The current range is copied into the dialog only when a date is not below the picker's
        ' MinDate, because assigning a smaller Value throws; an unset range therefore leaves the
        ' pickers at their own defaults.
        If fromDate >= dlg.DateTimePicker1.MinDate Then dlg.DateTimePicker1.Value = fromDate
        If tillDate >= dlg.DateTimePicker2.MinDate Then dlg.DateTimePicker2.Value = tillDate
        dlg.ShowDialog()
        If dlg.DialogResult = System.Windows.Forms.DialogResult.OK Then
            ' The dialog can return OK and still set cancel; in that case the range is left
            ' unchanged.
            If dlg.cancel Then
                Exit Sub
            End If
            ' The dialog's dates take priority over the period until a period is chosen again.
            usePeriodDate = False
            fromDate = dlg.fromDate
            tillDate = dlg.tillDate
            loadJournalDetails()
        End If
        End Using
    End Sub
   
    ''' <summary>
    ''' Sums the Cr cells of the grid rows for one filter: "all" takes every row, while pl, sl and
    ''' gl take rows whose hidden Ledger value is 2, 3 and 1. Empty Cr cells are skipped, and any
    ''' other filter text gives 0. The function name holds the running total, e.g. Cr cells 100,
    ''' empty and 25.50 give 125.50.
    ''' </summary>
    Private Function paid(ByVal ledger As String) As Decimal
        Dim count As Integer
        For count = 0 To dgvJournal.Rows.Count - 1
            If ledger = "all" Then
                If dgvJournal.Rows(count).Cells("Cr").Value <> "" Then
                    paid = CDec(dgvJournal.Rows(count).Cells("Cr").Value) + paid
                End If
            ElseIf ledger = "pl" And dgvJournal.Rows(count).Cells("Ledger").Value = 2 Then
                If dgvJournal.Rows(count).Cells("Cr").Value <> "" Then
                    paid = CDec(dgvJournal.Rows(count).Cells("Cr").Value) + paid
                End If
            ElseIf ledger = "sl" And dgvJournal.Rows(count).Cells("Ledger").Value = 3 Then
                If dgvJournal.Rows(count).Cells("Cr").Value <> "" Then
                    paid = CDec(dgvJournal.Rows(count).Cells("Cr").Value) + paid
                End If
            ElseIf ledger = "gl" And dgvJournal.Rows(count).Cells("Ledger").Value = 1 Then
                If dgvJournal.Rows(count).Cells("Cr").Value <> "" Then
                    paid = CDec(dgvJournal.Rows(count).Cells("Cr").Value) + paid
                End If
            End If

        Next

    End Function
    ''' <summary>
    ''' Same as paid but over the Dr column with the same filters, so received("all") minus
    ''' paid("all") is the net movement of the loaded rows.
    ''' </summary>
    Private Function received(ByVal ledger As String) As Decimal
        Dim count As Integer
        For count = 0 To dgvJournal.Rows.Count - 1
            If ledger = "all" Then
                If dgvJournal.Rows(count).Cells("Dr").Value <> "" Then
                    received = CDec(dgvJournal.Rows(count).Cells("Dr").Value) + received
                End If
            ElseIf ledger = "pl" And dgvJournal.Rows(count).Cells("Ledger").Value = 2 Then
                If dgvJournal.Rows(count).Cells("Dr").Value <> "" Then
                    received = CDec(dgvJournal.Rows(count).Cells("Dr").Value) + received
                End If
            ElseIf ledger = "sl" And dgvJournal.Rows(count).Cells("Ledger").Value = 3 Then
                If dgvJournal.Rows(count).Cells("Dr").Value <> "" Then
                    received = CDec(dgvJournal.Rows(count).Cells("Dr").Value) + received
                End If
            ElseIf ledger = "gl" And dgvJournal.Rows(count).Cells("Ledger").Value = 1 Then
                If dgvJournal.Rows(count).Cells("Dr").Value <> "" Then
                    received = CDec(dgvJournal.Rows(count).Cells("Dr").Value) + received
                End If
            End If

        Next
    End Function
    ''' <summary>
    ''' Scrolls to and selects the 1-based row number typed in the box, e.g. 5 selects grid row
    ''' index 4; numbers above the row count are ignored.
    ''' </summary>
    Private Sub btnGetRowJournal_Click(sender As System.Object, e As System.EventArgs)
        If SharedFunctions.WholeNumber.valid(txtCurrentRowJournal.Text) Then
            Dim CRow As Integer = CInt(txtCurrentRowJournal.Text)
            If CRow <= dgvJournal.Rows.Count Then
                dgvJournal.FirstDisplayedScrollingRowIndex = CRow - 1
                dgvJournal.CurrentCell = dgvJournal.Rows(CRow - 1).Cells(0)
                journalCaptionText()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Keeps the row caption in step with a selection made by mouse.
    ''' </summary>
    Private Sub dgvJournal_Click(sender As System.Object, e As System.EventArgs) Handles dgvJournal.Click
        journalCaptionText()
    End Sub
    ''' <summary>
    ''' Moves the current cell up one row, which also moves the full-row selection; nothing happens
    ''' at the first row or when nothing is selected.
    ''' </summary>
    Private Sub btnPreviousJournal_Click(sender As System.Object, e As System.EventArgs)
        If dgvJournal.SelectedRows.Count <= 0 Then
            Exit Sub
        End If
        If dgvJournal.SelectedRows(0).Index <= 0 Then
            Exit Sub
        End If
        dgvJournal.CurrentCell = dgvJournal.Rows(dgvJournal.CurrentCell.RowIndex - 1).Cells(0)
        journalCaptionText()
    End Sub
    ''' <summary>
    ''' Moves the current cell down one row; nothing happens at the last row or when nothing is
    ''' selected.
    ''' </summary>
    Private Sub btnNextJournal_Click(sender As System.Object, e As System.EventArgs)
        If dgvJournal.SelectedRows.Count <= 0 Then
            Exit Sub
        End If
        If dgvJournal.SelectedRows(0).Index >= dgvJournal.Rows.Count - 1 Then
            Exit Sub
        End If
        dgvJournal.CurrentCell = dgvJournal.Rows(dgvJournal.CurrentCell.RowIndex + 1).Cells(0)
        journalCaptionText()
    End Sub
    ''' <summary>
    ''' Shows the first selected row as a 1-based number, e.g. "Row 3 of 40", or 0 when nothing is
    ''' selected.
    ''' </summary>
    Private Sub journalCaptionText()
        Dim CRow As Integer = -1
        If dgvJournal.SelectedRows.Count > 0 Then
            CRow = dgvJournal.SelectedRows(0).Index
        End If
        lblRowJournal.Text = "Row " + (CRow + 1).ToString + " of " + dgvJournal.Rows.Count.ToString
        txtCurrentRowJournal.Text = (CRow + 1).ToString
    End Sub
    ''' <summary>
    ''' Opens the ledger window only for rows whose Ledger value is 1, passing the row's account ID
    ''' and name; other ledger values do nothing.
    ''' </summary>
    Private Sub dgTransactions_DoubleClick(sender As System.Object, e As System.EventArgs) Handles dgvJournal.DoubleClick
        If dgvJournal.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        Select Case dgvJournal.SelectedRows(0).Cells("Ledger").Value
            Case 1
                'gl ledger account
                Dim dlg As New GeneralLedgerWindow
                dlg.UserS = m_UserS
                dlg.m_AccountID = dgvJournal.SelectedRows(0).Cells("AccountID").Value
                dlg.m_AccountName = dgvJournal.SelectedRows(0).Cells("Account").Value
                dlg.ShowDialog()
                If dlg.DialogResult = True Then
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Opens the posting dialog only if some row has Posted False and Ledger 2 or 3; unposted rows
    ''' of ledger 1 alone never open it. The dialog gets the bound table and the ledger code cb, and
    ''' unless it sets cancel the grid is reloaded so the Posted flags are refreshed.
    ''' </summary>
    Private Sub btnTransferToGeneralLedger_Click(sender As System.Object, e As System.EventArgs)
        Dim available As Boolean = False
        Dim count As Integer
        For count = 0 To dgvJournal.Rows.Count - 1
            If dgvJournal.Rows(count).Cells("Posted").Value = False And dgvJournal.Rows(count).Cells("Ledger").Value = 2 Then
                available = True
                Exit For
            ElseIf dgvJournal.Rows(count).Cells("Posted").Value = False And dgvJournal.Rows(count).Cells("Ledger").Value = 3 Then
                available = True
                Exit For
            End If

        Next
        If available = False Then
            System.Windows.Forms.MessageBox.Show("No transactions to be posted in this period", Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If
        Using dlg As New frmSIJglPostDLG
        dlg.Text = "Post to General Ledger"
        dlg.UserID = My.Settings.UserID
        dlg.Ledger = "cb"
        dlg.UserS = m_UserS
        dlg.dtTransactions = CType(dgvJournal.DataSource, DataTable)
        If dlg.ShowDialog Then
            If dlg.cancel Then
                Exit Sub
            End If
            loadJournalDetails()
        End If
        End Using
    End Sub
    ''' <summary>
    ''' Marks Backspace as handled wherever this handler is attached, so the key goes no further.
    ''' </summary>
    Private Sub BackKey_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Back Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Saves the current selection so the next Page_Loaded can restore it.
    ''' </summary>
    Private Sub Page_UnLoaded(sender As System.Object, e As System.EventArgs)
        saveIndexes()
    End Sub
  
    ''' <summary>
    ''' Writes the combo index and its matching AccountID as strings under the per-user registry
    ''' key, creating the key path when it is missing; Page_Loaded reads back only the index. Each
    ''' write has its own Try, so a failure in one does not stop the other, and errors are ignored.
    ''' </summary>
    Private Sub saveIndexes()
        Try
            Dim key As RegistryKey
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\BCJ", True)
            If key IsNot Nothing Then
                key.SetValue("bankaccount", cmbBankAccount.SelectedIndex.ToString)
                key.Close()
            Else
                Dim key1 As RegistryKey
                ' Registry key names are not case-sensitive, so Software here and SOFTWARE above
                ' name the same key.
                key1 = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim key2 As RegistryKey
                ' CreateSubKey also opens the key if it already exists.
                key2 = key1.CreateSubKey("Beltevex")
                Dim key3 As RegistryKey
                key3 = key2.CreateSubKey("BCJ")
                key3.SetValue("bankaccount", cmbBankAccount.SelectedIndex.ToString)
                key3.Close()
                key2.Close()
                key1.Close()
            End If
        Catch ex As Exception

        End Try
        Try
            Dim key As RegistryKey
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\BCJ", True)
            If key IsNot Nothing Then
                ' A selected index of -1 makes this row lookup throw, and the Catch then skips
                ' saving the ID.
                key.SetValue("bankaccountID", dtGLBankFilter.Rows(cmbBankAccount.SelectedIndex)("AccountID").ToString)
                key.Close()
            Else
                Dim key1 As RegistryKey
                key1 = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim key2 As RegistryKey
                key2 = key1.CreateSubKey("Beltevex")
                Dim key3 As RegistryKey
                key3 = key2.CreateSubKey("BCJ")
                key3.SetValue("bankaccountID", dtGLBankFilter.Rows(cmbBankAccount.SelectedIndex)("AccountID").ToString)
                key3.Close()
                key2.Close()
                key1.Close()
            End If
        Catch ex As Exception

        End Try

    End Sub

End Class
