' Lets a user pay a supplier's outstanding invoices from a bank account, using remote services
' reached through locationURI. Page_Loaded reads the bank account from the registry, shows its
' balance, builds the grid and the allocation table, and restores the search history before
' searching for the first history entry. Choosing an account refreshes its balance and loads its
' outstanding invoices into dgvPreview. The user picks a payment mode, then payInvoice spreads the
' total over invoices as rows in dtTotals, and btnPost_Click sends the journal entries. The lf
' flag mutes selection handlers while combo boxes are refilled, and the text of txtCaptionText
' holds the payment status ("Preview", "Payment", "ReversePayment", "UseBalance", "Payment Saved")
' that gates every step.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports SharedFunctions


Partial Public Class acc_bank_pl_pay_page
    ''' <summary>
    ''' Session value supplied by the caller and passed, with My.Settings.UserID, to every remote
    ''' call and dialog. Page_Loaded already uses it through ledgerBal, so it has to be set before
    ''' the page loads.
    ''' </summary>
    Dim m_UserS As String

    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property


    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"

    ''' <summary>
    ''' Holds the outstanding-invoice result of getOsInvoices; its first table is the grid's
    ''' DataSource, and clearPayments accepts the grid edits against it.
    ''' </summary>
    Dim dsInvoices As New System.Data.DataSet
    ''' <summary>
    ''' Gate flag: 0 while cmbAccountIDs or cmbSearchIndex are being refilled, so their
    ''' SelectionChanged handlers and getOsInvoices do nothing; 1 otherwise. It starts at 0 and is
    ''' first set to 1 by findIndex or at the end of Page_Loaded.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' Index of the next grid row to print. It is reset to 0 before each print job and kept across
    ''' PrintPage calls, so each page continues where the previous one stopped.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Page number of the current print job, reset with lp and raised once per printed page.
    ''' </summary>
    Dim pc As Integer
    ''' <summary>
    ''' One row per invoice allocated in the current payment, keyed by TransactionID. It is summed
    ''' for the running totals, listed in cmbInvoices, and handed whole to PostandUpdateAmtPaid when
    ''' posting.
    ''' </summary>
    Dim dtTotals As New DataTable
    ''' <summary>
    ''' Payment method code plus the user's reference, joined by a hyphen in btnSelectPayMode_Click;
    ''' for example method index 2 and reference 1001 give "CQ-1001".
    ''' </summary>
    Private PayReference As String = ""
    ''' <summary>
    ''' Account rows behind cmbAccountIDs, in the same order, so the combo's SelectedIndex is used
    ''' directly as a row index. Columns read here include AccountID, AccountName, CurrencySymbol,
    ''' CurrencyID, ConversionRate, Row, Count, Prefix and Bal.
    ''' </summary>
    Private dtIndex As New System.Data.DataTable
    ''' <summary>
    ''' Bank account that payments are drawn from. It is read from the registry on load and set to 0
    ''' by ledgerBal when no single balance row comes back; btnPost_Click refuses to post while it
    ''' is 0.
    ''' </summary>
    Private bankAccountID As Integer

    ''' <summary>
    ''' Order matters: bankAccountID must be read before statBarSettings looks up the bank balance,
    ''' the allocation schema must exist before any payment is made, and the history must be loaded
    ''' before its first entry is searched.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Dim key As RegistryKey
            ' Reads the bank account chosen elsewhere from the per-user settings key. A missing
            ' value falls back to "0", which converts to account 0 and later blocks posting.
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\BCJ", True)
            If Not key Is Nothing Then
                bankAccountID = key.GetValue("bankaccountID", "0")
            End If
            key.Close()
        Catch ex As Exception
        End Try

        tableSchema()
        statBarSettings()
        setdgvPreview_Style()
        loadSearchHistory()

        Try
            Dim key As RegistryKey
            ' The search mode saved by saveIndexes sits under a subkey named after this page.
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
            If Not key Is Nothing Then
                Dim a As Integer = key.GetValue("filter", 0)
                key.Close()
                ' Any nonzero stored value means "search by name"; saveIndexes writes -1 for a
                ' ticked box, so the test is against zero rather than one.
                chkSearchBy.IsChecked = (a <> 0)
            End If
        Catch ex As Exception
        End Try

        ' The most recent history entry is searched at once, so the page opens on the last account
        ' used. On success findIndex itself sets lf to 1 and loads the invoices.
        If cmbSearchIndex.Items.Count > 0 Then findIndex(cmbSearchIndex.Items(0).ToString)
        ' Enables the selection handlers even when there was no history, or when the search found
        ' nothing or failed.
        lf = 1


    End Sub


    ''' <summary>
    ''' Only refreshes the bank balance and bank account labels through ledgerBal; any exception
    ''' from that refresh is reported with the page title.
    ''' </summary>
    Private Sub statBarSettings()
        Try

            If Not ledgerBal() Then Exit Sub

        Catch ex As Exception

            Dim ErrorString As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)

        End Try
    End Sub

    ''' <summary>
    ''' Opens the connection admin dialog modally and disposes it afterwards; the dialog result is
    ''' not used here.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim frm_con As New frmAdmin
        If frm_con.ShowDialog() = Windows.Forms.DialogResult.OK Then
        End If
        frm_con.Dispose()
    End Sub

    ''' <summary>
    ''' Returns to the previous page when navigation history allows it, otherwise goes to
    ''' HomePage.xaml relative to the application.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim curNav = Windows.Navigation.NavigationService.GetNavigationService(Me)
                curNav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Ends the whole application, not just this page.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As EventArgs)
        Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As Object, ByVal e As EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim aForm As New frmAbout
        aForm.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        getHelpFile()
    End Sub

    ''' <summary>
    ''' Sends the page's navigation host to the manual address held in settings; any failure, such
    ''' as a malformed address, is reported rather than thrown.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim curNav = Windows.Navigation.NavigationService.GetNavigationService(Me)
            curNav.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception

            Dim ErrorString As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)

        End Try
    End Sub

    ''' <summary>
    ''' Behaves like mnuClose_Click: back in history when possible, else to HomePage.xaml.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim curNav = Windows.Navigation.NavigationService.GetNavigationService(Me)
                curNav.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If


        Catch ex As Exception

            Dim ErrorString As String = Me.Title & " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)

        End Try
    End Sub

    ''' <summary>
    ''' Printing is only offered when at least one printer is installed; otherwise the user gets a
    ''' message and nothing is printed.
    ''' </summary>
    Private Sub btnPrintDatatable_Click(ByVal sender As Object, ByVal e As EventArgs)
        If Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", , Me.Title)
            Exit Sub
        Else
            Call stdprint()
        End If
        Exit Sub
    End Sub

    Private Sub stdprint()
        setdgvPreview_Print()
    End Sub

    ''' <summary>
    ''' A new landscape PrintDocument is built for each job, so the PrintPage handler is attached
    ''' only once per document. lp and pc are reset only when the dialog returns OK, so each
    ''' confirmed job starts at grid row 0 and page 1.
    ''' </summary>
    Private Sub setdgvPreview_Print()

        Dim pd As Drawing.Printing.PrintDocument = New Drawing.Printing.PrintDocument()

        pd.DefaultPageSettings.Landscape = True
        pd.DocumentName = Me.Title
        AddHandler pd.PrintPage, AddressOf dgvPreview_Print
        Dim pdialog As New Windows.Forms.PrintDialog()
        pdialog.Document = pd
        Dim result As Windows.Forms.DialogResult = pdialog.ShowDialog()

        If result = Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            pd.Print()
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Called once per printed page. It draws a heading block, a row of column headers, then as
    ''' many grid rows as fit from lp onward, and sets HasMorePages so the print system calls it
    ''' again until every row is printed.
    ''' </summary>
    Private Sub dgvPreview_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim f10b As New Drawing.Font("Times New Roman", 14, Drawing.FontStyle.Bold)
        Dim f10 As New Drawing.Font("Arial", 10)
        Dim fsm As New Drawing.Font("Arial", 7)
        Try


            Dim numColumnstoprint As Integer
            Dim x As Single = e.MarginBounds.Left
            Dim y As Single = e.MarginBounds.Top
            Dim dCellHeightsm As Single = fsm.GetHeight(e.Graphics)
            Dim dCellHeight As Single = f10.GetHeight(e.Graphics)
            Dim i As Integer
            Dim idx As Integer
            Dim intEntity As Integer
            Dim strCurrencySymbol As String

            ' Heading: account name in bold, then the page title, then the selected supplier
            ' account, each line moving y down by one or two font heights.
            e.Graphics.DrawString(My.Settings.AccountName, f10b, Drawing.Brushes.Black, x, y)
            y += dCellHeight
            y += dCellHeight
            e.Graphics.DrawString(Me.Title, f10, Drawing.Brushes.Black, x, y)
            y += dCellHeight
            y += dCellHeightsm
            e.Graphics.DrawString("account: " & cmbAccountIDs.Text, fsm, Drawing.Brushes.Black, x, y)
            y += dCellHeight

            ' With no supplier selected only the heading is drawn; HasMorePages keeps its default
            ' False, so the job ends after this page.
            idx = cmbAccountIDs.SelectedIndex
            If idx < 0 Then Exit Sub
            Dim glExtTrans As New rem_gen.glExtTransactionsdata

            ' Same day filter as getOsInvoices: 0, 30, 60 or 90 days, and 0 when no radio button
            ' is checked.
            If RadioODaysMore.IsChecked Then
                intEntity = 0
            ElseIf Radio30DaysMore.IsChecked Then
                intEntity = 30
            ElseIf Radio60DaysMore.IsChecked Then
                intEntity = 60
            ElseIf Radio90DaysMore.IsChecked Then
                intEntity = 90
            End If
            strCurrencySymbol = dtIndex.Rows(idx).Item("CurrencySymbol")

            e.Graphics.DrawString("filter  More than Days: " & intEntity.ToString & "  Outstanding Value: " & strCurrencySymbol & " " & txtOutstanding.Text, fsm, Drawing.Brushes.Black, x, y)
            y += dCellHeight
            Dim pntTopLeft As New Drawing.Point(e.MarginBounds.Left, y)
            Dim pntTopRight As New Drawing.Point(e.MarginBounds.Right, y)
            e.Graphics.DrawLine(Drawing.Pens.Black, pntTopLeft, pntTopRight)
            y += dCellHeightsm

            'Determine the width of each column.
            numColumnstoprint = 0
            ' Only visible columns share the width, so the hidden ConversionRate, Tax, Shipping,
            ' TransactionID and Net columns take no space. With the eight visible columns and a
            ' margin width of 1000, each column gets 125.
            For i = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(i).Visible Then numColumnstoprint += 1
            Next i
            Dim ColumnWidth As Integer = (e.MarginBounds.Right - e.MarginBounds.Left) _
            / numColumnstoprint

            'Print the column headers.


            Dim ss As New Drawing.StringFormat
            ss.Trimming = Drawing.StringTrimming.EllipsisCharacter

            ' Column headers are drawn in the small font, each clipped to its column rectangle and
            ' trimmed with an ellipsis when too long.
            For i = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(i).Visible Then
                    Dim rectf As New Drawing.RectangleF(x, y, ColumnWidth, dCellHeightsm)
                    e.Graphics.DrawString( _
                        dgvPreview.Columns(i).HeaderText.ToString(), _
                        fsm, Drawing.Brushes.Black, rectf, ss)
                    x += rectf.Width
                End If
            Next i

            y += dCellHeight

            x = e.MarginBounds.Left

            'Print the column data.
            Dim rowsPerPage As Single
            ' Each grid row uses two small-font heights, and 25 units above the bottom margin are
            ' kept free for the footer. For example, bottom 1000, y 200 and height 10 give (1000 -
            ' 25 - 200) / 20 = 38.75, which rounds to 39 rows.
            rowsPerPage = CInt((e.MarginBounds.Bottom - 25 - y) / (dCellHeightsm + dCellHeightsm))


            For j As Integer = 0 To rowsPerPage - 1
                ' lp runs across pages, so the loop stops as soon as the last grid row is printed,
                ' even partway through a page.
                If lp = dgvPreview.Rows.Count Then Exit For
                For i = 0 To dgvPreview.Columns.Count - 1

                    If dgvPreview.Columns(i).Visible = True Then

                        Dim rect As New Drawing.RectangleF(x, y, ColumnWidth, dCellHeightsm)

                        ' Every column except the last is trimmed with an ellipsis; the last
                        ' column is drawn untrimmed.
                        If i < dgvPreview.Columns.Count - 1 Then
                            ss.Trimming = Drawing.StringTrimming.EllipsisCharacter
                        Else
                            ss.Trimming = Drawing.StringTrimming.None
                        End If

                        ' Date cells are parsed from their formatted text and redrawn as short
                        ' dates. Empty dates are skipped so Date.Parse never sees an empty string.
                        If dgvPreview.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvPreview.Rows(lp).Cells(i).FormattedValue) <> "" Then

                            e.Graphics.DrawString( _
                                Date.Parse(dgvPreview.Rows(lp).Cells(i).FormattedValue.ToString).ToShortDateString, _
                                fsm, Drawing.Brushes.Black, rect, ss)
                        Else

                            e.Graphics.DrawString( _
                                dgvPreview.Rows(lp).Cells(i).FormattedValue.ToString(), _
                                fsm, Drawing.Brushes.Black, rect, ss)
                        End If

                        x += rect.Width
                    End If
                Next i
                y += dCellHeightsm
                y += dCellHeightsm
                x = e.MarginBounds.Left
                lp = lp + 1
            Next j

            ' A True value here makes the print system raise PrintPage again, and the next call
            ' resumes from lp.
            If lp < dgvPreview.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' Footer: a rule 15 units above the bottom margin, then the page number at the right
            ' and the print time and user name at the left, both on the bottom margin.
            pntTopLeft = New Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            pntTopRight = New Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Drawing.Pens.Black, pntTopLeft, pntTopRight)

            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, fsm, Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " _
            & Now() & "  Printed by: " & My.Settings.UserName, fsm, Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ss.Dispose()

        Catch ex As Exception
            Dim ErrorString As String = Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)
        Finally
            ' The three fonts are disposed in Finally, so they are released even when drawing
            ' throws.
            f10b.Dispose()
            f10.Dispose()
            fsm.Dispose()
        End Try
    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As Object, ByVal e As EventArgs)
        stdexcel()
    End Sub

    ''' <summary>
    ''' Passes the invoice table bound to the grid to the shared Excel export, with empty
    ''' particulars.
    ''' </summary>
    Private Sub stdexcel()
        Const particulars As String = ""
        Dim exp As New pmsPrintFunctions.ExcelPrintData
        exp.CopyToExcel(dgvPreview.DataSource, particulars)
    End Sub

    ''' <summary>
    ''' Defines the allocation table that payInvoice fills and the posting code sends. Column names
    ''' are fixed: adding a name that already exists throws, so this expects the table's initial
    ''' empty schema.
    ''' </summary>
    Private Sub tableSchema()
        dtTotals.Columns.Add("TransactionID", GetType(Integer))
        dtTotals.Columns.Add("AccountID", GetType(Integer))
        dtTotals.Columns.Add("Discount", GetType(Decimal))
        dtTotals.Columns.Add("ConversionRate", GetType(Decimal))
        dtTotals.Columns.Add("TotalPaid", GetType(Decimal))
        dtTotals.Columns.Add("Remaining", GetType(Decimal))
        dtTotals.Columns.Add("InvoiceNo", GetType(String))
        dtTotals.Columns.Add("JournalName", GetType(String))
        ' cmbInvoices shows the InvoiceNo text of each allocation. The add and adjust functions
        ' write the amount into that text, so the combo doubles as a running list of what has been
        ' allocated.
        cmbInvoices.DisplayMemberPath = "InvoiceNo"
        cmbInvoices.ItemsSource = dtTotals.DefaultView
    End Sub

    ''' <summary>
    ''' Asks the remote accounts service for the bank account's balance. Exactly one row fills the
    ''' two labels; any other row count marks both as not available and sets bankAccountID to 0,
    ''' which stops posting until a valid account is configured.
    ''' </summary>
    Private Function ledgerBal() As Boolean
        Try
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
            Dim GLAS As rem_gen.IglAccountsform = CType(Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)
            Dim ds As New rem_gen.glExtTransactionsdata

            ds.AccountID = bankAccountID
            Dim dt As New DataTable
            dt = GLAS.loadAccountBalance(ds, My.Settings.UserID, m_UserS).Copy

            If dt.Rows.Count = 1 Then
                ' For example prefix "Dr", symbol "$" and balance 1234.5 give "Balance: Dr $
                ' 1,234.50"; the N2 grouping follows the current culture.
                lblBankBalance.Text = "Balance: " + dt.Rows(0).Item("BalancePrefix") + " " + My.Settings.CurrencySymbol + " " + CDec(dt.Rows(0).Item("Balance")).ToString("N2")
                lblSelectedBankAccount.Text = "Bank Account: " + bankAccountID.ToString + "  " + dt.Rows(0).Item("AccountName")
            Else
                lblBankBalance.Text = "Balance:   not available"
                lblSelectedBankAccount.Text = "Bank Account: " + bankAccountID.ToString + "  not available"
                bankAccountID = 0
            End If

            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

        Catch ex As Exception
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
            Dim ErrorString As String = Title + ",  Error - unable to get bank account details "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)
        End Try
    End Function

    ''' <summary>
    ''' Reads the search history file saved by saveIndexes, one entry per line, into cmbSearchIndex
    ''' in file order. A missing file lands in the catch block and is reported, leaving the history
    ''' empty.
    ''' </summary>
    Private Sub loadSearchHistory()

        Try
            Dim reader As IO.StreamReader
            reader = New IO.StreamReader(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", True)
            Do Until reader.Peek = -1
                cmbSearchIndex.Items.Add(reader.ReadLine)
            Loop
            reader.Close()
        Catch ex As Exception

            Dim ErrorString As String = Me.Title & " , Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, False)

        End Try
    End Sub

    ''' <summary>
    ''' Sets up the hosted WinForms grid as read-only, full-row-select, with explicit columns only.
    ''' Code elsewhere reads cells by column Name (Remaining, Paid, TransactionID, OriginalAmount,
    ''' ConversionRate, Tax, Shipping, Date, InvoiceNo, AccountID), so renaming a column breaks
    ''' payments, printing and details.
    ''' </summary>
    Private Sub setdgvPreview_Style()
        With dgvPreview
            .EditMode = Windows.Forms.DataGridViewEditMode.EditOnEnter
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
            .DefaultCellStyle.SelectionForeColor = Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
            ' With auto-generation off, only the columns added below appear, each bound by
            ' DataPropertyName to a column of the invoice table that loadOsInvoices returns.
            .AutoGenerateColumns = False
            ' In Fill mode the FillWeight values share the width in proportion; for example the
            ' Name column at 130 is about 1.6 times as wide as the Date column at 80.
            .AutoSizeColumnsMode = Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            .RowHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Drawing.Color.Silver

            Dim datecolTextBoxColumn As Windows.Forms.DataGridViewTextBoxColumn
            datecolTextBoxColumn = New Windows.Forms.DataGridViewTextBoxColumn
            datecolTextBoxColumn.DataPropertyName = "Date"
            datecolTextBoxColumn.Name = "Date"
            datecolTextBoxColumn.HeaderText = "Date"
            datecolTextBoxColumn.DefaultCellStyle.Format = "d"
            datecolTextBoxColumn.FillWeight = 80
            .Columns.Add(datecolTextBoxColumn)
            Dim acccolTextBoxColumn As Windows.Forms.DataGridViewTextBoxColumn
            acccolTextBoxColumn = New Windows.Forms.DataGridViewTextBoxColumn
            acccolTextBoxColumn.DataPropertyName = "AccountID"
            acccolTextBoxColumn.Name = "AccountID"
            acccolTextBoxColumn.HeaderText = "Account"
            acccolTextBoxColumn.FillWeight = 80
            .Columns.Add(acccolTextBoxColumn)
            Dim frmcolTextBoxColumn As Windows.Forms.DataGridViewTextBoxColumn
            frmcolTextBoxColumn = New Windows.Forms.DataGridViewTextBoxColumn
            ' The column bound to AccountName is named "Account", which is the name used for it
            ' when reading cells.
            frmcolTextBoxColumn.DataPropertyName = "AccountName"
            frmcolTextBoxColumn.Name = "Account"
            frmcolTextBoxColumn.HeaderText = "Name"
            frmcolTextBoxColumn.FillWeight = 130
            .Columns.Add(frmcolTextBoxColumn)
            Dim InvoiceNocolTextBoxColumn As Windows.Forms.DataGridViewTextBoxColumn
            InvoiceNocolTextBoxColumn = New Windows.Forms.DataGridViewTextBoxColumn
            InvoiceNocolTextBoxColumn.DataPropertyName = "InvoiceNo"
            InvoiceNocolTextBoxColumn.Name = "InvoiceNo"
            InvoiceNocolTextBoxColumn.HeaderText = "Invoice"
            InvoiceNocolTextBoxColumn.FillWeight = 85
            .Columns.Add(InvoiceNocolTextBoxColumn)
            Dim OriginalcolTextBoxColumn As Windows.Forms.DataGridViewTextBoxColumn
            OriginalcolTextBoxColumn = New Windows.Forms.DataGridViewTextBoxColumn
            OriginalcolTextBoxColumn.DataPropertyName = "OriginalAmount"
            OriginalcolTextBoxColumn.Name = "OriginalAmount"
            OriginalcolTextBoxColumn.HeaderText = "Original"
            OriginalcolTextBoxColumn.FillWeight = 100
            .Columns.Add(OriginalcolTextBoxColumn)
            Dim RemainingcolTextBoxColumn As Windows.Forms.DataGridViewTextBoxColumn
            RemainingcolTextBoxColumn = New Windows.Forms.DataGridViewTextBoxColumn
            RemainingcolTextBoxColumn.DataPropertyName = "Remaining"
            RemainingcolTextBoxColumn.Name = "Remaining"
            RemainingcolTextBoxColumn.HeaderText = "Remaining"
            RemainingcolTextBoxColumn.FillWeight = 100
            .Columns.Add(RemainingcolTextBoxColumn)
            Dim PaidcolTextBoxColumn As Windows.Forms.DataGridViewTextBoxColumn
            PaidcolTextBoxColumn = New Windows.Forms.DataGridViewTextBoxColumn
            PaidcolTextBoxColumn.DataPropertyName = "Paid"
            PaidcolTextBoxColumn.Name = "Paid"
            PaidcolTextBoxColumn.HeaderText = "Paid"
            PaidcolTextBoxColumn.FillWeight = 100
            .Columns.Add(PaidcolTextBoxColumn)


            Dim DayscolTextBoxColumn As Windows.Forms.DataGridViewTextBoxColumn
            DayscolTextBoxColumn = New Windows.Forms.DataGridViewTextBoxColumn
            DayscolTextBoxColumn.DataPropertyName = "Days"
            DayscolTextBoxColumn.Name = "Days"
            DayscolTextBoxColumn.HeaderText = "Days"
            DayscolTextBoxColumn.FillWeight = 80
            .Columns.Add(DayscolTextBoxColumn)
            Dim ConversionRatecolTextBoxColumn As Windows.Forms.DataGridViewTextBoxColumn
            ConversionRatecolTextBoxColumn = New Windows.Forms.DataGridViewTextBoxColumn
            ConversionRatecolTextBoxColumn.DataPropertyName = "ConversionRate"
            ConversionRatecolTextBoxColumn.Name = "ConversionRate"
            ConversionRatecolTextBoxColumn.HeaderText = "Rate"
            ' The hidden columns still carry values that the code reads: the conversion rate for
            ' allocations and write-downs, Tax and Shipping for the invoice details dialog, and
            ' TransactionID to key allocations.
            ConversionRatecolTextBoxColumn.Visible = False
            .Columns.Add(ConversionRatecolTextBoxColumn)
            Dim taxcolTextBoxColumn As Windows.Forms.DataGridViewTextBoxColumn
            taxcolTextBoxColumn = New Windows.Forms.DataGridViewTextBoxColumn
            taxcolTextBoxColumn.DataPropertyName = "Tax"
            taxcolTextBoxColumn.Name = "Tax"
            taxcolTextBoxColumn.Visible = False
            .Columns.Add(taxcolTextBoxColumn)
            Dim shippingcolTextBoxColumn As Windows.Forms.DataGridViewTextBoxColumn
            shippingcolTextBoxColumn = New Windows.Forms.DataGridViewTextBoxColumn
            shippingcolTextBoxColumn.DataPropertyName = "Shipping"
            shippingcolTextBoxColumn.Name = "Shipping"
            shippingcolTextBoxColumn.Visible = False
            .Columns.Add(shippingcolTextBoxColumn)
            Dim TransactionIDCL As Windows.Forms.DataGridViewTextBoxColumn
            TransactionIDCL = New Windows.Forms.DataGridViewTextBoxColumn
            TransactionIDCL.DataPropertyName = "TransactionID"
            TransactionIDCL.Name = "TransactionID"
            TransactionIDCL.Visible = False
            .Columns.Add(TransactionIDCL)
            Dim netcolTextBoxColumn As Windows.Forms.DataGridViewTextBoxColumn
            netcolTextBoxColumn = New Windows.Forms.DataGridViewTextBoxColumn
            netcolTextBoxColumn.DataPropertyName = "Net"
            netcolTextBoxColumn.Name = "Net"
            netcolTextBoxColumn.Visible = False
            .Columns.Add(netcolTextBoxColumn)
        End With
    End Sub

    ''' <summary>
    ''' Marks the event handled only once the page has finished refilling its combos.
    ''' </summary>
    Private Sub cmbSearchFilter_SelectionChanged(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If lf = 0 Then Exit Sub
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Shows the selected account's position and balance from its dtIndex row; Row and Count come
    ''' from the search service. It returns False when nothing is selected, because Exit Function
    ''' leaves the default result, and also on a read error.
    ''' </summary>
    Private Function indexBinding() As Boolean
        lblRowCount.Text = "Row 0 of 0"
        Dim idx As Integer
        idx = cmbAccountIDs.SelectedIndex
        If idx < 0 Then Exit Function
        Try
            lblRowCount.Text = "Row " & dtIndex.Rows(idx).Item("Row").ToString & " of " & dtIndex.Rows(idx).Item("Count").ToString
            ' For example prefix "Cr", symbol "$" and Bal 250 give "Balance: Cr $ 250.00".
            ' getBalance overwrites this label with fresher data later in the same refresh
            ' sequence.
            lblBalance.Text = "Balance: " + dtIndex.Rows(idx).Item("Prefix") + " " + dtIndex.Rows(idx).Item("CurrencySymbol") + " " + CDec(dtIndex.Rows(idx).Item("Bal")).ToString("N2")
        Catch ex As Exception

            Dim ErrorString As String = Title & " , Error  - unable to read account index  "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Pages past the loaded block of accounts. dir 0 asks for the block before the first loaded
    ''' account, and dir 1 for the block after the last one, keyed by AccountID or AccountName to
    ''' match the search mode. An empty result leaves the current block as it is.
    ''' </summary>
    Private Function loadNext(ByVal dir As Integer) As Boolean

        Try
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
            Dim adminSupplier As rem_gen.IadminSupplier = CType(Activator.GetObject(GetType(rem_gen.IadminSupplier), locationURI), rem_gen.IadminSupplier)

            Dim dtData As New DataTable
            Dim idx As Integer


            idx = cmbAccountIDs.SelectedIndex
            If idx < 0 Then Exit Function
            If dir = 0 Then
                idx = 0
            Else
                idx = cmbAccountIDs.Items.Count - 1
            End If
            If chkSearchBy.IsChecked = False Then
                ' The third argument tells the service which key is sent: 0 for AccountID, 1 for
                ' AccountName.
                dtData = adminSupplier.indexNext(dtIndex.Rows(idx).Item("AccountID"), dir, 0, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = True Then
                dtData = adminSupplier.indexNext(dtIndex.Rows(idx).Item("AccountName"), dir, 1, My.Settings.UserID, m_UserS).Copy
            End If

            If dtData.Rows.Count > 0 Then

                Dim i As Integer
                ' With lf at 0 the combo can be cleared and refilled without each change loading
                ' invoices; i starts at 0 and numbers the items in order.
                lf = 0
                dtIndex.Clear()
                ' Clone copies only the schema, and ImportRow then copies each row, so dtIndex and
                ' the combo items keep the same order.
                dtIndex = dtData.Clone
                cmbAccountIDs.Items.Clear()
                For Each row As DataRow In dtData.Rows
                    dtIndex.ImportRow(row)
                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(i, row.Item("AccountID"), row.Item("AccountName"), ""))
                    i = i + 1
                Next

                lf = 1
                ' Going forward selects the first account of the new block and going back selects
                ' the last one, so stepping looks continuous. lf is already 1, so this selection
                ' triggers the normal account refresh.
                If dir = 1 Then
                    cmbAccountIDs.SelectedIndex = 0
                ElseIf dir = 0 Then
                    cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1
                End If

                dtIndex.AcceptChanges()
            End If


        Catch ex As Exception

            Dim ErrorString As String = Title & " , Error  - unable to load index "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)
            Return False
        End Try

        Return True
    End Function

    Private Sub btnIndexFind_Click(ByVal sender As Object, ByVal e As EventArgs)

        findIndex(cmbSearchIndex.Text)
    End Sub

    ''' <summary>
    ''' Enter or Escape in the search box runs the search and stops the key from going further.
    ''' </summary>
    Private Sub cmbSearchIndex_Keydown(ByVal sender As Object, ByVal e As Input.KeyEventArgs)
        If e.Key = Input.Key.Escape Or e.Key = Input.Key.Escape Or e.Key = Input.Key.Enter Then
            Call findIndex(cmbSearchIndex.Text)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Picking a history entry searches it at once. The lf gate matters because findIndex
    ''' rearranges these items, which raises this event again.
    ''' </summary>
    Private Sub cmbSearchIndex_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs)
        If lf = 0 Then Exit Sub
        If e.AddedItems.Count > 0 Then
            findIndex(e.AddedItems.Item(0).ToString)
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Refresh order for a newly selected account: index labels, clear any allocations, balance,
    ''' then outstanding invoices. Allocations are cleared before the invoices are reloaded so none
    ''' from the previous account survives.
    ''' </summary>
    Private Sub cmbAccountIDs_SelectionChanged(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If lf = 0 Then Exit Sub
        indexBinding()
        clearPayments()
        getBalance()
        getOsInvoices()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Searches for whatever text is typed or shown in the account combo.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        findIndex(cmbAccountIDs.Text)
    End Sub

    Private Sub cmbAccountIDs_Keydown(ByVal sender As Object, ByVal e As Input.KeyEventArgs)
        If e.Key = Input.Key.Escape Or e.Key = Input.Key.Escape Or e.Key = Input.Key.Enter Then
            Call findIndex(cmbAccountIDs.Text)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Searches by name (type 1) with any text, or by ID (type 0), where text that IsNumeric
    ''' rejects is refused. When rows come back, dtIndex is replaced, the string moves to the top of
    ''' the history, and the account combo is rebuilt with lf at 0 and its first item selected. The
    ''' same four refresh steps as cmbAccountIDs_SelectionChanged are then run explicitly. No rows
    ''' gives a message and keeps the current state.
    ''' </summary>
    Private Sub findIndex(ByVal FindString As String)
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        Try

            Dim adminSupplier As rem_gen.IadminSupplier = CType(Activator.GetObject(GetType(rem_gen.IadminSupplier), locationURI), rem_gen.IadminSupplier)

            Dim dtData As New DataTable
            Dim i As Integer

            If chkSearchBy.IsChecked = True Then
                dtData = adminSupplier.indexFind(1, FindString, 1, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = False Then
                If Not IsNumeric(FindString) Then
                    Windows.Forms.MessageBox.Show("Value must be a whole number", "Index Search", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
                    Exit Sub
                End If
                dtData = adminSupplier.indexFind(0, FindString, 1, My.Settings.UserID, m_UserS).Copy
            End If

            If dtData.Rows.Count > 0 Then

                dtIndex.Clear()
                dtIndex = dtData.Copy
                lf = 0
                ' Moves the search string to the top without duplicates; for example history "20",
                ' "15" and a search for "15" gives "15", "20".
                If cmbSearchIndex.Items.Contains(FindString) Then cmbSearchIndex.Items.Remove(FindString)
                cmbSearchIndex.Items.Insert(0, FindString)
                cmbSearchIndex.Text = ""

                cmbAccountIDs.Items.Clear()

                For i = 0 To dtIndex.Rows.Count - 1
                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(i, dtIndex.Rows(i).Item("AccountID"), dtIndex.Rows(i).Item("AccountName"), "Index"))
                Next
                If cmbAccountIDs.Items.Count > 0 Then cmbAccountIDs.SelectedIndex = 0
                lf = 1
                indexBinding()
                clearPayments()
                getBalance()
                getOsInvoices()
                Exit Sub
            Else
                Windows.Forms.MessageBox.Show("Account not found.", Me.Title, Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            End If
        Catch ex As Exception

            Dim ErrorString As String = Title & " , Error  - unable to find value "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Moves back within the loaded block. At the first item it loads the previous block; with
    ''' nothing selected (-1) it does nothing.
    ''' </summary>
    Private Sub btnIndexPrevious_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim idx As Integer
        idx = cmbAccountIDs.SelectedIndex
        If idx > 0 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex - 1
        ElseIf idx = 0 Then
            loadNext(0)
        End If
    End Sub

    ''' <summary>
    ''' Moves forward within the block and loads the next block from the last item. With an empty
    ''' combo both values are -1, so loadNext(1) is called and returns at once because nothing is
    ''' selected.
    ''' </summary>
    Private Sub btnIndexNext_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim idx As Integer
        idx = cmbAccountIDs.Items.Count - 1
        If cmbAccountIDs.SelectedIndex < idx Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex + 1
        ElseIf cmbAccountIDs.SelectedIndex = idx Then
            loadNext(1)
        End If
    End Sub

    ''' <summary>
    ''' Opens the address dialog for the selected supplier with entity type 2; the dialog result is
    ''' not used here.
    ''' </summary>
    Private Sub btnModifyAddresses_Click(ByVal sender As Object, ByVal e As EventArgs)
        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim idx As Integer
        idx = cmbAccountIDs.SelectedIndex
        If idx < 0 Then Exit Sub

        Dim aForm As New frmAdrDetailsDLG
        aForm.UserID = My.Settings.UserID
        aForm.UserS = m_UserS
        aForm.AccountID = dtIndex.Rows(idx).Item("AccountID")
        aForm.AccountName = dtIndex.Rows(idx).Item("AccountName")
        aForm.EntityType = 2
        aForm.ShowDialog()
        If aForm.DialogResult = Windows.Forms.DialogResult.OK Then
        End If
        aForm.Dispose()
    End Sub

    Private Sub bntModifyPurchasePrice_Click(ByVal sender As Object, ByVal e As EventArgs)
        editContracts()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Opens the supplier prices and contracts dialog for the selected account, passing its
    ''' currency symbol; the result is not used here.
    ''' </summary>
    Private Sub editContracts()
        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim idx As Integer
        idx = cmbAccountIDs.SelectedIndex
        If idx < 0 Then Exit Sub
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        Dim aForm As New frmsuContractsDLG
        aForm.UserID = My.Settings.UserID
        aForm.UserS = m_UserS
        aForm.AccountID = dtIndex.Rows(idx).Item("AccountID")
        aForm.Text = "Supplier Prices / Contracts: " + dtIndex.Rows(idx).Item("AccountName")
        aForm.dgCurrentContracts.CaptionText = "Current Contracts"
        aForm.CurrencySymbol = dtIndex.Rows(idx).Item("CurrencySymbol")
        If aForm.ShowDialog = System.Windows.Forms.DialogResult.OK Then
        End If
        aForm.Dispose()
    End Sub

    ''' <summary>
    ''' Fetches the selected account's balance through glGetData (type 2) and writes the balance
    ''' label, adding the conversion rate when the account currency differs from the home currency.
    ''' It then reconciles the debit-balance option: a credit balance unticks it with a message, and
    ''' a debit balance with the option ticked sets the total payment to that balance and the status
    ''' to "UseBalance".
    ''' </summary>
    Private Sub getBalance()
        Dim idx As Integer
        idx = cmbAccountIDs.SelectedIndex
        If idx < 0 Then Exit Sub
        Dim GLget As New glGetData
        Dim dt As New DataTable
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        Try
            dt = GLget.getBalanceOnly(dtIndex.Rows(idx).Item("AccountID"), 2, My.Settings.UserID, m_UserS)

            Dim strConversion As String = ""

            If dtIndex.Rows(idx).Item("CurrencyID") <> My.Settings.CurrencyID Then
                ' For example a rate of 1.2345 formatted with "####.00" adds " @ 1.23".
                strConversion = " @ " + Format(dtIndex.Rows(idx).Item("ConversionRate"), "####.00")
            End If


            lblBalance.Text = "Balance   " + dt.Rows(0).Item("Prefix") + "  " + dtIndex.Rows(idx).Item("CurrencySymbol") + " " + CDec(dt.Rows(0).Item("Bal")).ToString("N2") + " " + strConversion

            ' The check box is tested as a nullable Boolean; only a ticked box makes these
            ' branches run.
            If dt.Rows(0).Item("Prefix") = "Cr" And chkDebitBalanceApply.IsChecked Then
                Windows.Forms.MessageBox.Show("Apply Debit Balance can only be used for a debit balance", "Supplier Payments", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
                chkDebitBalanceApply.IsChecked = False
            End If

            If dt.Rows(0).Item("Prefix") = "Dr" And chkDebitBalanceApply.IsChecked Then
                txtTotalPayment.Text = CDec(dt.Rows(0).Item("Bal")).ToString("N2")
                txtCaptionText.Text = "UseBalance"
                txtCaptionText.ToolTip = "Payment Status - Use Balance "
            End If
        Catch ex As Exception

            Dim ErrorString As String = Title & ",  Error - unable to load account balance "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)
        End Try
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' clearPayments unticks the debit-balance box, so its state is saved first and put back before
    ''' getBalance applies it or rejects it. The allocation fields are then refreshed for the
    ''' selected row.
    ''' </summary>
    Private Sub chkDebitBalanceApply_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim chk As Boolean = chkDebitBalanceApply.IsChecked
        clearPayments()
        chkDebitBalanceApply.IsChecked = chk
        If chkDebitBalanceApply.IsChecked = False Then txtCaptionText.Text = "Preview"
        getBalance()
        setInvoicesBind()
    End Sub

    ''' <summary>
    ''' Changing the day filter reloads the invoice list. Allocations are cleared first because they
    ''' refer to grid rows that are about to be replaced.
    ''' </summary>
    Private Sub RadioODaysMore_Click(ByVal sender As Object, ByVal e As EventArgs)
        clearPayments()
        getOsInvoices()
    End Sub

    Private Sub Radio30DaysMore_Click(ByVal sender As Object, ByVal e As EventArgs)
        clearPayments()
        getOsInvoices()
    End Sub

    Private Sub Radio60DaysMore_Click(ByVal sender As Object, ByVal e As EventArgs)
        clearPayments()
        getOsInvoices()
    End Sub

    Private Sub Radio90DaysMore_Click(ByVal sender As Object, ByVal e As EventArgs)
        clearPayments()
        getOsInvoices()
    End Sub

    ''' <summary>
    ''' Clicking a grid row refills the pay amount and discount fields for that row.
    ''' </summary>
    Private Sub dgvPreview_Click(ByVal sender As Object, ByVal e As EventArgs) Handles dgvPreview.Click
        setInvoicesBind()
    End Sub

    ''' <summary>
    ''' After sorting, the selected row may have moved, so the fields and the row position label are
    ''' refreshed.
    ''' </summary>
    Private Sub dgvPreview_Sorted(ByVal sender As Object, ByVal e As EventArgs) Handles dgvPreview.Sorted
        setInvoicesBind()
    End Sub

    ''' <summary>
    ''' Steps the selection up one row; in full-row-select mode, setting CurrentCell also selects
    ''' that row. Nothing happens on the first row or with no selection.
    ''' </summary>
    Private Sub btnPreviousPreview_Click(ByVal sender As Object, ByVal e As EventArgs)
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub


        If dgvPreview.SelectedRows(0).Index > 0 Then
            dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex - 1).Cells(0)
            setInvoicesBind()
        End If
    End Sub

    ''' <summary>
    ''' Steps the selection down one row, and stops at the last row.
    ''' </summary>
    Private Sub btnNextPreview_Click(ByVal sender As Object, ByVal e As EventArgs)
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub

        If dgvPreview.SelectedRows(0).Index < dgvPreview.Rows.Count - 1 Then
            dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex + 1).Cells(0)
            setInvoicesBind()
        End If
    End Sub

    ''' <summary>
    ''' Resets the pay fields and their colours, shows the row position ("Row 0 of N" when nothing
    ''' is selected), prefills the pay amount with the row's Remaining to four decimals, and lets
    ''' getPercentageDiscount split it into discount and payment.
    ''' </summary>
    Private Sub setInvoicesBind()
        Dim idx As Integer
        Try

            txtInvoicePaidValue.Text = ""
            txtDiscount.Text = "0.00"
            txtInvoicePaidValue.Background = Media.Brushes.White
            txtDiscount.Background = Media.Brushes.White
            txtDiscountPercentage.Background = Media.Brushes.White

            idx = -1
            If dgvPreview.SelectedRows.Count > 0 Then
                idx = dgvPreview.SelectedRows(0).Index
            End If

            lblRowPreview.Text = "Row " & (idx + 1).ToString & " of " & dgvPreview.Rows.Count.ToString

            If idx < 0 Then Exit Sub
            txtInvoicePaidValue.Text = CDec(dgvPreview.SelectedRows(0).Cells("Remaining").Value).ToString("N4")
            getPercentageDiscount()

        Catch ex As Exception

            Dim ErrorString As String = Title & ",  Error - unable to read invoice details   "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Loads outstanding invoices for the selected account through the purchase journal service,
    ''' filtered to those older than the chosen number of days. It needs index rows and lf at 1. On
    ''' success it binds the first table to the grid and refreshes the row fields and totals; it
    ''' returns False when no table comes back or the call fails.
    ''' </summary>
    Private Function getOsInvoices() As Boolean
        If dtIndex.Rows.Count = 0 Then Return False
        If lf = 0 Then Return False

        Dim i As Integer
        Dim invoicedays As Integer

        Try
            ' The old result is emptied before the call, but the grid keeps showing it until the
            ' new table is bound.
            dsInvoices.Clear()
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
            Dim purchaseJournal As rem_gen.Ipj = CType(Activator.GetObject(GetType(rem_gen.Ipj), locationURI), rem_gen.Ipj)
            i = cmbAccountIDs.SelectedIndex
            ' Leaving here still runs the Finally block, so the cursor is restored.
            If i < 0 Then Exit Function
            Dim glExtTrans As New rem_gen.glExtTransactionsdata

            If RadioODaysMore.IsChecked Then
                invoicedays = 0
            ElseIf Radio30DaysMore.IsChecked Then
                invoicedays = 30
            ElseIf Radio60DaysMore.IsChecked Then
                invoicedays = 60
            ElseIf Radio90DaysMore.IsChecked Then
                invoicedays = 90
            End If
            Dim strCurrencySymbol As String = dtIndex.Rows(i).Item("CurrencySymbol")
            ' Placeholder total until setCaptionText writes the real sum after the load.
            txtOutstanding.Text = "Outstanding Value: " & strCurrencySymbol & " 0.0"
            ' intEntity carries the minimum invoice age in days (0, 30, 60 or 90), and AccountID
            ' the supplier.
            glExtTrans.intEntity = invoicedays
            glExtTrans.AccountID = dtIndex.Rows(i).Item("AccountID")
            dsInvoices = purchaseJournal.loadOsInvoices(glExtTrans, My.Settings.UserID, m_UserS).Copy

            If dsInvoices.Tables.Count = 0 Then Return False
            dsInvoices.Tables(0).Columns("TransactionID").ColumnMapping = System.Data.MappingType.Hidden
            Me.dgvPreview.DataSource = dsInvoices.Tables(0)

        Catch ex As Exception

            Dim ErrorString As String = Title & ",  Error - unable to load outstanding invoice details   "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)
            Return False
        Finally
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        End Try
        setInvoicesBind()
        setCaptionText()
        Return True
    End Function


    ''' <summary>
    ''' Sums the Remaining column over all grid rows and shows the sum with the account's currency
    ''' symbol; for example rows of 100.00 and 250.50 give "Outstanding Totals: $ 350.50". It also
    ''' puts that currency symbol on the discount and pay amount labels.
    ''' </summary>
    Private Sub setCaptionText()
        Dim idx As Integer
        Dim totalSales As Decimal
        Dim invoicedays As Integer

        Dim i As Integer
        Try
            For i = 0 To dgvPreview.Rows.Count - 1
                totalSales = dgvPreview.Rows(i).Cells("Remaining").Value + totalSales
            Next

            If RadioODaysMore.IsChecked Then
                invoicedays = 0
            ElseIf Radio30DaysMore.IsChecked Then
                invoicedays = 30
            ElseIf Radio60DaysMore.IsChecked Then
                invoicedays = 60
            ElseIf Radio90DaysMore.IsChecked Then
                invoicedays = 90
            End If

            idx = cmbAccountIDs.SelectedIndex
            If idx < 0 Then Exit Sub
            Dim strCurrencySymbol As String = dtIndex.Rows(idx).Item("CurrencySymbol")
            txtOutstanding.Text = "Outstanding Totals: " & strCurrencySymbol & " " & totalSales.ToString("N2")
            lblDiscount.Text = "Discount " & strCurrencySymbol
            lblInvoiceAmount.Text = "Pay Amount " & strCurrencySymbol


        Catch ex As Exception

            Dim ErrorString As String = Title & ",  Error - unable to read outstanding invoice balance totals   "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Applies only in percentage mode. An empty box becomes "0.0", an invalid value turns yellow
    ''' and stops, and a valid one recomputes discount and payment through setInvoicesBind.
    ''' </summary>
    Private Sub txtDiscountPercentage_KeyUp(ByVal sender As Object, ByVal e As Input.KeyEventArgs)
        txtDiscountPercentage.Background = Media.Brushes.White
        If chkSetDiscountPercentage.IsChecked Then
            If txtDiscountPercentage.Text = "" Then txtDiscountPercentage.Text = "0.0"
            If Not verifyDecimalPercentage.valid(txtDiscountPercentage.Text) Then
                txtDiscountPercentage.ToolTip = "Value must be entered in a ##.00 format"
                txtDiscountPercentage.Background = Media.Brushes.Yellow
                Exit Sub
            End If

            setInvoicesBind()
        End If
    End Sub

    ''' <summary>
    ''' Applies only in fixed-amount mode. An empty box becomes "0.0", and a value that fails
    ''' verifyDecimal turns yellow and stops before setInvoicesBind runs.
    ''' </summary>
    Private Sub txtDiscount_KeyUp(ByVal sender As Object, ByVal e As Input.KeyEventArgs)
        txtDiscount.Background = Media.Brushes.White
        If chkSetDiscountPercentage.IsChecked <> True Then
            If txtDiscount.Text = "" Then txtDiscount.Text = "0.0"
            If Not verifyDecimal.valid(txtDiscount.Text) Then
                txtDiscount.ToolTip = "Value must be entered in a ##.00 format"

                txtDiscount.Background = Media.Brushes.Yellow
                Exit Sub
            End If

            setInvoicesBind()
        End If
    End Sub

    ''' <summary>
    ''' Runs whichever way the box is toggled: the percentage is checked before the fields are
    ''' recomputed.
    ''' </summary>
    Private Sub chkSetDiscountPercentage_Click(ByVal sender As Object, ByVal e As EventArgs)
        txtDiscountPercentage.Background = Media.Brushes.White

        If txtDiscountPercentage.Text = "" Then txtDiscountPercentage.Text = "0.0"
        If Not verifyDecimalPercentage.valid(txtDiscountPercentage.Text) Then
            txtDiscountPercentage.ToolTip = "Value must be entered in a ##.00 format"
            txtDiscountPercentage.Background = Media.Brushes.Yellow
            Exit Sub
        End If

        setInvoicesBind()
    End Sub

    ''' <summary>
    ''' In percentage mode the discount is Remaining times the percentage over 100, and the payment
    ''' is the rest; Remaining 200 at 2.5 percent gives discount 5.0000 and payment 195.0000. In
    ''' amount mode the discount is capped at Remaining; Remaining 80 with discount 100 gives
    ''' discount 80 and payment 0.0000. "####.0000" prints no leading zero, so 0.5 shows as .5000.
    ''' </summary>
    Private Sub getPercentageDiscount()
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub

        If chkSetDiscountPercentage.IsChecked Then
            If Not verifyDecimalPercentage.valid(txtDiscountPercentage.Text) Then Exit Sub
            txtDiscount.Text = Format(((dgvPreview.SelectedRows(0).Cells("Remaining").Value * CDec(txtDiscountPercentage.Text)) / 100.0), "####.0000")
            txtInvoicePaidValue.Text = Format(dgvPreview.SelectedRows(0).Cells("Remaining").Value - CDec(txtDiscount.Text), "####.0000")
        Else
            If Not verifyDecimal.valid(txtDiscount.Text) Then Exit Sub
            If CDec(txtDiscount.Text) > dgvPreview.SelectedRows(0).Cells("Remaining").Value Then
                txtDiscount.Text = dgvPreview.SelectedRows(0).Cells("Remaining").Value
            End If
            txtInvoicePaidValue.Text = Format(dgvPreview.SelectedRows(0).Cells("Remaining").Value - CDec(txtDiscount.Text), "####.0000")
        End If
    End Sub

    ''' <summary>
    ''' Enter or Escape in the pay amount box allocates it to the selected invoice.
    ''' </summary>
    Private Sub txtInvoicePaidValue_KeyDown(ByVal sender As Object, ByVal e As Input.KeyEventArgs)
        If e.Key = Input.Key.Escape Or e.Key = Input.Key.Escape Or e.Key = Input.Key.Enter Then
            Call payInvoice()
        End If
    End Sub

    Private Sub btnPayInvoice_Click(ByVal sender As Object, ByVal e As EventArgs)
        Call payInvoice()
    End Sub

    ''' <summary>
    ''' Records an allocation against the selected invoice in dtTotals and the grid; it does not
    ''' post anything. It needs the status "Payment" or "UseBalance". The amount allocated so far
    ''' (dCash) plus this payment may not exceed the total payment, and in Payment mode payment plus
    ''' discount may not exceed the invoice's Remaining.
    ''' </summary>
    Private Sub payInvoice()
        If dgvPreview.Rows.Count = 0 Then Exit Sub
        If txtCaptionText.Text = "Preview" Then
            Windows.Forms.MessageBox.Show("Payment Method not selected", "Supplier Payments", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            Exit Sub
        End If
        If txtCaptionText.Text = "ReversePayment" Then
            Windows.Forms.MessageBox.Show("Invoices cannot be reverse paid", "Supplier Payments", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            Exit Sub
        End If
        If txtCaptionText.Text = "Payment Saved" Then
            Exit Sub
        End If
        ' txtTotalPayment holds "0.00" after clearPayments, so this conversion has text to work on
        ' even before a mode is chosen.
        If CDbl(CDec(txtTotalPayment.Text)) < 0 Then
            Windows.Forms.MessageBox.Show("Payment cannot be negative", "Supplier Payments", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            Exit Sub
        End If

        txtInvoicePaidValue.Background = Media.Brushes.White
        txtDiscount.Background = Media.Brushes.White
        txtDiscountPercentage.Background = Media.Brushes.White
        If Not IsNumeric(txtInvoicePaidValue.Text) Then
            txtInvoicePaidValue.ToolTip = "Value must be entered in a ##.00 format"
            txtInvoicePaidValue.Background = Media.Brushes.Yellow
            Exit Sub
        End If

        Dim paysupplier As Decimal
        paysupplier = CDec(txtInvoicePaidValue.Text)

        If txtDiscount.Text = "" Then txtDiscount.Text = "0"
        If Not verifyDecimal.valid(txtDiscount.Text) Then
            txtDiscount.ToolTip = "Value must be entered in a ##.00 format"
            txtDiscount.Background = Media.Brushes.Yellow
            Exit Sub
        End If
        If CDbl(CDec(txtDiscount.Text)) < 0 Then
            txtDiscount.ToolTip = "Value cannot be negative"
            txtDiscount.Background = Media.Brushes.Yellow
            Exit Sub
        End If

        Dim discountsupplier As Decimal
        discountsupplier = CDec(txtDiscount.Text)

        Dim i As Integer
        Dim dCash As Decimal
        Dim dret As String
        Dim RetMsg As String

        ' dCash is the amount already allocated to other invoices in this payment.
        For i = 0 To dtTotals.Rows.Count - 1
            dCash = dtTotals.Rows(i).Item("TotalPaid") + dCash
        Next

        ' For example total 500, already allocated 450 and a new payment of 100 asks "Pay Balance
        ' ? 50.0000"; OK reduces this payment to 50, Cancel stops.
        If dCash + paysupplier > CDec(txtTotalPayment.Text) Then
            dret = Windows.Forms.MessageBox.Show("Insufficient Payment - Pay Balance ?   " & Format(CDec(txtTotalPayment.Text) - dCash, "####.0000"), "Supplier Payments", Windows.Forms.MessageBoxButtons.OKCancel, Windows.Forms.MessageBoxIcon.Question)
            ' MessageBox.Show returns a DialogResult, which lands in the String as its number, so
            ' Cancel compares equal to vbCancel (2).
            If CDbl(dret) = vbCancel Then Exit Sub
            paysupplier = CDec(txtTotalPayment.Text) - dCash
        End If

        ' In Payment mode, for example, Remaining 100, payment 90 and discount 15 give 105 > 100,
        ' which is refused. With "UseBalance" this check is skipped.
        If CDec(paysupplier + discountsupplier) > dgvPreview.SelectedRows(0).Cells("Remaining").Value And txtCaptionText.Text = "Payment" Then
            Windows.Forms.MessageBox.Show("Amount remaining exceeded.", "Supplier Payments", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If

        If CDec(paysupplier + discountsupplier) > (dgvPreview.SelectedRows(0).Cells("OriginalAmount").Value _
        - dgvPreview.SelectedRows(0).Cells("Remaining").Value) And txtCaptionText.Text = "ReversePayment" Then
            Windows.Forms.MessageBox.Show("Invoice value exceeded.", "Supplier Payments", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If

        ' A discount larger than the payment only warns; OK continues with the allocation.
        If discountsupplier > paysupplier Then
            RetMsg = Windows.Forms.MessageBox.Show("Discount greater then payment.", "Supplier Payments", Windows.Forms.MessageBoxButtons.OKCancel, Windows.Forms.MessageBoxIcon.Information)
            If CDbl(RetMsg) = vbCancel Then Exit Sub
        End If

        Try

            Dim dtotalPaid As Decimal
            Dim dDiscount As Decimal
            Dim strCurrencySymbol As String

            ' Shows what was left of the total before this allocation; setInvoicesBind at the end
            ' refills the box from the selected row.
            txtInvoicePaidValue.Text = CDec(txtTotalPayment.Text) - dCash

            ' A second allocation to the same invoice adds to its existing dtTotals row; only a
            ' first allocation creates a new row.
            If adjustdtSuppInvoicesPaidIfPreviouslyPaid(discountsupplier, paysupplier) Then
            Else
                addTodtSuppInvoicesPaid(discountsupplier, paysupplier)
            End If

            ' Running totals of payment and discount over all allocations, shown with the
            ' account's currency symbol.
            Dim f As Integer
            For f = 0 To dtTotals.Rows.Count - 1
                dtotalPaid = dtTotals.Rows(f).Item("TotalPaid") + dtotalPaid
                dDiscount = dDiscount + dtTotals.Rows(f).Item("Discount")
            Next
            Dim idx As Integer
            idx = cmbAccountIDs.SelectedIndex
            If idx < 0 Then Exit Sub
            strCurrencySymbol = dtIndex.Rows(idx).Item("CurrencySymbol")
            txtInvoicesValueTotalPaid.Text = "Invoices Paid: " & strCurrencySymbol & " " & dtotalPaid.ToString("N2")
            txtInvoicesValueTotalDiscount.Text = "Discount: " & strCurrencySymbol & " " & dDiscount.ToString("N2")


            ' The grid row moves payment plus discount from Remaining to Paid, rounded to four
            ' places; for example Remaining 100, payment 60 and discount 5 give Remaining 35 and
            ' Paid 65. clearPayments reverses these edits unless the payment was posted.
            If chkDebitBalanceApply.IsChecked = True Or txtCaptionText.Text = "Payment" Then
                dgvPreview.SelectedRows(0).Cells("Remaining").Value = Decimal.Round(dgvPreview.SelectedRows(0).Cells("Remaining").Value - paysupplier - discountsupplier, 4)
                dgvPreview.SelectedRows(0).Cells("Paid").Value = Decimal.Round(dgvPreview.SelectedRows(0).Cells("Paid").Value + paysupplier + discountsupplier, 4)

            ElseIf txtCaptionText.Text = "ReversePayment" Then
                dgvPreview.SelectedRows(0).Cells("Remaining").Value = Decimal.Round(dgvPreview.SelectedRows(0).Cells("Remaining").Value + paysupplier, 4)
                dgvPreview.SelectedRows(0).Cells("Paid").Value = Decimal.Round(dgvPreview.SelectedRows(0).Cells("Paid").Value - paysupplier, 4)
            End If

        Catch ex As Exception

            Dim ErrorString As String = Title & ",  Error - unable to pay selected invoice   "
            ErrorMsgWrite.WriteMsg(ErrorString, ex.Message, True)
            Exit Sub
        End Try

        ' Refreshes the outstanding total and the pay fields so they reflect the changed
        ' Remaining.
        setCaptionText()
        setInvoicesBind()
    End Sub

    ''' <summary>
    ''' Finds the allocation row for the selected invoice's TransactionID and adds the new payment
    ''' and discount to it, rounded to four places. The label is rebuilt with the new total; for
    ''' example a previous 40 plus 10 shows ": 50.0000". That row is then selected in cmbInvoices.
    ''' It returns False when the invoice has no allocation yet.
    ''' </summary>
    Private Function adjustdtSuppInvoicesPaidIfPreviouslyPaid(ByVal discount As Decimal, ByVal amtPaid As Decimal) As Boolean
        Dim i As Integer
        Dim TransactionID As Integer
        TransactionID = dgvPreview.SelectedRows(0).Cells("TransactionID").Value
        For i = 0 To dtTotals.Rows.Count - 1
            If TransactionID = dtTotals.Rows(i).Item("TransactionID") Then
                dtTotals.Rows(i).Item("AccountID") = dgvPreview.SelectedRows(0).Cells("AccountID").Value
                dtTotals.Rows(i).Item("InvoiceNo") = dgvPreview.SelectedRows(0).Cells("InvoiceNo").Value + ":  " + Format(amtPaid + dtTotals.Rows(i).Item("TotalPaid"), "####.0000")
                dtTotals.Rows(i).Item("Discount") = Decimal.Round(discount + dtTotals.Rows(i).Item("Discount"), 4)
                dtTotals.Rows(i).Item("TotalPaid") = Decimal.Round(amtPaid + dtTotals.Rows(i).Item("TotalPaid"), 4)
                dtTotals.Rows(i).Item("ConversionRate") = dgvPreview.SelectedRows(0).Cells("ConversionRate").Value
                dtTotals.AcceptChanges()
                cmbInvoices.SelectedIndex = i
                Return (True)
            End If
        Next
        Return (False)
    End Function

    ''' <summary>
    ''' Creates the first allocation for the selected invoice and inserts it at the top of dtTotals,
    ''' so the latest allocation is listed and selected first. Remaining is taken before payInvoice
    ''' reduces the grid row, so it holds the amount due before this allocation.
    ''' </summary>
    Private Function addTodtSuppInvoicesPaid(ByVal discount As Decimal, ByVal amtPaid As Decimal) As Boolean
        Dim dt As DataRow
        Dim TransactionID As Integer


        TransactionID = dgvPreview.SelectedRows(0).Cells("TransactionID").Value
        dt = dtTotals.NewRow()
        dt.Item("TransactionID") = TransactionID
        dt.Item("InvoiceNo") = dgvPreview.SelectedRows(0).Cells("InvoiceNo").Value + ": " + Format(amtPaid, "####.00") + "  Disc: " + Format(discount, "####.00")
        dt.Item("AccountID") = dgvPreview.SelectedRows(0).Cells("AccountID").Value
        dt.Item("TotalPaid") = Decimal.Round(amtPaid, 4)
        dt.Item("Discount") = Decimal.Round(discount, 4)
        dt.Item("ConversionRate") = dgvPreview.SelectedRows(0).Cells("ConversionRate").Value
        dt.Item("Remaining") = dgvPreview.SelectedRows(0).Cells("Remaining").Value
        ' Journal name "PJ" marks a payment or a debit-balance use, and "PJR" a reverse payment.
        If chkDebitBalanceApply.IsChecked = True Or txtCaptionText.Text = "Payment" Then
            dt.Item("JournalName") = "PJ"
        ElseIf txtCaptionText.Text = "ReversePayment" Then
            dt.Item("JournalName") = "PJR"
        End If

        dtTotals.Rows.InsertAt(dt, 0)
        dtTotals.AcceptChanges()
        cmbInvoices.SelectedIndex = 0
        Return (True)
    End Function

    ''' <summary>
    ''' Marks selection changes of the allocation list handled; choosing an entry has no further
    ''' effect.
    ''' </summary>
    Private Sub cmbInvoices_SelectionChanged(ByVal sender As Object, ByVal e As RoutedEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Opens the invoice line details for the double-clicked row. The net value passed is
    ''' OriginalAmount minus Tax minus Shipping; for example 120 - 20 - 5 gives 95.
    ''' </summary>
    Private Sub dgvPreview_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles dgvPreview.DoubleClick
        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim idx As Integer
        idx = cmbAccountIDs.SelectedIndex
        If idx < 0 Then Exit Sub
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        Dim AcctName As String
        Dim InvNo As String
        Dim AmountOSoriginal As Decimal
        Dim frgt As Decimal
        Dim ntax As Decimal
        Dim InvoiceDate As Date
        Dim AcctID As Integer
        Dim LDGR As String
        Dim LDGL As String
        AcctName = dtIndex.Rows(idx).Item("AccountName")
        InvNo = dgvPreview.SelectedRows(0).Cells("InvoiceNo").Value
        AcctID = dtIndex.Rows(idx).Item("AccountID")
        LDGR = "PL"
        InvoiceDate = dgvPreview.SelectedRows(0).Cells("Date").Value
        frgt = dgvPreview.SelectedRows(0).Cells("Shipping").Value
        ntax = dgvPreview.SelectedRows(0).Cells("Tax").Value
        AmountOSoriginal = dgvPreview.SelectedRows(0).Cells("Remaining").Value
        LDGL = "Order Line details - Currency:  " + dtIndex.Rows(idx).Item("CurrencySymbol")
        loadInvoiceDetails(InvNo, AcctID, LDGR, AcctName, My.Settings.UserID, m_UserS, frgt, ntax, AmountOSoriginal, InvoiceDate, _
        dgvPreview.SelectedRows(0).Cells("OriginalAmount").Value - dgvPreview.SelectedRows(0).Cells("Tax").Value - dgvPreview.SelectedRows(0).Cells("Shipping").Value)
    End Sub

    ''' <summary>
    ''' Only from "Preview", and not while the debit balance is being applied. The dialog supplies
    ''' direction, amount, method and reference. OK without its Cancel flag sets the status, the
    ''' total (N2) and PayReference; OK with the Cancel flag puts the page back to "Preview" with a
    ''' zero total.
    ''' </summary>
    Private Sub btnSelectPayMode_Click(ByVal sender As Object, ByVal e As EventArgs)
        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim idx As Integer
        idx = cmbAccountIDs.SelectedIndex
        If idx < 0 Then Exit Sub
        If chkDebitBalanceApply.IsChecked Then
            Windows.Forms.MessageBox.Show("Use Account Debit Balance is checked", "Supplier Payments", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If


        If txtCaptionText.Text = "Preview" Then
            Dim frm As New frmbcModeDLG
            frm.lblValue.Text = "Value " + dtIndex.Rows(idx).Item("CurrencySymbol")
            frm.Text = "Payment Transaction Type"
            Dim dValue As Decimal
            frm.ShowDialog()
            If frm.DialogResult = Windows.Forms.DialogResult.OK Then
                If Not frm.Cancel Then
                    If frm.chkReversePayment.Checked = False Then
                        txtCaptionText.Text = "Payment"
                    Else
                        txtCaptionText.Text = "ReversePayment"
                    End If
                    dValue = CDec(frm.txtReceipt.Text)
                    txtTotalPayment.Text = dValue.ToString("N2")
                    ' Method index 0 to 3 maps to a two-letter code in payMethod; for example
                    ' index 1 and reference "A7" give "EL-A7".
                    PayReference = payMethod(frm.cmbPayType.SelectedIndex) + "-" + frm.txtPaymentReference.Text
                    txtCaptionText.ToolTip = "Payment Status - Reference: " & PayReference
                Else
                    txtTotalPayment.Text = "0.00"
                    PayReference = ""
                    txtCaptionText.Text = "Preview"
                End If
            End If
            frm.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Checks run in order: a bank account is set, the last payment is not already saved, the user
    ''' confirms, the status is a payment mode, the total is numeric and not "0.00", and the
    ''' allocations fit the total. It then gets a journal number, posts through one of two paths,
    ''' and refreshes both balances.
    ''' </summary>
    Private Sub btnPost_Click(ByVal sender As Object, ByVal e As EventArgs)
        If bankAccountID = 0 Then
            Windows.Forms.MessageBox.Show("Bank account must be selected.", "Supplier Payments", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If
        If txtCaptionText.Text = "Payment Saved" Then
            Windows.Forms.MessageBox.Show("Clear previous transaction", "Supplier Payments", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim dret As String
        dret = Windows.Forms.MessageBox.Show("Post Payment to Journal?", "Supplier Payments", Windows.Forms.MessageBoxButtons.OKCancel, Windows.Forms.MessageBoxIcon.Question)
        If CDbl(dret) = vbCancel Then
            Exit Sub
        Else

            Dim i As Integer
            Dim idx As Integer
            Dim dCash As Decimal
            Dim dDiscount As Decimal
            Dim dret2 As String
            Dim dret3 As String
            Dim dret4 As String

            If txtCaptionText.Text <> "UseBalance" And txtCaptionText.Text <> "Payment" And txtCaptionText.Text <> "ReversePayment" Then
                Windows.Forms.MessageBox.Show("Payment Method not selected", "Supplier Payments", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If

            If Not IsNumeric(txtTotalPayment.Text.ToString) Then
                Windows.Forms.MessageBox.Show("Payment Value must be in a ##.00 format.", "Supplier Payments", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Only the exact text "0.00", as written by clearPayments and by a cancelled payment
            ' mode, stops here silently.
            If txtTotalPayment.Text = "0.00" Then Exit Sub

            ' dCash and dDiscount are the sums of all allocations, used for the checks below and
            ' passed to the posting functions.
            For i = 0 To dtTotals.Rows.Count - 1
                dCash = dtTotals.Rows(i).Item("TotalPaid") + dCash
                dDiscount = dtTotals.Rows(i).Item("Discount") + dDiscount
            Next

            If chkDebitBalanceApply.IsChecked = True And CDbl(dCash) = 0 Then
                Windows.Forms.MessageBox.Show("Invoices must be selected when applying a debit balance", "Supplier Payments", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If

            If dCash = 0 Then
                dret2 = Windows.Forms.MessageBox.Show("No invoices were selected", "Supplier Payments", Windows.Forms.MessageBoxButtons.OKCancel, Windows.Forms.MessageBoxIcon.Question)
                If CDbl(dret2) = vbCancel Then Exit Sub
            End If

            ' Allocations above the total are refused; for example 600 allocated against a total
            ' of 500 ends the post.
            If dCash > CDec(txtTotalPayment.Text) Then
                Windows.Forms.MessageBox.Show("Invoices paid greater the payment value. Exiting payment transaction ...", "Supplier Payments", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If

            ' Allocating less than the total only warns; on OK the post goes ahead.
            If dCash < CDec(txtTotalPayment.Text) Then
                dret3 = Windows.Forms.MessageBox.Show("Invoices paid less than payment value.", "Supplier Payments", Windows.Forms.MessageBoxButtons.OKCancel, Windows.Forms.MessageBoxIcon.Question)
                If CDbl(dret3) = vbCancel Then Exit Sub
            End If

            If dCash < dDiscount Then
                dret4 = Windows.Forms.MessageBox.Show("Invoices paid less than discount.", "Supplier Payments", Windows.Forms.MessageBoxButtons.OKCancel, Windows.Forms.MessageBoxIcon.Information)
                If CDbl(dret4) = vbCancel Then Exit Sub
            End If

            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

            ' A journal number is fetched once and prefixed with "PL", "BL" or "GL" for the
            ' entries of this post; if none can be fetched nothing is posted.
            Dim GLno As New getJournalNo
            If Not GLno.fetch(My.Settings.UserID, m_UserS) Then
                Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                Exit Sub
            End If
            Dim jrnlNo As String = GLno.JournalNo

            Dim glookup As New glTransactions
            idx = cmbAccountIDs.SelectedIndex
            If idx < 0 Then Exit Sub
            Dim debitcredit As String = ""
            Dim debitcredit2 As String = ""
            Dim saved As Boolean
            ' A payment credits the bank side and debits the supplier's ledger; a reverse payment
            ' swaps the two sides.
            If chkDebitBalanceApply.IsChecked <> True Then
                If txtCaptionText.Text = "Payment" Then
                    debitcredit = "Credit"
                    debitcredit2 = "Debit"
                ElseIf txtCaptionText.Text = "ReversePayment" Then
                    debitcredit = "Debit"
                    debitcredit2 = "Credit"
                End If
                saved = paySupplierInvoicesDB("PL", jrnlNo, dCash, dDiscount, debitcredit, PayReference, debitcredit2)
            Else
                saved = paySupplierInvoicesDebitBalanceDB("PL", jrnlNo, dCash, dDiscount)
            End If

            getBalance()
            ' After a successful post this status blocks a second Post of the same allocations
            ' until the screen is cleared. It is set after getBalance, which may set UseBalance.
            ' A failed post keeps the status, so Post can be tried again.
            If saved Then txtCaptionText.Text = "Payment Saved"
            ledgerBal()

        End If
    End Sub

    ''' <summary>
    ''' When the total is above zero, it posts a bank journal entry with the total and discount
    ''' converted to home currency by dividing by the account's ConversionRate (for example 500 at
    ''' 1.25 gives 400), then a supplier ledger entry for the full total in account currency. The
    ''' amount comes from the total payment box, not from the sum of allocations. A discount adds
    ''' its own ledger entry, and PostandUpdateAmtPaid then applies dtTotals to the invoices.
    ''' </summary>
    Private Function paySupplierInvoicesDB(ByVal Ledger As String, ByVal Jr As String, ByVal cash As Decimal, ByVal discount As Decimal, ByVal debitcredit As String, ByVal payRef As String, ByVal debitcredit2 As String) As Boolean
        Dim j As Integer
        j = cmbAccountIDs.SelectedIndex
        If j < 0 Then Return False
        Dim glookup As New glTransactions

        If CDec(txtTotalPayment.Text) > 0 Then
            ' Any False from a posting call makes the function return False at that point.
            If Not glookup.addJournalPostBank(dtIndex.Rows(j).Item("AccountID"), Ledger, "PL" & Jr, CDec(txtTotalPayment.Text) / dtIndex.Rows(j).Item("ConversionRate"), _
            discount / dtIndex.Rows(j).Item("ConversionRate"), debitcredit, _
            dtIndex.Rows(j).Item("CurrencyID"), PayReference, bankAccountID, My.Settings.UserID, m_UserS) Then Return False

            If Not glookup.addLedgerPostPL(dtIndex.Rows(j).Item("AccountID"), CDec(txtTotalPayment.Text), payRef, debitcredit2, "BL" & Jr, _
                                        My.Settings.UserID, m_UserS) Then Return False
        End If

        If discount > 0 Then
            If Not glookup.addLedgerPostPL(dtIndex.Rows(j).Item("AccountID"), discount, "Discount on invoices", debitcredit2, "GL" & Jr, _
                                           My.Settings.UserID, m_UserS) Then Return False
        End If
        Return glookup.PostandUpdateAmtPaid(dtTotals, My.Settings.UserID, m_UserS)
    End Function

    ''' <summary>
    ''' Uses a supplier's debit balance instead of bank money. Two control accounts come from
    ''' glDefault, and each AccountID is read right after its verify call, because the same object
    ''' is reused and the second verify replaces the value. Cash: creditors control credited and
    ''' purchasing control debited in home currency, supplier ledger credited in account currency.
    ''' Discount: creditors debited, supplier debited, discount received credited.
    ''' PostandUpdateAmtPaid runs last.
    ''' </summary>
    Private Function paySupplierInvoicesDebitBalanceDB(ByVal Ledger As String, ByVal Jr As String, ByVal cash As Decimal, ByVal discount As Decimal) As Boolean
        Dim j As Integer
        j = cmbAccountIDs.SelectedIndex
        If j < 0 Then Return False

        Dim glookup As New glTransactions

        Dim glDefault As New glDefault
        Dim DRcrtrlAcct As Integer
        Dim CRpurchasingCtrlAcct As Integer

        If Not glDefault.verifyPurchasingDirect(My.Settings.UserID, m_UserS) Then Return False
        CRpurchasingCtrlAcct = glDefault.AccountID

        If Not glDefault.verifyCreditors(My.Settings.UserID, m_UserS) Then Return False
        DRcrtrlAcct = glDefault.AccountID

        If cash > 0 Then

            If Not glookup.addLedgerPostGL(DRcrtrlAcct, cash / dtIndex.Rows(j).Item("ConversionRate"), "", "Credit", "PL" & Jr, _
              "Dr bal payment", My.Settings.UserID, m_UserS) Then Return False
            If Not glookup.addLedgerPostGL(CRpurchasingCtrlAcct, cash / dtIndex.Rows(j).Item("ConversionRate"), "", "Debit", "PL" & Jr, _
              "Dr bal payment", My.Settings.UserID, m_UserS) Then Return False
            If Not glookup.addLedgerPostPL(dtIndex.Rows(j).Item("AccountID"), cash, "Dr bal payment", "Credit", "GL" & Jr, _
                                            My.Settings.UserID, m_UserS) Then Return False
        End If

        ' The discount-received account is looked up only when there is a discount, and the post
        ' fails if it is not set up.
        If discount > 0 Then
            Dim gldefaultcode As New glDefault
            If Not gldefaultcode.verifyDiscountReceived(My.Settings.UserID, m_UserS) Then Return False
            Dim CRdiscountAcct As Integer
            CRdiscountAcct = gldefaultcode.AccountID

            If Not glookup.addLedgerPostGL(DRcrtrlAcct, discount / dtIndex.Rows(j).Item("ConversionRate"), "", "Debit", "PL" & Jr, _
             "Discount received", My.Settings.UserID, m_UserS) Then Return False

            If Not glookup.addLedgerPostPL(dtIndex.Rows(j).Item("AccountID"), discount, "Discount on invoices paid", "Debit", "GL" & Jr, _
                                         My.Settings.UserID, m_UserS) Then Return False
            If Not glookup.addLedgerPostGL(CRdiscountAcct, discount / dtIndex.Rows(j).Item("ConversionRate"), "", "Credit", "PL" & Jr, _
             "Discount received", My.Settings.UserID, m_UserS) Then Return False
        End If

        Return glookup.PostandUpdateAmtPaid(dtTotals, My.Settings.UserID, m_UserS)
    End Function

    ''' <summary>
    ''' Drops all allocations and refreshes the fields for the selected row.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As EventArgs)
        clearPayments()
        setInvoicesBind()
    End Sub

    ''' <summary>
    ''' Empties every allocation and puts the page back to "Preview" with a zero total and the
    ''' debit-balance box unticked. The "Payment Saved" status is captured before the status is
    ''' reset, so a posted payment keeps its reduced Remaining values.
    ''' </summary>
    Private Sub clearPayments()
        Dim i As Integer
        Dim posted As Boolean = (txtCaptionText.Text = "Payment Saved")
        txtInvoicePaidValue.Text = ""
        txtDiscount.Text = ""
        txtTotalPayment.Text = ""
        txtCaptionText.Text = "Preview"
        txtCaptionText.ToolTip = "Status"
        txtInvoicesValueTotalPaid.Text = "Invoices Paid: 0.00"
        lblDiscount.Text = "Discount"
        chkDebitBalanceApply.IsChecked = False
        PayReference = ""
        txtTotalPayment.Text = "0.00"
        dtTotals.Clear()
        If dgvPreview.Rows.Count > 0 Then
            For i = 0 To dgvPreview.Rows.Count - 1
                ' Unless the payment was posted, each row's Paid is moved back into Remaining;
                ' Paid is then zeroed. The allocation table is emptied as well.
                If Not posted Then dgvPreview.Rows(i).Cells("Remaining").Value = dgvPreview.Rows(i).Cells("Remaining").Value + dgvPreview.Rows(i).Cells("Paid").Value
                dgvPreview.Rows(i).Cells("Paid").Value = 0.0
            Next
            ' Accepts the grid edits against the invoice dataset, so the restored values become
            ' its current state.
            dsInvoices.AcceptChanges()
        End If
    End Sub

    ''' <summary>
    ''' Opens the write-off dialog for the selected invoice with its remaining amount and rate. On
    ''' OK without its Cancel flag, the entered value moves from Remaining to Paid in the grid and
    ''' the balance and row fields are refreshed; for example Remaining 12.50 written down by 12.50
    ''' leaves 0 and raises Paid by 12.50.
    ''' </summary>
    Private Sub cmdSuppInvoiceWriteDown_Click(ByVal sender As Object, ByVal e As EventArgs)
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        Const strLedger As String = "PL"
        Dim idx As Integer
        idx = cmbAccountIDs.SelectedIndex
        If idx < 0 Then Exit Sub
        Dim PJclose As New frmbcJrBDebtDLG
        PJclose.txtNotes.Text = "Invoice: " + dgvPreview.SelectedRows(0).Cells("InvoiceNo").Value
        PJclose.Text = "Invoice Close - Invoice No: " + dgvPreview.SelectedRows(0).Cells("InvoiceNo").Value
        PJclose.InvoiceNo = dgvPreview.SelectedRows(0).Cells("InvoiceNo").Value
        PJclose.Ledger = strLedger
        PJclose.AccountID = dtIndex.Rows(idx).Item("AccountID")
        PJclose.TransactionID = dgvPreview.SelectedRows(0).Cells("TransactionID").Value
        PJclose.Remaining = dgvPreview.SelectedRows(0).Cells("Remaining").Value
        PJclose.ConversionRate = dgvPreview.SelectedRows(0).Cells("ConversionRate").Value
        PJclose.txtValue.Text = Format((dgvPreview.SelectedRows(0).Cells("Remaining").Value), "####.0000")
        PJclose.lblRemaining.Text = "Values: " + dtIndex.Rows(idx).Item("CurrencySymbol")
        PJclose.ShowDialog()
        If PJclose.DialogResult = Windows.Forms.DialogResult.OK Then
            If Not PJclose.Cancel Then
                dgvPreview.SelectedRows(0).Cells("Remaining").Value = dgvPreview.SelectedRows(0).Cells("Remaining").Value - CDec(PJclose.txtValue.Text)
                dgvPreview.SelectedRows(0).Cells("Paid").Value = dgvPreview.SelectedRows(0).Cells("Paid").Value + CDec(PJclose.txtValue.Text)
                getBalance()
                setInvoicesBind()
            End If
        End If
        PJclose.Dispose()

    End Sub

    ''' <summary>
    ''' Fills the invoice lines dialog from the values passed in and shows it modally; the result is
    ''' not used here.
    ''' </summary>
    Private Sub loadInvoiceDetails(ByVal InvoiceNo As String, ByVal AccountID As Integer, ByVal Ledger As String, _
  ByVal AccountName As String, ByVal UserID As Integer, ByVal UserS As String, ByVal shipping As Decimal, ByVal tax As Decimal, _
  ByVal remaining As Decimal, ByVal InvoiceDate As Date, ByVal net As Decimal)
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Dim frm As New frmInvoiceLinesDLG

        frm.InvoiceNo = InvoiceNo
        frm.AccountID = AccountID
        frm.Ledger = Ledger
        frm.UserID = UserID
        frm.UserS = UserS
        frm.shipping = shipping
        frm.tax = tax
        frm.Remaining = remaining
        frm.netValue = net
        frm.InvoiceDate = InvoiceDate
        frm.Text = "Account:  " & AccountName & "      Invoice No " & InvoiceNo
        frm.AccountName = AccountName
        frm.ShowDialog()

        If frm.DialogResult = Windows.Forms.DialogResult.OK Then

        End If
        frm.Dispose()

    End Sub

    ''' <summary>
    ''' Maps the dialog's payment type index to a method code: 0 "CH", 1 "EL", 2 "CQ", 3 "CC". Any
    ''' other index gives an empty code, so the reference starts with a bare hyphen.
    ''' </summary>
    Private Function payMethod(ByVal i As Integer) As String
        payMethod = ""
        If i = 0 Then
            payMethod = "CH"
        ElseIf i = 1 Then
            payMethod = "EL"
        ElseIf i = 2 Then
            payMethod = "CQ"
        ElseIf i = 3 Then
            payMethod = "CC"
        End If
    End Function

    ''' <summary>
    ''' Unloading saves the search history and the search mode, so the next visit starts where this
    ''' one ended.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As EventArgs)
        Call saveIndexes()
    End Sub

    ''' <summary>
    ''' Pushes the selected account's key (ID or name, following the search mode) to the top of the
    ''' history and writes the history file. It then saves the search mode under the page's registry
    ''' subkey, creating that subkey when it is missing. Errors in either part are ignored.
    ''' </summary>
    Private Sub saveIndexes()
        Try
            Dim midSearchString As String = "0"
            Dim i As Integer
            i = cmbAccountIDs.SelectedIndex
            If i >= 0 Then

                If chkSearchBy.IsChecked = False Then
                    midSearchString = dtIndex.Rows(i).Item("AccountID")
                ElseIf chkSearchBy.IsChecked = True Then
                    midSearchString = dtIndex.Rows(i).Item("AccountName")
                End If

                If cmbSearchIndex.Items.Contains(midSearchString) Then cmbSearchIndex.Items.Remove(midSearchString)
                cmbSearchIndex.Items.Insert(0, midSearchString)
            End If

            Dim s As String
            i = 0
            If cmbSearchIndex.Items.Count > 0 Then
                ' At most 25 non-empty entries are written. loadSearchHistory reads the same file name,
                ' built from the page Name, on the next load.
                Dim writer As New IO.StreamWriter(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", False)
                For Each s In cmbSearchIndex.Items
                    ' Empty entries are skipped and do not count toward the limit of 25.
                    If s > "" Then
                        writer.WriteLine(s)
                        i = i + 1
                        If i = 25 Then Exit For
                    End If
                Next
                writer.Close()
            End If
        Catch ex As Exception

        End Try

        'save filter value
        Try
            Dim key As RegistryKey
            Dim key2 As RegistryKey
            Dim key3 As RegistryKey
            Dim key4 As RegistryKey

            Dim a As Integer = 0
            Dim b As String
            ' CInt of a ticked box is -1 in Visual Basic and of an unticked one 0; the number is
            ' stored as text, and Page_Loaded treats any nonzero value as ticked.
            a = CInt(chkSearchBy.IsChecked)
            b = a.ToString

            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If Not key Is Nothing Then

                key.SetValue("filter", b)
                key.Close()
            Else

                ' Creates the missing parent and page subkeys under the current user's Software
                ' key, then writes the value there.
                key2 = Registry.CurrentUser.OpenSubKey("Software", True)
                key3 = key2.CreateSubKey("Beltevex")
                key4 = key3.CreateSubKey(Me.Name)
                key4.SetValue("filter", b)
                key4.Close()
                key3.Close()
                key2.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As Input.KeyEventArgs)

    End Sub
End Class
