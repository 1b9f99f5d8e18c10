' Runs a page where a customer's payment is allocated across that customer's outstanding
' sales-ledger invoices and then posted to the journals. On load, the page reads a bank account
' from the registry and shows its balance from a remoting service. It then restores the saved
' search history and search mode and looks up an account index. Choosing an account in
' cmbAccountIDs loads that account's balance and its open invoices into the WinForms grid
' dgvPreview. The user picks a payment mode and allocates amounts invoice by invoice. Each
' allocation is added to dtTotals and shown in cmbInvoices, and Post sends dtTotals to
' glTransactions. txtCaptionText acts as the page's state (Preview, Payment, ReversePayment,
' UseBalance, Payment Saved), and the flag lf stops the selection handlers from running while the
' lists are rebuilt.
Imports System.Data
Imports System.Net.Mail
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml.XPath
Imports System.Web
Imports System.Timers
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports pms_inv.pmsMessages
Imports System.Windows.Threading
Imports SharedFunctions

Public Class acc_bank_sl_pay_page
    Inherits Page

    ''' <summary>
    ''' Session string passed, together with My.Settings.UserID, to every remote call and to the
    ''' dialogs this page opens.
    ''' </summary>
    Private m_UserS As String
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"

    ''' <summary>
    ''' Write-only. It must be set before the page loads, because Page_Loaded already makes remote
    ''' calls that pass m_UserS.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            Me.m_UserS = value
        End Set
    End Property

    ''' <summary>
    ''' Outstanding invoices for the selected account. Table 0 is the grid's DataSource, so when the
    ''' code writes to the grid's Remaining and Paid cells it changes this data set.
    ''' </summary>
    Private dsInvoices As New DataSet
    ''' <summary>
    ''' Guard flag. It is 0 while the account or search lists are being rebuilt, so the
    ''' SelectionChanged handlers return at once, and 1 otherwise. getOsInvoices also refuses to
    ''' load while it is 0.
    ''' </summary>
    Private lf As Integer
    ''' <summary>
    ''' Index of the next grid row to print. It carries over between PrintPage calls and is reset to
    ''' 0 only when a print job is confirmed.
    ''' </summary>
    Private lp As Integer
    ''' <summary>
    ''' Page counter for the printout. It is reset together with lp.
    ''' </summary>
    Private pc As Integer
    ''' <summary>
    ''' One row per invoice allocated in the current payment, keyed by TransactionID, with the
    ''' newest row at the top. The same rows are summed for Post and handed to PostandUpdateAmtPaid.
    ''' </summary>
    Private dtTotals As New DataTable
    ''' <summary>
    ''' Payment method code joined to the user's reference, for example "CQ-123". It is cleared by
    ''' clearPayments.
    ''' </summary>
    Private PayReference As String = ""
    ''' <summary>
    ''' Rows returned by the account index search. Row i always matches item i of cmbAccountIDs, so
    ''' the combo's SelectedIndex is used directly as the row index.
    ''' </summary>
    Private dtIndex As New DataTable
    ''' <summary>
    ''' Bank account read from the registry. A value of 0 means no usable bank account, and btnPost
    ''' refuses to post while it is 0.
    ''' </summary>
    Private bankAccountID As Integer


    ''' <summary>
    ''' The order of steps matters. The bank account is read before statBarSettings, which uses it.
    ''' tableSchema must build dtTotals before any clearPayments or allocation. The search history
    ''' must be loaded before its first entry is used below.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The whole read sits inside a Try whose failure is ignored. If the key or value is
            ' missing, or the value is not numeric, bankAccountID stays 0.
            Dim subKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\BCJ", True)
            If subKey IsNot Nothing Then
                bankAccountID = subKey.GetValue("bankaccountID", "0")
            End If
            subKey.Close()
        Catch ex As Exception
        End Try
        tableSchema()
        statBarSettings()
        setdgvPreview_Style()
        loadSearchHistory()

        Try
            Try
                ' Per-page key named after the page's Name. A nonzero "filter" value turns on
                ' search by account name; 0 searches by account ID.
                Dim subKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, True)
                If subKey IsNot Nothing Then
                    Dim i As Integer = subKey.GetValue("filter", 0)
                    ' The stored string is converted to Integer and then to Boolean. saveIndexes
                    ' writes "1" or "0", which gives checked or unchecked.
                    chkSearchBy.IsChecked = i
                    subKey.Close()
                End If
            Catch ex As Exception
            End Try
            ' Falls back to "0" when there is no saved history. In ID mode, this means the first
            ' search is for account 0.
            Dim tabStr As String = "0"
            If cmbSearchIndex.Items.Count > 0 Then
                tabStr = cmbSearchIndex.Items(0).ToString
            End If
            ' lf starts at 0, so selection events raised during loading are ignored. Setting it to
            ' 1 here turns the handlers on for the user.
            lf = 1
            findIndex(tabStr)
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to load form  ", ex.Message, True)
        End Try
    End Sub


    ''' <summary>
    ''' Refreshes the bank account balance labels in the status area through ledgerBal.
    ''' </summary>
    Private Sub statBarSettings()
        Try
            'status bar 
            Dim success As Boolean = True
            success = ledgerBal()
            If success = False Then Exit Sub
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & "  Error - unable to apply settngs  ", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the connection admin dialog modally. Its result is not used.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim frmAdm As New frmAdmin
        If frmAdm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
        End If
        frmAdm.Dispose()
    End Sub

    ''' <summary>
    ''' Goes back in the navigation journal. If there is no history, it navigates to HomePage.xaml
    ''' instead.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim navService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                navService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dlg As New frmAbout
        dlg.Show()
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Navigates this page's frame to the manual address held in settings. Failures are logged, not
    ''' thrown.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim navService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            navService.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to load help file url ", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same navigation as mnuClose_Click: back if possible, otherwise to the home page.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim navService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                navService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to close ", ex.Message, True)
        End Try
    End Sub

    Private Sub btnPrintDatatable_Click(sender As System.Object, e As System.EventArgs)
        ' Printing is refused when no printer is installed. This avoids opening a print dialog
        ' that has nothing to choose.
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then 'Check for installed Printers
            MsgBox("No installed printers found", vbOKOnly, Title)
            Exit Sub
        End If
        stdprint()
    End Sub
    Private Sub stdprint()
        setdgvPreview_Print()
    End Sub
    ''' <summary>
    ''' Landscape is the default. lp and pc are reset only when the user confirms the dialog, so
    ''' each job starts at the first grid row and at page 1.
    ''' </summary>
    Private Sub setdgvPreview_Print()
        Dim pd As New System.Drawing.Printing.PrintDocument()
        pd.DefaultPageSettings.Landscape = True
        pd.DocumentName = Title
        AddHandler pd.PrintPage, AddressOf dgvPreview_Print
        Dim ppd As New System.Windows.Forms.PrintDialog()
        ppd.Document = pd
        Dim result As System.Windows.Forms.DialogResult = ppd.ShowDialog()
        If result = System.Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            pd.Print()
        End If
    End Sub

    ''' <summary>
    ''' PrintDocument calls this once per page. It draws a header (account name setting, title,
    ''' account, age filter), then the column headers, then grid rows from lp until the page is
    ''' full. It sets HasMorePages so that it is called again for any rows left over.
    ''' </summary>
    Private Sub dgvPreview_Print _
           (ByVal sender As Object, _
           ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim printFont As New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
        Dim tFont As New System.Drawing.Font("Arial", 10)
        Dim printFontS As New System.Drawing.Font("Arial", 7)
        Dim printFormat As New System.Drawing.StringFormat
        Try
            Dim cCount As Integer
            Dim leftMargin As Single = e.MarginBounds.Left
            Dim topMargin As Single = e.MarginBounds.Top
            Dim fHeight As Single = printFontS.GetHeight(e.Graphics)
            Dim fHeightB As Single = tFont.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, printFont, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin += fHeightB : topMargin += fHeightB
            e.Graphics.DrawString(Title, tFont, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin += fHeightB : topMargin += fHeight
            e.Graphics.DrawString("account: " & cmbAccountIDs.Text, printFontS, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin += fHeightB
            Dim row As Integer = cmbAccountIDs.SelectedIndex
            ' With no account selected, only the header is drawn. HasMorePages keeps its default
            ' of False, so the job ends after this page.
            If row < 0 Then Exit Sub
            Dim dataObjectsTrans As New rem_gen.glExtTransactionsdata
            Dim rowsPerPage As Single
            Dim balanceFilter As Integer
            Dim Xstr As String
            ' Same age buckets as getOsInvoices, so the printed filter matches the invoices that
            ' were loaded.
            If RadioODaysMore.IsChecked Then
                balanceFilter = 0
            ElseIf Radio30DaysMore.IsChecked Then
                balanceFilter = 30
            ElseIf Radio60DaysMore.IsChecked Then
                balanceFilter = 60
            ElseIf Radio90DaysMore.IsChecked Then
                balanceFilter = 90
            End If
            Xstr = dtIndex.Rows(row).Item("CurrencySymbol")
            e.Graphics.DrawString("filter  More than Days: " & balanceFilter.ToString & "  Outstanding Value: " & Xstr & " " & txtOutstanding.Text, printFontS, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin += fHeightB
            Dim tpoint As New System.Drawing.Point(e.MarginBounds.Left, CInt(topMargin))
            Dim bpoint As New System.Drawing.Point(e.MarginBounds.Right, CInt(topMargin))
            e.Graphics.DrawLine(System.Drawing.Pens.Black, tpoint, bpoint)
            topMargin += fHeight
            Dim count As Integer = 0
            ' Only visible columns are printed. With the columns set up in setdgvPreview_Style,
            ' that is 8 columns: Date, Account, Name, Invoice, Original, Remaining, Paid and Days.
            For count = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(count).Visible Then
                    cCount = cCount + 1
                End If
            Next
            ' Gives every visible column an equal width, stored as Integer. For example, a
            ' 900-unit margin width over 8 columns gives 112.5, which the Integer assignment
            ' rounds to 112.
            cCount = (e.MarginBounds.Right - e.MarginBounds.Left) / cCount


            printFormat.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
            For i As Integer = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(i).Visible Then
                    Dim rect As New System.Drawing.RectangleF(leftMargin, topMargin, cCount, fHeight)
                    e.Graphics.DrawString(dgvPreview.Columns(i).HeaderText.ToString, printFontS, System.Drawing.Brushes.Black, rect, printFormat)
                    leftMargin = leftMargin + rect.Width
                End If
            Next

            topMargin += fHeightB
            leftMargin = e.MarginBounds.Left
            ' Each row takes two small-font line heights, and 25 units are kept free above the
            ' bottom margin for the footer line. For example, bottom 750, top 200 and height 11
            ' give 525 / 22 = 23.86, which rounds to 24 rows.
            rowsPerPage = CInt((e.MarginBounds.Bottom - 25 - topMargin) / (fHeight + fHeight))
            count = 0
            While count < rowsPerPage
                ' Stops when every grid row has been printed. The same check lets the last page
                ' end early.
                If lp = dgvPreview.Rows.Count Then
                    Exit While
                End If
                For c As Integer = 0 To dgvPreview.Columns.Count - 1
                    If dgvPreview.Columns(c).Visible Then
                        Dim rect As New System.Drawing.RectangleF(leftMargin, topMargin, cCount, fHeight)
                        If c < dgvPreview.Columns.Count - 1 Then
                            printFormat.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                        Else
                            printFormat.Trimming = System.Drawing.StringTrimming.None
                        End If
                        ' Date cells are parsed again from their formatted text and printed in
                        ' short date form. Empty date cells are printed as they are.
                        If dgvPreview.Rows(lp).Cells(c).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvPreview.Rows(lp).Cells(c).FormattedValue) <> "" Then

                            e.Graphics.DrawString(DateTime.Parse(dgvPreview.Rows(lp).Cells(c).FormattedValue.ToString).ToShortDateString, printFontS, System.Drawing.Brushes.Black, rect, printFormat)
                        Else
                            e.Graphics.DrawString(dgvPreview.Rows(lp).Cells(c).FormattedValue.ToString, printFontS, System.Drawing.Brushes.Black, rect, printFormat)
                        End If
                        leftMargin = leftMargin + rect.Width
                    End If
                Next
                topMargin += fHeight : topMargin += fHeight
                leftMargin = e.MarginBounds.Left
                count = count + 1
                ' lp is not reset between pages, so the next PrintPage call continues with the
                ' following row.
                lp = lp + 1
            End While

            ' If more lines exist, print another page.
            If lp < dgvPreview.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            Dim bpointf As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim bpointX As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, bpointf, bpointX)
            ' pc counts pages within the job. The footer below shows it together with the print
            ' time and the user name setting.
            pc = pc + 1
            e.Graphics.DrawString("Page: " + pc.ToString, printFontS, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " + Now() + "  Printed by: " + My.Settings.UserName, printFontS, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to print transactions  ", ex.Message, True)
        Finally
            ' The fonts and the format are created again on each page, so they are disposed on
            ' each page, even when drawing failed.
            printFont.Dispose()
            tFont.Dispose()
            printFontS.Dispose()
            printFormat.Dispose()
        End Try

    End Sub

    Private Sub btnExcelDatatable_Click(sender As System.Object, e As System.EventArgs)
        stdexcel()
    End Sub

    ''' <summary>
    ''' Sends the grid's bound table, table 0 of dsInvoices, to the Excel export helper with an
    ''' empty second argument.
    ''' </summary>
    Private Sub stdexcel()
        Dim excelTest As New pmsPrintFunctions.ExcelPrintData
        excelTest.CopyToExcel(dgvPreview.DataSource, "")

    End Sub

    ''' <summary>
    ''' Builds the allocation table once. Its columns are the ones filled by addTodtCustInvoicesPaid
    ''' and adjustdtCustInvoicesPaidIfPreviouslyPaid. cmbInvoices shows each row's InvoiceNo text,
    ''' which those functions build as "invoice: amount".
    ''' </summary>
    Private Sub tableSchema()
        dtTotals.Columns.Add(New DataColumn("TransactionID", GetType(Integer)))
        dtTotals.Columns.Add(New DataColumn("AccountID", GetType(Integer)))
        dtTotals.Columns.Add(New DataColumn("Discount", GetType(Decimal)))
        dtTotals.Columns.Add(New DataColumn("ConversionRate", GetType(Decimal)))
        dtTotals.Columns.Add(New DataColumn("TotalPaid", GetType(Decimal)))
        dtTotals.Columns.Add(New DataColumn("Remaining", GetType(Decimal)))
        dtTotals.Columns.Add(New DataColumn("InvoiceNo", GetType(String)))
        dtTotals.Columns.Add(New DataColumn("JournalName", GetType(String)))
        cmbInvoices.DisplayMemberPath = "InvoiceNo"
        cmbInvoices.ItemsSource = dtTotals.DefaultView
    End Sub

    ''' <summary>
    ''' Shows the balance of the registry-selected bank account. It expects exactly one row. Any
    ''' other count marks the account as unavailable and resets bankAccountID to 0, which then
    ''' blocks btnPost.
    ''' </summary>
    Private Function ledgerBal() As Boolean
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim glObjectM As rem_gen.IglAccountsform = CType(Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)
            Dim dataObjectsTrans As New rem_gen.glExtTransactionsdata
            dataObjectsTrans.AccountID = bankAccountID
            Dim dtBal As New DataTable
            ' Copy makes a local table from the result returned by the remote call.
            dtBal = glObjectM.loadAccountBalance(dataObjectsTrans, My.Settings.UserID, m_UserS).Copy
            If dtBal.Rows.Count = 1 Then
                lblBankBalance.Text = "Balance: " + dtBal.Rows(0).Item("BalancePrefix") + " " + My.Settings.CurrencySymbol + " " + CDec(dtBal.Rows(0).Item("Balance")).ToString("N2")
                lblSelectedBankAccount.Text = "Bank Account: " & bankAccountID.ToString & "  " + dtBal.Rows(0).Item("AccountName")
            Else
                lblBankBalance.Text = "Balance:   not available"
                lblSelectedBankAccount.Text = "Bank Account: " & bankAccountID.ToString & "  not available"
                bankAccountID = 0
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            ErrorMsgWrite.WriteMsg(Title & ",  Error - unable to get bank account details ", ex.Message, True)
        End Try
    End Function

    ''' <summary>
    ''' History file sits in the application folder and is named after the page's Name followed by
    ''' "index99.txt". It holds one search value per line and is written by saveIndexes. A missing
    ''' file is logged with the False flag and leaves the combo empty.
    ''' </summary>
    Private Sub loadSearchHistory()
        ' Read the file and display it line by line.
        Try
            Dim file As System.IO.StreamReader = New System.IO.StreamReader(My.Application.Info.DirectoryPath & "\" & Name & "index99.txt", True)
            Do While file.Peek() <> -1
                cmbSearchIndex.Items.Add(file.ReadLine())
            Loop
            file.Close()
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - Unable to read saved values ", ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' The grid shows bound columns only, because AutoGenerateColumns is False. The code reads
    ''' cells by column Name (Remaining, Paid, TransactionID, ConversionRate and others), so
    ''' renaming a column breaks those lookups.
    ''' </summary>
    Private Sub setdgvPreview_Style()
        ' Set property values appropriate for read-only display
        With dgvPreview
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
            .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver

            ' Add columns to the DataGridView.
            Dim dgvColumnVisD As New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvColumnVisD.DataPropertyName = "Date"
            dgvColumnVisD.Name = "Date"
            dgvColumnVisD.HeaderText = "Date"
            dgvColumnVisD.DefaultCellStyle.Format = "d"
            dgvColumnVisD.FillWeight = 80
            .Columns.Add(dgvColumnVisD)

            Dim dgvColumnVis As New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvColumnVis.DataPropertyName = "AccountID"
            dgvColumnVis.Name = "AccountID"
            dgvColumnVis.HeaderText = "Account"
            dgvColumnVis.FillWeight = 80
            .Columns.Add(dgvColumnVis)

            Dim dgvColumnVis2 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvColumnVis2.DataPropertyName = "AccountName"
            dgvColumnVis2.Name = "AccountName"
            dgvColumnVis2.HeaderText = "Name"
            dgvColumnVis2.FillWeight = 130
            .Columns.Add(dgvColumnVis2)

            Dim dgvColumnVis5 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvColumnVis5.DataPropertyName = "InvoiceNo"
            dgvColumnVis5.Name = "InvoiceNo"
            dgvColumnVis5.HeaderText = "Invoice"
            dgvColumnVis5.FillWeight = 85
            .Columns.Add(dgvColumnVis5)

            Dim dgvColumnVis11 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvColumnVis11.DataPropertyName = "OriginalAmount"
            dgvColumnVis11.Name = "OriginalAmount"
            dgvColumnVis11.HeaderText = "Original"
            dgvColumnVis11.FillWeight = 100
            .Columns.Add(dgvColumnVis11)

            Dim dgvColumnVis6 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvColumnVis6.DataPropertyName = "Remaining"
            dgvColumnVis6.Name = "Remaining"
            dgvColumnVis6.HeaderText = "Remaining"
            dgvColumnVis6.FillWeight = 100
            .Columns.Add(dgvColumnVis6)

            Dim dgvColumnVis15 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvColumnVis15.DataPropertyName = "Paid"
            dgvColumnVis15.Name = "Paid"
            dgvColumnVis15.HeaderText = "Paid"
            dgvColumnVis15.FillWeight = 100
            .Columns.Add(dgvColumnVis15)

            Dim dgvColumnVis4 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvColumnVis4.DataPropertyName = "Days"
            dgvColumnVis4.Name = "Days"
            dgvColumnVis4.HeaderText = "Days"
            dgvColumnVis4.FillWeight = 80
            .Columns.Add(dgvColumnVis4)

            ' The hidden columns still hold values that the code reads: the rate for allocations
            ' and bad debts, Tax and Shipping for the invoice lines dialog, and TransactionID as
            ' the allocation key.
            Dim dgvColumnVis3 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvColumnVis3.DataPropertyName = "ConversionRate"
            dgvColumnVis3.Name = "ConversionRate"
            dgvColumnVis3.HeaderText = "Rate"
            dgvColumnVis3.Visible = False
            .Columns.Add(dgvColumnVis3)

            Dim dgvColumnVis9 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvColumnVis9.DataPropertyName = "Tax"
            dgvColumnVis9.Name = "Tax"
            dgvColumnVis9.Visible = False
            .Columns.Add(dgvColumnVis9)

            Dim dgvColumnVis10 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvColumnVis10.DataPropertyName = "Shipping"
            dgvColumnVis10.Name = "Shipping"
            dgvColumnVis10.Visible = False
            .Columns.Add(dgvColumnVis10)

            Dim dgvColumnVis16 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvColumnVis16.DataPropertyName = "TransactionID"
            dgvColumnVis16.Name = "TransactionID"
            dgvColumnVis16.Visible = False
            .Columns.Add(dgvColumnVis16)

            Dim dgvColumnVis8 As New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgvColumnVis8.DataPropertyName = "Net"
            dgvColumnVis8.Name = "Net"
            dgvColumnVis8.Visible = False
            .Columns.Add(dgvColumnVis8)
        End With
    End Sub

    ''' <summary>
    ''' Only marks the event as handled once loading is over. It does not change any state.
    ''' </summary>
    Private Sub cmbSearchFilter_SelectionChanged(sender As Object, e As RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If
        e.Handled = True

    End Sub

    ''' <summary>
    ''' Fills the "Row n of m" label and the account balance label from the Row, Count and Bal
    ''' columns of the selected dtIndex row. With no selection, it leaves "Row 0 of 0" and returns
    ''' the default False.
    ''' </summary>
    Private Function indexBinding() As Boolean
        lblRowCount.Text = "Row 0 of 0"
        Dim rowX As Integer = cmbAccountIDs.SelectedIndex
        If rowX >= 0 Then
            Try
                lblRowCount.Text = "Row " & dtIndex.Rows(rowX).Item("Row").ToString & " of " & dtIndex.Rows(rowX).Item("Count").ToString
                lblBalance.Text = "Balance: " + dtIndex.Rows(rowX).Item("Prefix") + " " + dtIndex.Rows(rowX).Item("CurrencySymbol") + " " + CDec(dtIndex.Rows(rowX).Item("Bal")).ToString("N2")
            Catch ex As Exception
                ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to read account index  ", ex.Message, True)
                Return False
            End Try
            Return True
        End If
    End Function

    ''' <summary>
    ''' Fetches the neighbouring page of the account index. dir 1 moves forward and dir 0 moves
    ''' back, starting from the selected account. The key is the AccountID in ID mode (0) or the
    ''' AccountName in name mode (1). An empty result keeps the current list.
    ''' </summary>
    Private Function loadNext(dir As Integer) As Boolean

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim adminCustomer As rem_gen.IadminCustomer = CType(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
            Dim dtSearch As New DataTable
            Dim i As Integer
            i = cmbAccountIDs.SelectedIndex
            If i < 0 Then Exit Function
            If chkSearchBy.IsChecked = False Then
                dtSearch = adminCustomer.indexNext(dtIndex.Rows(i).Item("AccountID"), dir, 0, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = True Then
                dtSearch = adminCustomer.indexNext(dtIndex.Rows(i).Item("AccountName"), dir, 1, My.Settings.UserID, m_UserS).Copy
            End If
            If dtSearch.Rows.Count > 0 Then
                lf = 0
                dtIndex.Clear()
                ' Clone copies only the schema. Rows are imported one at a time while the combo
                ' items are added, so row k and item k stay aligned.
                dtIndex = dtSearch.Clone
                cmbAccountIDs.Items.Clear()
                Dim k As Integer = 0
                For Each rowP As DataRow In dtSearch.Rows
                    dtIndex.ImportRow(rowP)
                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(k, rowP.Item("AccountID"), rowP.Item("AccountName"), ""))
                    k = k + 1
                Next
                ' lf returns to 1 before SelectedIndex is set. This lets the selection change run
                ' the handler that loads the balance and invoices. Going forward selects the first
                ' new item and going back selects the last, so stepping continues smoothly across
                ' the page boundary.
                lf = 1
                If dir = 1 Then
                    cmbAccountIDs.SelectedIndex = 0
                ElseIf dir = 0 Then

                    cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1
                End If
                dtIndex.AcceptChanges()
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to load index ", ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Clears the current allocations before loading the new account's invoices, so amounts never
    ''' carry over from one customer to another.
    ''' </summary>
    Private Sub cmbAccountIDs_SelectionChanged(sender As Object, e As RoutedEventArgs)
        If lf = 0 Then Exit Sub
        indexBinding()
        clearPayments()
        getBalance()
        getOsInvoices()
        e.Handled = True
    End Sub

    Private Sub btnGo_Click(sender As System.Object, e As System.EventArgs)
        findIndex(cmbAccountIDs.Text)
    End Sub

    ''' <summary>
    ''' Escape or Return runs a search for the typed account text.
    ''' </summary>
    Private Sub cmbAccountIDs_Keydown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Return Then
            findIndex(cmbAccountIDs.Text)
            e.Handled = True
        End If
    End Sub


    Private Sub btnIndexFind_Click(sender As System.Object, e As System.EventArgs)
        findIndex(cmbSearchIndex.Text)
    End Sub

    Private Sub cmbSearchIndex_Keydown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Return Then
            findIndex(cmbSearchIndex.Text)
            e.Handled = True
        End If
    End Sub

    Private Sub cmbSearchIndex_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If
        If e.AddedItems.Count > 0 Then
            findIndex(e.AddedItems.Item(0).ToString)
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' In name mode (1), the text is sent as typed. In ID mode (0), it must parse as a whole number
    ''' first; for example, "12a" is rejected before any remote call. On a hit, dtIndex and the
    ''' account list are replaced, and FindString moves to the top of the search history.
    ''' </summary>
    Private Sub findIndex(FindString As String)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            Dim adminCustomer As rem_gen.IadminCustomer = CType(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
            Dim dt As New DataTable
            If chkSearchBy.IsChecked = True Then
                dt = adminCustomer.indexFind(1, FindString, 1, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = False Then
                Dim idValue As Long
                If Not Long.TryParse(FindString, idValue) Then
                    System.Windows.Forms.MessageBox.Show("Value must be a whole number", "Index Search", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)
                    Exit Sub
                End If
                dt = adminCustomer.indexFind(0, FindString, 1, My.Settings.UserID, m_UserS).Copy
            End If
            If dt.Rows.Count > 0 Then
                dtIndex.Clear()
                dtIndex = dt.Copy
                lf = 0
                ' Removing the value before inserting it at position 0 keeps the history free of
                ' duplicates, with the newest value first.
                If cmbSearchIndex.Items.Contains(FindString) Then
                    cmbSearchIndex.Items.Remove(FindString)
                End If
                cmbSearchIndex.Items.Insert(0, FindString)
                cmbSearchIndex.Text = ""
                cmbAccountIDs.Items.Clear()
                For i As Integer = 0 To dtIndex.Rows.Count - 1
                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(i, dtIndex.Rows(i).Item("AccountID"), dtIndex.Rows(i).Item("AccountName"), "Index"))
                Next
                ' lf is still 0 here, so the selection handler returns early. That is why the
                ' refresh chain is called explicitly just below.
                If cmbAccountIDs.Items.Count > 0 Then
                    cmbAccountIDs.SelectedIndex = 0
                End If
                lf = 1
                indexBinding()
                ' Same order as the selection handler: labels, clear allocations, balance, then
                ' invoices.
                clearPayments()
                getBalance()
                getOsInvoices()
            Else
                System.Windows.Forms.MessageBox.Show("Account not found.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to find value ", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Within the list, this just moves the selection. At the first item, it loads the previous
    ''' page of the index instead.
    ''' </summary>
    Private Sub btnIndexPrevious_Click(sender As Object, e As System.EventArgs)
        If cmbAccountIDs.SelectedIndex > 0 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex - 1
        ElseIf cmbAccountIDs.SelectedIndex = 0 Then
            loadNext(0)
        End If
    End Sub

    ''' <summary>
    ''' At the last item, it loads the next page. With an empty list both sides are -1, so loadNext
    ''' runs and returns at once because no account is selected.
    ''' </summary>
    Private Sub btnIndexNext_Click(sender As Object, e As System.EventArgs)
        If cmbAccountIDs.SelectedIndex < cmbAccountIDs.Items.Count - 1 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex + 1
        ElseIf cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1 Then
            loadNext(1)
        End If
    End Sub

    ''' <summary>
    ''' Opens the address dialog for the selected account. The result is not used.
    ''' </summary>
    Private Sub btnModifyAddresses_Click(sender As Object, e As System.EventArgs)
        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim rowX As Integer = cmbAccountIDs.SelectedIndex
        If rowX < 0 Then Exit Sub
        Dim aL As New frmAdrDetailsDLG
        aL.UserID = My.Settings.UserID
        aL.UserS = m_UserS
        aL.AccountID = dtIndex.Rows(rowX).Item("AccountID")
        aL.AccountName = dtIndex.Rows(rowX).Item("AccountName")
        aL.EntityType = 3
        aL.ShowDialog()
        If aL.DialogResult = System.Windows.Forms.DialogResult.OK Then
        End If
        aL.Dispose()
    End Sub
    ''' <summary>
    ''' Shows the customer's balance. When the account's currency differs from the home currency, "
    ''' @ rate" is appended; for example, rate 1.2345 with "####.00" shows "@ 1.23". If dT5 has no
    ''' rows, the exception is caught and logged.
    ''' </summary>
    Private Sub getBalance()
        Dim rowx As Integer = cmbAccountIDs.SelectedIndex
        If rowx < 0 Then Exit Sub
        Dim glData2 As New glGetData
        Dim dT5 As New DataTable
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            dT5 = glData2.getBalanceOnly(dtIndex.Rows(rowx).Item("AccountID"), 3, My.Settings.UserID, m_UserS)
            Dim Xstr As String = ""
            If dtIndex.Rows(rowx).Item("CurrencyID") <> My.Settings.CurrencyID Then
                Xstr = " @ " & Format(dtIndex.Rows(rowx).Item("ConversionRate"), "####.00")
            End If
            lblBalance.Text = "Balance   " & dT5.Rows(0).Item("Prefix") & "  " & dtIndex.Rows(rowx).Item("CurrencySymbol") & " " & CDec(dT5.Rows(0).Item("Bal")).ToString("N2") & " " & Xstr
            ' A debit ("Dr") balance cannot be applied as credit, so the box is unchecked. This
            ' makes the following block skip.
            If dT5.Rows(0).Item("Prefix") = "Dr" And chkCreditBalanceApply.IsChecked = True Then
                System.Windows.Forms.MessageBox.Show("Apply Credit Balance can only be used for a credit balance", "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)
                chkCreditBalanceApply.IsChecked = False
            End If
            ' With a credit balance and the box checked, the whole balance becomes the payment
            ' total and the page enters UseBalance mode.
            If dT5.Rows(0).Item("Prefix") <> "Dr" And chkCreditBalanceApply.IsChecked = True Then
                txtTotalPayment.Text = CDec(dT5.Rows(0).Item("Bal")).ToString("N2")
                txtCaptionText.Text = "UseBalance"
                txtCaptionText.ToolTip = "Payment Status - Use Balance "
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & ", " & " Error - unable to load account balance ", ex.Message, True)
        End Try
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' clearPayments always unchecks the box, so the clicked state is saved first and restored
    ''' afterwards. Unchecking returns the caption to Preview. getBalance then either fills in
    ''' UseBalance or rejects a debit balance.
    ''' </summary>
    Private Sub chkCreditBalanceApply_Click(sender As Object, e As System.EventArgs)
        Dim stat As Boolean = chkCreditBalanceApply.IsChecked
        clearPayments()
        chkCreditBalanceApply.IsChecked = stat
        If chkCreditBalanceApply.IsChecked = False Then
            txtCaptionText.Text = "Preview"
        End If
        getBalance()
        setInvoicesBind()
    End Sub

    ''' <summary>
    ''' Changing the age filter changes the set of invoices, so allocations are cleared first. The
    ''' same holds for the 30, 60 and 90 day buttons.
    ''' </summary>
    Private Sub RadioODaysMore_Click(sender As Object, e As System.EventArgs)
        clearPayments()
        getOsInvoices()
    End Sub

    Private Sub Radio30DaysMore_Click(sender As Object, e As System.EventArgs)
        clearPayments()
        getOsInvoices()
    End Sub

    Private Sub Radio60DaysMore_Click(sender As Object, e As System.EventArgs)
        clearPayments()
        getOsInvoices()
    End Sub

    Private Sub Radio90DaysMore_Click(sender As Object, e As System.EventArgs)
        clearPayments()
        getOsInvoices()
    End Sub
    ''' <summary>
    ''' Clicking or sorting can change the selected row, so the entry fields are filled again from
    ''' the new selection.
    ''' </summary>
    Private Sub dgvPreview_Click(sender As Object, e As System.EventArgs) Handles dgvPreview.Click
        setInvoicesBind()
    End Sub

    Private Sub dgvPreview_Sorted(sender As Object, e As System.EventArgs) Handles dgvPreview.Sorted
        setInvoicesBind()
    End Sub

    ''' <summary>
    ''' Moves one row up using CurrentCell. With FullRowSelect, this also changes the selected row
    ''' that payInvoice reads.
    ''' </summary>
    Private Sub btnPreviousPreview_Click(sender As Object, e As System.EventArgs)
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        If dgvPreview.SelectedRows(0).Index > 0 Then
            dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex - 1).Cells(0)
            setInvoicesBind()
        End If
    End Sub

    Private Sub btnNextPreview_Click(sender As Object, e As System.EventArgs)
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        If dgvPreview.SelectedRows(0).Index < dgvPreview.Rows.Count - 1 Then
            dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex + 1).Cells(0)
            setInvoicesBind()
        End If
    End Sub
    ''' <summary>
    ''' Opens the bad debt dialog for the selected invoice on the sales ledger. On OK without
    ''' Cancel, the dialog's value moves from Remaining to Paid in the grid only, rounded to 4
    ''' places; for example, Remaining 100 and value 30 give Remaining 70 and Paid 30. No dtTotals
    ''' row is added.
    ''' </summary>
    Private Sub btnBadDebt_Click(sender As Object, e As System.EventArgs)
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        Dim MydlgS As frmbcJrBDebtDLG
        Dim rowX As Integer = cmbAccountIDs.SelectedIndex
        If rowX < 0 Then Exit Sub
        MydlgS = New frmbcJrBDebtDLG
        MydlgS.Ledger = "SL"
        MydlgS.InvoiceNo = CStr(dgvPreview.SelectedRows(0).Cells("InvoiceNo").Value)
        MydlgS.Text = "Invoice Bad Debt - Invoice No: " + dgvPreview.SelectedRows(0).Cells("InvoiceNo").Value
        MydlgS.txtNotes.Text = "Invoice: " + dgvPreview.SelectedRows(0).Cells("InvoiceNo").Value
        MydlgS.AccountID = dtIndex.Rows(rowX).Item("AccountID")
        MydlgS.TransactionID = dgvPreview.SelectedRows(0).Cells("TransactionID").Value
        MydlgS.Remaining = CDec(dgvPreview.SelectedRows(0).Cells("Remaining").Value)
        MydlgS.ConversionRate = CDec(dgvPreview.SelectedRows(0).Cells("ConversionRate").Value)
        MydlgS.txtValue.Text = Format(dgvPreview.SelectedRows(0).Cells("Remaining").Value, "####.0000")
        MydlgS.lblRemaining.Text = "Values: " + dtIndex.Rows(rowX).Item("CurrencySymbol")
        MydlgS.ShowDialog()
        If MydlgS.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If MydlgS.Cancel = True Then
                MydlgS.Dispose()
                Exit Sub
            End If
            dgvPreview.SelectedRows(0).Cells("Remaining").Value = Decimal.Round(CDec(dgvPreview.SelectedRows(0).Cells("Remaining").Value - CDec(MydlgS.txtValue.Text)), 4)
            dgvPreview.SelectedRows(0).Cells("Paid").Value = Decimal.Round(CDec(dgvPreview.SelectedRows(0).Cells("Paid").Value + CDec(MydlgS.txtValue.Text)), 4)

            getBalance()
        End If
        MydlgS.Dispose()
    End Sub

    ''' <summary>
    ''' Resets the entry fields and shows "Row n of m", where n is 0 when nothing is selected. It
    ''' then pre-fills the pay value with the selected invoice's Remaining to 4 places.
    ''' getPercentageDiscount may lower that value by a discount.
    ''' </summary>
    Private Sub setInvoicesBind()
        Try
            txtInvoicePaidValue.Text = ""
            txtDiscount.Text = "0.00"
            txtInvoicePaidValue.Background = Brushes.White
            txtDiscount.Background = Brushes.White
            txtDiscountPercentage.Background = Brushes.White
            Dim selectedDt = -1
            If dgvPreview.SelectedRows.Count > 0 Then
                selectedDt = dgvPreview.SelectedRows(0).Index
            End If
            lblRowPreview.Text = "Row " & (selectedDt + 1).ToString & " of " & dgvPreview.Rows.Count.ToString
            If selectedDt < 0 Then Exit Sub
            txtInvoicePaidValue.Text = CDec(dgvPreview.SelectedRows(0).Cells("Remaining").Value).ToString("N4")
            getPercentageDiscount()
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & ",  Error - unable to read invoice details   ", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the open invoices for the selected account, using an age filter of 0, 30, 60 or 90
    ''' days from the radio buttons (0 if none is checked). It returns False when there is no index,
    ''' lf is 0, or no table comes back. Otherwise it binds table 0 to the grid and refreshes the
    ''' totals.
    ''' </summary>
    Private Function getOsInvoices() As Boolean
        If dtIndex.Rows.Count = 0 Then Return False
        If lf = 0 Then Return False
        Dim rowX As Integer
        Dim balanceFilter As Integer
        Dim Xstr As String
        Try
            dsInvoices.Clear()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim isjO As rem_gen.Isj = CType(Activator.GetObject(GetType(rem_gen.Isj), locationURI), rem_gen.Isj)
            rowX = cmbAccountIDs.SelectedIndex
            If rowX < 0 Then Exit Function
            If RadioODaysMore.IsChecked Then
                balanceFilter = 0
            ElseIf Radio30DaysMore.IsChecked Then
                balanceFilter = 30
            ElseIf Radio60DaysMore.IsChecked Then
                balanceFilter = 60
            ElseIf Radio90DaysMore.IsChecked Then
                balanceFilter = 90
            End If
            Xstr = dtIndex.Rows(rowX).Item("CurrencySymbol")
            ' Placeholder text, shown until setCaptionText replaces it with the real sum further
            ' down.
            txtOutstanding.Text = "Outstanding Value: " & Xstr & " " & "0.0"
            dsInvoices = isjO.osInvoicesLoad(dtIndex.Rows(rowX).Item("AccountID"), balanceFilter, My.Settings.UserID, m_UserS).Copy
            If dsInvoices.Tables.Count = 0 Then Return False
            ' Marks TransactionID as a hidden column of the table.
            dsInvoices.Tables(0).Columns("TransactionID").ColumnMapping = MappingType.Hidden
            dgvPreview.DataSource = dsInvoices.Tables(0)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & ",  Error - unable to load outstanding invoice details   ", ex.Message, True)
            Return False
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
        ' Reached only on the success path, because the Exit Function and Return statements above
        ' leave after Finally runs.
        setInvoicesBind()
        setCaptionText()
        Return True
    End Function


    ''' <summary>
    ''' Sums Remaining over every grid row for the outstanding total; for example, 120.50 and 79.50
    ''' show "200.00". It also puts the account's currency symbol on the discount and pay amount
    ''' labels.
    ''' </summary>
    Private Sub setCaptionText()
        Try
            Dim netBalance As Decimal
            For i As Integer = 0 To dgvPreview.Rows.Count - 1
                netBalance = CDec(dgvPreview.Rows(i).Cells("Remaining").Value + netBalance)
            Next
            Dim rowX As Integer = cmbAccountIDs.SelectedIndex
            If rowX < 0 Then Exit Sub
            Dim Xstr As String = dtIndex.Rows(rowX).Item("CurrencySymbol")
            txtOutstanding.Text = "Outstanding Totals: " & Xstr & " " & netBalance.ToString("N2")
            lblDiscount.Text = "Discount " & Xstr
            lblInvoiceAmount.Text = "Pay Amount " & Xstr
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & ",  Error - unable to read outstanding invoice balance totals   ", ex.Message, True)
        End Try
    End Sub


    ''' <summary>
    ''' Acts only in percentage mode. An empty box becomes "0.0". An invalid value turns the box
    ''' yellow and leaves the fields as they were.
    ''' </summary>
    Private Sub txtDiscountPercentage_KeyUp(sender As Object, e As KeyEventArgs)
        txtDiscountPercentage.Background = Brushes.White
        If chkSetDiscountPercentage.IsChecked = True Then
            If txtDiscountPercentage.Text = "" Then
                txtDiscountPercentage.Text = "0.0"
            End If
            If verifyDecimalPercentage.valid(txtDiscountPercentage.Text) = False Then
                txtDiscountPercentage.ToolTip = "Value must be entered in a ##.00 format"
                txtDiscountPercentage.Background = Brushes.Yellow
                Exit Sub
            End If
            setInvoicesBind()
        End If
    End Sub

    ''' <summary>
    ''' Acts only in amount mode. It validates the discount text in the same way before the fields
    ''' are refreshed.
    ''' </summary>
    Private Sub txtDiscount_KeyUp(sender As Object, e As KeyEventArgs)
        txtDiscount.Background = Brushes.White
        If chkSetDiscountPercentage.IsChecked = False Then
            If txtDiscount.Text = "" Then
                txtDiscount.Text = "0.0"
            End If
            If verifyDecimal.valid(txtDiscount.Text) = False Then
                txtDiscount.ToolTip = "Value must be entered in a ##.00 format"
                txtDiscount.Background = Brushes.Yellow
                Exit Sub
            End If
            setInvoicesBind()
        End If
    End Sub

    ''' <summary>
    ''' Toggling the mode always checks the percentage text, even when switching to amount mode. An
    ''' invalid percentage blocks the refresh.
    ''' </summary>
    Private Sub chkSetDiscountPercentage_Click(sender As Object, e As System.EventArgs)
        txtDiscountPercentage.Background = Brushes.White
        If txtDiscountPercentage.Text = "" Then txtDiscountPercentage.Text = "0.0"
        If verifyDecimalPercentage.valid(txtDiscountPercentage.Text) = False Then
            txtDiscountPercentage.ToolTip = "Value must be entered in a ##.00 format"
            txtDiscountPercentage.Background = Brushes.Yellow
            Exit Sub
        End If
        setInvoicesBind()
    End Sub

    ''' <summary>
    ''' In percentage mode, discount = Remaining × percent / 100 and pay = Remaining − discount; for
    ''' example, 250 at 2.5 gives 6.2500 and 243.7500. In amount mode, the discount is capped at
    ''' Remaining. "####.0000" drops the leading zero, so 0.5 shows as ".5000".
    ''' </summary>
    Private Sub getPercentageDiscount()
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        If chkSetDiscountPercentage.IsChecked = True Then
            If Not verifyDecimalPercentage.valid(txtDiscountPercentage.Text) Then Exit Sub
            txtDiscount.Text = Format(dgvPreview.SelectedRows(0).Cells("Remaining").Value * CDec(txtDiscountPercentage.Text) / 100, "####.0000")
            txtInvoicePaidValue.Text = Format(dgvPreview.SelectedRows(0).Cells("Remaining").Value - CDec(txtDiscount.Text), "####.0000")
        Else
            If verifyDecimal.valid(txtDiscount.Text) = True Then
                If CDec(txtDiscount.Text) > dgvPreview.SelectedRows(0).Cells("Remaining").Value Then
                    txtDiscount.Text = dgvPreview.SelectedRows(0).Cells("Remaining").Value
                End If
                txtInvoicePaidValue.Text = Format(dgvPreview.SelectedRows(0).Cells("Remaining").Value - CDec(txtDiscount.Text), "####.0000")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Escape or Return in the pay amount box allocates the amount, just like the Pay button.
    ''' </summary>
    Private Sub txtInvoicePaidValue_KeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Return Then
            payInvoice()

        End If
    End Sub

    Private Sub btnPayInvoice_Click(sender As Object, e As System.EventArgs)
        payInvoice()
    End Sub

    ''' <summary>
    ''' Allocates the entered amount and discount to the selected invoice. This changes dtTotals and
    ''' the grid, but nothing is sent to the server until Post. Several guards must pass first: a
    ''' payment mode other than Preview, ReversePayment, or an already saved payment; a non-negative
    ''' total; a numeric amount; and a valid, non-negative discount.
    ''' </summary>
    Private Sub payInvoice()
        If dgvPreview.Rows.Count = 0 Then Exit Sub
        If txtCaptionText.Text = "Preview" Then
            System.Windows.Forms.MessageBox.Show("Payment Method not selected", "Customer Payments", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Exit Sub
        End If
        If txtCaptionText.Text = "ReversePayment" Then
            System.Windows.Forms.MessageBox.Show("Invoices cannot be reverse paid", "Customer Payments", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Exit Sub
        End If
        If txtCaptionText.Text = "Payment Saved" Then
            Exit Sub
        End If
        If CDec(txtTotalPayment.Text) < 0.0 Then
            System.Windows.Forms.MessageBox.Show("Payment cannot be negative", "Customer Payments", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            Exit Sub
        End If
        txtInvoicePaidValue.Background = Brushes.White
        txtDiscount.Background = Brushes.White
        txtDiscountPercentage.Background = Brushes.White
        If IsNumeric(txtInvoicePaidValue.Text) = False Then
            txtInvoicePaidValue.ToolTip = "Value must be entered in a ##.00 format"
            txtInvoicePaidValue.Background = Brushes.Yellow
            Exit Sub
        End If
        Dim Paid As Decimal
        Dim PaidOK As Decimal = txtInvoicePaidValue.Text
        Dim result As String
        Dim disc As Decimal
        Dim totalPaid As Decimal
        Dim totalDiscount As Decimal
        If txtDiscount.Text = "" Then
            txtDiscount.Text = "0"
        End If
        If verifyDecimal.valid(txtDiscount.Text) = False Then
            txtDiscount.ToolTip = "Value must be entered in a ##.00 format"
            txtDiscount.Background = Brushes.Yellow
            Exit Sub
        End If
        If CDec(txtDiscount.Text) < 0.0 Then
            txtDiscount.ToolTip = "Value cannot be negative"
            txtDiscount.Background = Brushes.Yellow
            Exit Sub
        End If
        disc = txtDiscount.Text
        Dim i As Integer
        ' Paid is the amount already allocated to invoices in this payment, before this
        ' allocation.
        For i = 0 To dtTotals.Rows.Count - 1
            Paid = CDec(dtTotals.Rows(i).Item("TotalPaid") + Paid)
        Next

        ' If this allocation would go over the payment total, the user can pay only what is left.
        ' For example, total 500 with 350 already allocated and 200 entered offers 150, and OK
        ' sets PaidOK to 150.
        If Paid + PaidOK > CDec(txtTotalPayment.Text) Then
            result = System.Windows.Forms.MessageBox.Show("Insufficient Payment - Pay Balance ?   " & Format(CDec(txtTotalPayment.Text) - Paid, "####.0000"), "Customer Payments", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question)
            If result = System.Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
            PaidOK = CDec(txtTotalPayment.Text) - Paid
        End If

        ' In Payment mode, amount plus discount may not exceed the invoice's Remaining. In
        ' UseBalance mode this check does not run.
        If CDec(PaidOK + disc) > dgvPreview.SelectedRows(0).Cells("Remaining").Value And txtCaptionText.Text = "Payment" Then
            System.Windows.Forms.MessageBox.Show("Amount remaining exceeded.", "Customer Payments", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)
            Exit Sub
        End If

        If CDec(PaidOK + disc) > dgvPreview.SelectedRows(0).Cells("OriginalAmount").Value - dgvPreview.SelectedRows(0).Cells("Remaining").Value And txtCaptionText.Text = "ReversePayment" Then
            System.Windows.Forms.MessageBox.Show("Invoice value exceeded.", "Customer Payments", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)
            Exit Sub
        End If

        ' A discount larger than the payment needs confirmation but is allowed.
        If disc > PaidOK Then
            result = System.Windows.Forms.MessageBox.Show("Discount greater then payment.", "Customer Payments", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Asterisk)
            If result = System.Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        End If
        Try
            ' Briefly shows how much of the total was unallocated before this step.
            ' setInvoicesBind at the end fills the field again.
            txtInvoicePaidValue.Text = CDec(txtTotalPayment.Text) - Paid
            ' Adds to the invoice's existing allocation row if there is one. Otherwise it creates
            ' a new row.
            If adjustdtCustInvoicesPaidIfPreviouslyPaid(disc, PaidOK) Then
            Else
                addTodtCustInvoicesPaid(disc, PaidOK)
            End If
            ' Totals are taken over all allocation rows after this step and shown with the
            ' account's currency symbol.
            For i = 0 To dtTotals.Rows.Count - 1
                totalPaid = CDec(dtTotals.Rows(i).Item("TotalPaid") + totalPaid)
                totalDiscount = CDec(totalDiscount + dtTotals.Rows(i).Item("Discount"))
            Next
            Dim rowX As Integer = cmbAccountIDs.SelectedIndex
            If rowX < 0 Then Exit Sub
            Dim Xstr As String = dtIndex.Rows(rowX).Item("CurrencySymbol")
            txtInvoicesValueTotalPaid.Text = "Invoices Paid: " & Xstr & " " & totalPaid.ToString("N2")
            txtInvoicesValueTotalDiscount.Text = "Discount: " & Xstr & " " & totalDiscount.ToString("N2")
            ' The grid is updated after dtTotals, so the new dtTotals row records Remaining as it
            ' was before this payment. For example, Remaining 200 with pay 150 and discount 10
            ' gives Remaining 40 and Paid 160.
            If chkCreditBalanceApply.IsChecked = True Or txtCaptionText.Text = "Payment" Then
                dgvPreview.SelectedRows(0).Cells("Remaining").Value = Decimal.Round(CDec(dgvPreview.SelectedRows(0).Cells("Remaining").Value - PaidOK - disc), 4)
                dgvPreview.SelectedRows(0).Cells("Paid").Value = Decimal.Round(CDec(dgvPreview.SelectedRows(0).Cells("Paid").Value + PaidOK + disc), 4)
            Else
                If txtCaptionText.Text = "ReversePayment" Then
                    dgvPreview.SelectedRows(0).Cells("Remaining").Value = Decimal.Round(CDec(dgvPreview.SelectedRows(0).Cells("Remaining").Value + PaidOK), 4)
                    dgvPreview.SelectedRows(0).Cells("Paid").Value = Decimal.Round(CDec(dgvPreview.SelectedRows(0).Cells("Paid").Value - PaidOK), 4)
                End If
            End If

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & ",  Error - unable to pay selected invoice   ", ex.Message, True)
            Exit Sub
        End Try
        ' Refreshes the outstanding total and fills the entry fields again for the still-selected
        ' row.
        setCaptionText()
        setInvoicesBind()
    End Sub

    ''' <summary>
    ''' Finds the dtTotals row for the selected invoice's TransactionID and adds this payment
    ''' and discount to it, rounding to 4 places. It returns False when the invoice has not yet
    ''' been allocated, leaving the row to be created by addTodtCustInvoicesPaid.
    ''' </summary>
    Private Function adjustdtCustInvoicesPaidIfPreviouslyPaid(discount As Decimal, amtPaid As Decimal) As Boolean
        Dim cntr As Integer = 0
        Dim Sjr As Integer = dgvPreview.SelectedRows(0).Cells("TransactionID").Value
        For cntr = 0 To dtTotals.Rows.Count - 1
            If Sjr = dtTotals.Rows(cntr).Item("TransactionID") Then
                dtTotals.Rows(cntr).Item("AccountID") = dgvPreview.SelectedRows(0).Cells("AccountID").Value
                ' The display text is rebuilt with the running total for this invoice. For
                ' example, 100 and then 50 give "INV: 150.0000". The discount is added into the
                ' Discount column but not shown in the text.
                dtTotals.Rows(cntr).Item("InvoiceNo") = dgvPreview.SelectedRows(0).Cells("InvoiceNo").Value + ":  " + Format(amtPaid + dtTotals.Rows(cntr).Item("TotalPaid"), "####.0000")
                dtTotals.Rows(cntr).Item("Discount") = Decimal.Round(CDec(discount + dtTotals.Rows(cntr).Item("Discount")), 4)
                dtTotals.Rows(cntr).Item("TotalPaid") = Decimal.Round(CDec(amtPaid + dtTotals.Rows(cntr).Item("TotalPaid")), 4)
                dtTotals.Rows(cntr).Item("ConversionRate") = dgvPreview.SelectedRows(0).Cells("ConversionRate").Value
                dtTotals.AcceptChanges()
                ' Selects the updated row, so cmbInvoices shows the invoice that was just changed.
                cmbInvoices.SelectedIndex = cntr
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Creates the allocation row for an invoice not yet paid in this payment, with display text
    ''' such as "INV: 100.00  Disc: 5.00". JournalName is SJ for Payment or credit-balance use and
    ''' SJR for ReversePayment, and is left unset otherwise. Always returns True.
    ''' </summary>
    Private Function addTodtCustInvoicesPaid(discount As Decimal, amtPaid As Decimal) As Boolean
        Dim Sjr As Integer = dgvPreview.SelectedRows(0).Cells("TransactionID").Value
        Dim rowS As DataRow
        rowS = dtTotals.NewRow
        rowS("TransactionID") = Sjr
        rowS("InvoiceNo") = dgvPreview.SelectedRows(0).Cells("InvoiceNo").Value + ": " + Format(amtPaid, "####.00") + "  Disc: " + Format(discount, "####.00")
        rowS("AccountID") = dgvPreview.SelectedRows(0).Cells("AccountID").Value
        rowS("TotalPaid") = Decimal.Round(amtPaid, 4)
        rowS("Discount") = Decimal.Round(discount, 4)
        rowS("ConversionRate") = dgvPreview.SelectedRows(0).Cells("ConversionRate").Value
        rowS("Remaining") = dgvPreview.SelectedRows(0).Cells("Remaining").Value
        If chkCreditBalanceApply.IsChecked = True Or txtCaptionText.Text = "Payment" Then
            rowS("JournalName") = "SJ"
        ElseIf txtCaptionText.Text = "ReversePayment" Then
            rowS("JournalName") = "SJR"
        End If
        ' The new row goes to the top and is selected, so the newest allocation is the one shown.
        dtTotals.Rows.InsertAt(rowS, 0)
        dtTotals.AcceptChanges()
        cmbInvoices.SelectedIndex = 0
        Return True
    End Function
    ''' <summary>
    ''' Only marks the event as handled. Picking an allocation row does not change it.
    ''' </summary>
    Private Sub cmbInvoices_SelectionChanged(sender As Object, e As RoutedEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Opens the invoice lines for the selected invoice. The net value passed is Original − Tax −
    ''' Shipping; for example, 120 − 18 − 2 = 100.
    ''' </summary>
    Private Sub dgvPreview_DoubleClick(sender As Object, e As System.EventArgs) Handles dgvPreview.DoubleClick
        If dtIndex.Rows.Count = 0 Then Exit Sub
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        Dim rowX As Integer = cmbAccountIDs.SelectedIndex
        If rowX < 0 Then Exit Sub
        Dim accountName As String = dtIndex.Rows(rowX).Item("AccountName")
        Dim invoiceNo As String = dgvPreview.SelectedRows(0).Cells("InvoiceNo").Value
        Dim accountID As Integer = dtIndex.Rows(rowX).Item("AccountID")
        Dim ledger As String = "SL"
        Dim invoiceDate As Date = dgvPreview.SelectedRows(0).Cells("Date").Value
        Dim shipping As Decimal = dgvPreview.SelectedRows(0).Cells("Shipping").Value
        Dim tax As Decimal = dgvPreview.SelectedRows(0).Cells("Tax").Value
        Dim remaining As Decimal = dgvPreview.SelectedRows(0).Cells("Remaining").Value
        loadInvoiceDetails(invoiceNo, accountID, ledger, accountName, My.Settings.UserID, m_UserS, shipping, tax, remaining, invoiceDate, CDec(dgvPreview.SelectedRows(0).Cells("OriginalAmount").Value - dgvPreview.SelectedRows(0).Cells("Tax").Value - dgvPreview.SelectedRows(0).Cells("Shipping").Value))
    End Sub

    ''' <summary>
    ''' Chooses how the payment is received. This is refused while credit-balance use is checked and
    ''' only works from the Preview state. On OK, the dialog sets the Payment or ReversePayment
    ''' mode, the receipt total and PayReference. If the dialog reports Cancel, the page returns to
    ''' Preview with a zero total.
    ''' </summary>
    Private Sub btnSelectPayMode_Click(sender As Object, e As System.EventArgs)
        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim rowX As Integer = cmbAccountIDs.SelectedIndex
        If rowX < 0 Then Exit Sub
        If chkCreditBalanceApply.IsChecked = True Then
            System.Windows.Forms.MessageBox.Show("Use Account Credit Balance is checked", "Customer Payments", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)
            Exit Sub
        End If
        If txtCaptionText.Text = "Preview" Then
            Dim MydlgS1 As New frmbcModeDLG
            MydlgS1.lblValue.Text = "Value " + dtIndex.Rows(rowX).Item("CurrencySymbol")
            MydlgS1.Text = "Payment Transaction Type"
            MydlgS1.ShowDialog()
            If MydlgS1.DialogResult = System.Windows.Forms.DialogResult.OK Then
                If MydlgS1.Cancel = False Then
                    If MydlgS1.chkReversePayment.Checked = False Then
                        txtCaptionText.Text = "Payment"
                    Else
                        txtCaptionText.Text = "ReversePayment"
                    End If
                    ' N2 formats with group separators in the current culture, for example
                    ' "1,234.50". CDec reads it back under the same culture.
                    txtTotalPayment.Text = CDec(MydlgS1.txtReceipt.Text).ToString("N2")
                    PayReference = payMethod(MydlgS1.cmbPayType.SelectedIndex) & "-" & MydlgS1.txtPaymentReference.Text
                    txtCaptionText.ToolTip = "Payment Status - Reference: " & PayReference
                Else
                    txtTotalPayment.Text = "0.00"
                    PayReference = ""
                    txtCaptionText.Text = "Preview"
                End If
            End If
            MydlgS1.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Posts the current allocation. Several checks come first: a bank account must exist, the
    ''' payment must not already be saved, the user must confirm, a mode must be set, and the total
    ''' must be numeric. A total whose text is exactly "0.00" ends silently.
    ''' </summary>
    Private Sub btnPost_Click(sender As Object, e As System.EventArgs)
        If bankAccountID = 0 Then
            System.Windows.Forms.MessageBox.Show("Bank account must be selected.", "Customer Payments", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)
            Exit Sub
        End If
        If txtCaptionText.Text = "Payment Saved" Then
            System.Windows.Forms.MessageBox.Show("Clear previous transaction", "Customer Payments", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk)
            Exit Sub
        End If
        Dim answer As String
        answer = System.Windows.Forms.MessageBox.Show("Post Payment to Journal?", "Customer Payments", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question)
        If answer = System.Windows.Forms.DialogResult.OK Then
            If txtCaptionText.Text = "UseBalance" Or txtCaptionText.Text = "Payment" Or txtCaptionText.Text = "ReversePayment" Then
            Else
                System.Windows.Forms.MessageBox.Show("Payment Method not selected", "Customer Payments", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If
            If IsNumeric(txtTotalPayment.Text.ToString) = False Then
                System.Windows.Forms.MessageBox.Show("Payment Value must be in a ##.00 format.", "Customer Payments", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If
            If txtTotalPayment.Text = "0.00" Then
                Exit Sub
            End If
            Dim i As Integer
            Dim Paid As Decimal
            Dim discount As Decimal
            ' Paid and discount are summed over every allocation row. The checks below compare
            ' them with the payment total.
            For i = 0 To dtTotals.Rows.Count - 1
                Paid = CDec(dtTotals.Rows(i).Item("TotalPaid") + Paid)
                discount = CDec(dtTotals.Rows(i).Item("Discount") + discount)
            Next
            ' Using a credit balance without allocating anything is refused. A normal payment with
            ' no allocations only needs confirmation.
            If chkCreditBalanceApply.IsChecked = True And Paid = 0 Then
                System.Windows.Forms.MessageBox.Show("Invoices must be selected when applying a credit balance", "Customer Payments", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If
            Dim result As String
            If Paid = 0 Then
                result = System.Windows.Forms.MessageBox.Show("No invoices were selected", "Customer Payments", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question)
                If result = System.Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                End If
            End If
            ' Allocations above the total stop the post. Allocations below it, for example 350 of
            ' 500, only ask for confirmation, as does a discount larger than what was paid.
            If Paid > CDec(txtTotalPayment.Text) Then
                System.Windows.Forms.MessageBox.Show("Invoices paid greater the payment value. Exiting payment transaction ...", "Customer Payments", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If
            If Paid < CDec(txtTotalPayment.Text) Then
                result = System.Windows.Forms.MessageBox.Show("Invoices paid less than payment value.", "Customer Payments", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question)
                If result = System.Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                End If
            End If
            If Paid < discount Then
                result = System.Windows.Forms.MessageBox.Show("Invoices paid less than discount.", "Customer Payments", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Asterisk)
                If result = System.Windows.Forms.DialogResult.Cancel Then
                    Exit Sub
                End If
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            ' A new journal number is fetched from the server. If the fetch fails, nothing is
            ' posted.
            Dim JR As New getJournalNo
            If JR.fetch(My.Settings.UserID, m_UserS) = False Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Exit Sub
            End If
            Dim JnO As String = JR.JournalNo
            Dim glT As New glTransactions
            Dim rowX As Integer = cmbAccountIDs.SelectedIndex
            If rowX < 0 Then System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default : Exit Sub
            Dim debit As String = ""
            Dim credit As String = ""
            Dim saved As Boolean
            ' Payment posts the bank leg as Debit and the ledger leg as Credit. ReversePayment
            ' swaps the two. Credit-balance use follows its own path with fixed sides.
            If chkCreditBalanceApply.IsChecked = False Then
                If txtCaptionText.Text = "Payment" Then
                    debit = "Debit"
                    credit = "Credit"
                ElseIf txtCaptionText.Text = "ReversePayment" Then
                    debit = "Credit"
                    credit = "Debit"
                End If
                saved = payCustomerInvoicesDB("SL", JnO, Paid, discount, debit, credit)
            Else
                saved = payCustomerInvoicesCreditBalanceDB("SL", JnO, Paid, discount)
            End If
            getBalance()
            ' After a successful post, "Payment Saved" blocks a second Post of the same allocation
            ' until clearPayments puts the page back to "Preview". It is set after getBalance, which
            ' may set UseBalance. A failed post keeps the caption, so Post can be tried again.
            If saved Then txtCaptionText.Text = "Payment Saved"
            ' The bank balance is reloaded so that the status area shows the effect of the post.
            ledgerBal()
        End If
    End Sub

    ''' <summary>
    ''' Returns False as soon as a posting step returns False. The steps before
    ''' PostandUpdateAmtPaid only stage rows, so nothing reaches the server unless every earlier
    ''' step succeeded, and True comes back only when PostandUpdateAmtPaid succeeded.
    ''' </summary>
    Private Function payCustomerInvoicesDB(Ledger As String, Jr As String, paid As Decimal, discount As Decimal, debitcredit As String, debitcredit2 As String) As Boolean
        Dim rowX As Integer = cmbAccountIDs.SelectedIndex
        If rowX < 0 Then Return False

        Dim GlTrans As New glTransactions
        ' The bank journal amount is converted with the account's rate. For example, a total of
        ' 240 at rate 1.2 posts 200, and the discount is divided by the same rate. Its reference
        ' is "SL" plus the journal number.
        If GlTrans.addJournalPostBank(dtIndex.Rows(rowX).Item("AccountID"), Ledger, "SL" & Jr, CDec(CDec(txtTotalPayment.Text) / dtIndex.Rows(rowX).Item("ConversionRate")), discount / dtIndex.Rows(rowX).Item("ConversionRate"), debitcredit, dtIndex.Rows(rowX).Item("CurrencyID"), PayReference, bankAccountID, My.Settings.UserID, m_UserS) = False Then
            Return False
        End If
        ' The customer ledger entry uses the full total in the account's own currency, with
        ' reference "BL" plus the journal number.
        If GlTrans.addLedgerPostSL(dtIndex.Rows(rowX).Item("AccountID"), CDec(txtTotalPayment.Text), PayReference, debitcredit2, "BL" & Jr, My.Settings.UserID, m_UserS) = False Then
            Return False
        End If
        ' A discount creates a second ledger entry, with reference "GL" plus the journal number,
        ' but only when it is greater than zero.
        If discount > 0 Then
            If GlTrans.addLedgerPostSL(dtIndex.Rows(rowX).Item("AccountID"), discount, "Discount on invoices paid", debitcredit2, "GL" & Jr, My.Settings.UserID, m_UserS) = False Then
                Return False
            End If
        End If
        Return GlTrans.PostandUpdateAmtPaid(dtTotals, My.Settings.UserID, m_UserS)
    End Function

    ''' <summary>
    ''' Pays invoices from the customer's credit balance instead of a bank receipt. The paid amount,
    ''' divided by the rate, is debited to the debtors account and credited to the sales account,
    ''' and the full amount is debited to the customer ledger. For example, 120 at rate 1.2 gives
    ''' 100 on each side in the general ledger.
    ''' </summary>
    Private Function payCustomerInvoicesCreditBalanceDB(Ledger As String, Jr As String, paid As Decimal, discount As Decimal) As Boolean
        Dim rowX As Integer = cmbAccountIDs.SelectedIndex
        If rowX < 0 Then Return False
        Dim GlTrans As New glTransactions
        Dim glD As New glDefault
        Dim AccountID2 As Integer
        Dim AccountID1 As Integer
        ' glD.AccountID is read straight after each verify call, because the same object is reused
        ' for both lookups.
        If glD.verifySales(My.Settings.UserID, m_UserS) = False Then Return False
        AccountID1 = glD.AccountID
        If glD.verifyDebtors(My.Settings.UserID, m_UserS) = False Then Return False
        AccountID2 = glD.AccountID
        If paid > 0 Then
            If GlTrans.addLedgerPostGL(AccountID2, CDec(paid / dtIndex.Rows(rowX).Item("ConversionRate")), "", "Debit", "SL" & Jr, "Cr bal payment", My.Settings.UserID, m_UserS) = False Then
                Return False
            End If
            If GlTrans.addLedgerPostGL(AccountID1, CDec(paid / dtIndex.Rows(rowX).Item("ConversionRate")), "", "Credit", "SL" & Jr, "Cr bal payment", My.Settings.UserID, m_UserS) = False Then
                Return False
            End If
            If GlTrans.addLedgerPostSL(dtIndex.Rows(rowX).Item("AccountID"), paid, "Cr bal payment", "Debit", "GL" & Jr, My.Settings.UserID, m_UserS) = False Then
                Return False
            End If
        End If
        ' The discount is credited to debtors and to the customer ledger and debited to the
        ' discount-allowed account. Each general-ledger leg is converted by the rate.
        If discount > 0 Then
            Dim glD2 As New glDefault
            If glD2.verifyDiscountAllowed(My.Settings.UserID, m_UserS) = False Then Return False
            Dim AccountID3 As Integer = glD2.AccountID
            If GlTrans.addLedgerPostGL(AccountID2, discount / dtIndex.Rows(rowX).Item("ConversionRate"), "", "Credit", "SL" & Jr, "Discount allowed", My.Settings.UserID, m_UserS) = False Then
                Return False
            End If
            If GlTrans.addLedgerPostSL(dtIndex.Rows(rowX).Item("AccountID"), discount, "Discount on invoices paid", "Credit", "GL" & Jr, My.Settings.UserID, m_UserS) = False Then
                Return False
            End If
            If GlTrans.addLedgerPostGL(AccountID3, discount / dtIndex.Rows(rowX).Item("ConversionRate"), "", "Debit", "SL" & Jr, "Discount allowed", My.Settings.UserID, m_UserS) = False Then
                Return False
            End If
        End If
        Return GlTrans.PostandUpdateAmtPaid(dtTotals, My.Settings.UserID, m_UserS)
    End Function

    ''' <summary>
    ''' Undoes the unposted allocations and fills the entry fields again for the current row.
    ''' </summary>
    Private Sub btnReset_Click(sender As Object, e As System.EventArgs)
        clearPayments()
        setInvoicesBind()
    End Sub
    ''' <summary>
    ''' Unless the payment was posted, puts every Paid amount back into Remaining; Paid is then
    ''' zeroed. This includes amounts moved there by the bad debt dialog. For example, Remaining 40
    ''' with Paid 60 becomes Remaining 100 with Paid 0.
    ''' </summary>
    Private Sub clearPayments()
        ' Read before the caption is reset a few lines down, which would lose the posted state.
        Dim posted As Boolean = (txtCaptionText.Text = "Payment Saved")
        txtInvoicePaidValue.Text = ""
        txtDiscount.Text = ""
        txtTotalPayment.Text = ""
        txtCaptionText.Text = "Preview"
        txtCaptionText.ToolTip = "Status"
        txtInvoicesValueTotalPaid.Text = "Invoices Paid: 0.00"
        txtInvoicesValueTotalDiscount.Text = "Discount: 0.00"
        ' Unchecking is part of the reset. chkCreditBalanceApply_Click restores the box itself
        ' when it calls this method.
        chkCreditBalanceApply.IsChecked = False
        PayReference = ""
        ' The final "0.00" matches the exact text that btnPost treats as "nothing to post".
        txtTotalPayment.Text = "0.00"
        dtTotals.Clear()
        If dgvPreview.Rows.Count > 0 Then
            Dim i As Integer
            For i = 0 To dgvPreview.Rows.Count - 1
                If Not posted Then dgvPreview.Rows(i).Cells("Remaining").Value = dgvPreview.Rows(i).Cells("Remaining").Value + dgvPreview.Rows(i).Cells("Paid").Value
                dgvPreview.Rows(i).Cells("Paid").Value = 0
            Next
            ' Accepts the cell edits, so the restored amounts become the data set's current
            ' values.
            dsInvoices.AcceptChanges()
        End If
    End Sub

    ''' <summary>
    ''' Same dialog as the bad debt button, but with Ledger "PL". The value moves from Remaining to
    ''' Paid in the grid without rounding. The balance and entry fields are then refreshed.
    ''' </summary>
    Private Sub cmdSuppInvoiceWriteDown_Click(sender As Object, e As System.EventArgs)
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        Dim MydlgS As frmbcJrBDebtDLG
        Dim rowx As Integer = cmbAccountIDs.SelectedIndex
        If rowx < 0 Then Exit Sub
        MydlgS = New frmbcJrBDebtDLG
        MydlgS.txtNotes.Text = "Invoice: " + dgvPreview.SelectedRows(0).Cells("InvoiceNo").Value
        MydlgS.Text = "Invoice Close - Invoice No: " + dgvPreview.SelectedRows(0).Cells("InvoiceNo").Value
        MydlgS.InvoiceNo = dgvPreview.SelectedRows(0).Cells("InvoiceNo").Value
        MydlgS.Ledger = "PL"
        MydlgS.AccountID = dtIndex.Rows(rowx).Item("AccountID")
        MydlgS.TransactionID = dgvPreview.SelectedRows(0).Cells("TransactionID").Value
        MydlgS.Remaining = dgvPreview.SelectedRows(0).Cells("Remaining").Value
        MydlgS.ConversionRate = dgvPreview.SelectedRows(0).Cells("ConversionRate").Value
        MydlgS.txtValue.Text = Format(dgvPreview.SelectedRows(0).Cells("Remaining").Value, "####.0000")
        MydlgS.lblRemaining.Text = "Values: " + dtIndex.Rows(rowx).Item("CurrencySymbol")
        MydlgS.ShowDialog()
        If MydlgS.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If MydlgS.Cancel = True Then
                MydlgS.Dispose()
                Exit Sub
            End If
            dgvPreview.SelectedRows(0).Cells("Remaining").Value = dgvPreview.SelectedRows(0).Cells("Remaining").Value - CDec(MydlgS.txtValue.Text)
            dgvPreview.SelectedRows(0).Cells("Paid").Value = dgvPreview.SelectedRows(0).Cells("Paid").Value + CDec(MydlgS.txtValue.Text)
            getBalance()
            setInvoicesBind()
        End If
        MydlgS.Dispose()
    End Sub


    ''' <summary>
    ''' Opens the invoice lines dialog modally, with the wait cursor shown while it is created. Its
    ''' result is not used.
    ''' </summary>
    Private Sub loadInvoiceDetails(InvoiceNo As String, AccountID As Integer, Ledger As String, AccountName As String, UserID As Integer, UserS As String, shipping As Decimal, tax As Decimal, remaining As Decimal, InvoiceDate As Date, net As Decimal)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim aL As New frmInvoiceLinesDLG
        aL.InvoiceNo = InvoiceNo
        aL.AccountID = AccountID
        aL.Ledger = Ledger
        aL.UserID = UserID
        aL.UserS = UserS
        aL.shipping = shipping
        aL.tax = tax
        aL.Remaining = remaining
        aL.netValue = net
        aL.InvoiceDate = InvoiceDate
        aL.Text = "Account:  " & AccountName & "      Invoice No " & InvoiceNo
        aL.AccountName = AccountName
        aL.ShowDialog()
        If aL.DialogResult = System.Windows.Forms.DialogResult.OK Then
        End If
        aL.Dispose()
    End Sub

    ''' <summary>
    ''' Maps the pay type index to a code: 0 CH, 1 EL, 2 CQ, 3 CC. Any other index gives "", so the
    ''' reference then starts with "-". For example, index 1 with reference "A7" gives "EL-A7".
    ''' </summary>
    Private Function payMethod(i As Integer) As String
        Dim C As String = ""
        If i = 0 Then
            C = "CH"
        ElseIf i = 1 Then
            C = "EL"
        ElseIf i = 2 Then
            C = "CQ"
        ElseIf i = 3 Then
            C = "CC"
        End If
        Return C
    End Function

    ''' <summary>
    ''' Saves the search history and search mode whenever the page is unloaded.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)
        saveIndexes()
    End Sub
    ''' <summary>
    ''' Moves the current account's key, either ID or name depending on the mode, to the top of the
    ''' history. It then overwrites the history file with the first 25 entries, skipping empty ones.
    ''' Empty entries still count toward the 25; for example, 30 entries means only the first 25 are
    ''' looked at.
    ''' </summary>
    Private Sub saveIndexes()
        Try
            Dim searchValue As String
            Dim i As Integer
            Dim rowx As Integer
            searchValue = "0"
            rowx = cmbAccountIDs.SelectedIndex
            If rowx >= 0 Then
                If chkSearchBy.IsChecked = False Then
                    searchValue = dtIndex.Rows(rowx).Item("AccountID")
                ElseIf chkSearchBy.IsChecked = True Then
                    searchValue = dtIndex.Rows(rowx).Item("AccountName")
                End If
                If cmbSearchIndex.Items.Contains(searchValue) Then
                    cmbSearchIndex.Items.Remove(searchValue)
                End If
                cmbSearchIndex.Items.Insert(0, searchValue)
            End If

            i = 0
            If cmbSearchIndex.Items.Count > 0 Then
                Dim objWriter As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\" & Name & "index99.txt", False)
                For Each stme As String In cmbSearchIndex.Items
                    ' String comparison: only non-empty values are greater than "". This keeps
                    ' blank lines out of the file.
                    If stme > "" Then
                        objWriter.WriteLine(stme)
                    End If
                    i = i + 1
                    If i = 25 Then
                        Exit For
                    End If
                Next
                objWriter.Close()
            End If
        Catch ex As Exception

        End Try
        Try
            ' CInt(True) is -1 in Visual Basic, so a checked box stores "1" and an unchecked box
            ' stores "0". Page_Loaded reads these back.
            Dim value As Integer = 0 - CInt(chkSearchBy.IsChecked)
            Dim subKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, True)
            If subKey IsNot Nothing Then
                subKey.SetValue("filter", value.ToString)
                subKey.Close()
                ' The key already exists, so the create path below is skipped.
                Exit Try
            End If
            ' Creates the key path under Software when it is missing. CreateSubKey opens an
            ' existing key and creates any level that is absent.
            Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
            Dim sKey As Microsoft.Win32.RegistryKey = key.CreateSubKey("Beltevex")
            Dim sskey As Microsoft.Win32.RegistryKey = sKey.CreateSubKey(Name)
            sskey.SetValue("filter", value.ToString)
            sskey.Close()
            sKey.Close()
            key.Close()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub BackKey_KeyDown(sender As Object, e As KeyEventArgs)
    End Sub
End Class
