' Builds a list of bank deposit lines, each crediting a general ledger account, and posts them as
' journal entries against one bank account. Page_Loaded loads tax codes from a remoting service
' into dtRates, reads the bank account and the default combo indexes from the registry, and shows
' the bank balance. The lines live in dtPreview, which is bound to a WinForms DataGridView hosted
' on this WPF page; editing a Value recomputes that row's Tax and the running total. btnPost
' credits tax and net amounts, debits the bank, then posts a tax journal, while printing pages
' through the grid using the lp and pc counters.
Imports System.Data
Imports rem_gen
Imports Microsoft.Win32

Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Markup
Imports System.Windows.Input

Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives


Public Class acc_bank_dep_page
    ''' <summary>
    ''' Passed as the second identifying argument to every remote call on this page. It can only be
    ''' set through the write-only UserS property, so it must be assigned before the page loads or
    ''' the calls receive Nothing.
    ''' </summary>
    Dim m_UserS As String
    Dim locationURI As String = (My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr")

    ''' <summary>
    ''' Holds the deposit lines being prepared; tableSchema gives it its columns and the grid binds
    ''' to it, so grid edits land here.
    ''' </summary>
    Dim dtPreview As New DataTable
    ''' <summary>
    ''' Cached tax codes. Row 0 is always the inserted "No Tax" row, and combo item i is built from
    ''' row i, so a cmbDefaultTaxCode index can be used directly as a row index here.
    ''' </summary>
    Dim dtRates As New DataTable
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    ''' <summary>
    ''' Order matters here: the tax combo must be filled before its stored index is applied, and
    ''' bankAccountID must be read before statBarSettings asks for the balance. If the rates cannot
    ''' be loaded, nothing else runs and the grid gets no columns.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            'get tax codes
            If getRates() = False Then
                Exit Sub
            End If

            'get selected bank account
            Try
                Dim key As RegistryKey

                ' The stored value comes back as a string (default "0") and is converted
                ' implicitly to Integer; with no stored value bankAccountID stays 0, which btnPost
                ' refuses.
                key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\BCJ", True)
                If key Is Nothing = False Then
                    bankAccountID = key.GetValue("bankaccountID", "0")
                End If
                key.Close()
            Catch ex As Exception

            End Try

            Try
                ' read control specific  registry  
                Dim key2 As RegistryKey
                ' Both default combo indexes are kept under a per-page key named after Me.Name,
                ' written by saveIndexes when the page unloads.
                key2 = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
                If key2 Is Nothing = False Then
                    cmbDefaultPayMethod.SelectedIndex = key2.GetValue("method", "0")
                End If
                key2.Close()
            Catch ex As Exception

            End Try


            Try
                ' read control specific  registry  
                Dim key2 As RegistryKey
                key2 = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
                If key2 Is Nothing = False Then
                    ' This replaces the index 0 that getRates selected, restoring the user's last
                    ' tax code choice.
                    cmbDefaultTaxCode.SelectedIndex = key2.GetValue("taxcode", "0")
                End If
                key2.Close()
            Catch ex As Exception

            End Try

            ' tableSchema must run before setdgvPreview_Style, because the style step binds the
            ' grid to dtPreview and its columns refer to dtPreview column names.
            tableSchema()
            statBarSettings()
            setdgvPreview_Style()

            ' Only the currency symbol is taken from settings, so the label reads like "Deposit
            ' Value $" for a "$" symbol.
            lblInvoiceAmount.Text = "Deposit Value " & My.Settings.CurrencySymbol


        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to load form  ", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the balance and bank account labels through ledgerBal and reports any exception in the
    ''' page's error message format.
    ''' </summary>
    Private Sub statBarSettings()
        Try


            If ledgerBal() = False Then Exit Sub

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & "  Error - unable to apply settngs  ", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the admin dialog modally and disposes it afterwards; its result is not used by this
    ''' page.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Connect As New frmAdmin
        If Connect.ShowDialog = Windows.Forms.DialogResult.OK Then
        End If
        Connect.Dispose()
    End Sub

    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Returns to the previous journal entry when there is one, otherwise navigates the
            ' hosting frame to the home page.
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim _navService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                _navService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub

    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(sender As System.Object, e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim About As New frmAbout
        About.Show()
    End Sub

    Private Sub btnHelp_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        getHelpFile()

    End Sub

    ''' <summary>
    ''' Navigates this page's navigation host to the manual address held in settings, replacing this
    ''' page in the host.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim _navService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            _navService.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to load help file url ", ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Same close behaviour as mnuClose_Click: back if possible, otherwise home.
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim _navService As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                _navService.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close ", ex.Message, True)
        End Try
    End Sub

    Private Sub btnPrintDatatable_Click(sender As System.Object, e As System.EventArgs)
        ' Stops before the print dialog opens when the machine has no printers at all.
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Me.Title)
            Exit Sub
        End If
        stdprint()
    End Sub

    Private Sub stdprint()
        'standard printing routine
        setdgvPreview_Print()
    End Sub

    ''' <summary>
    ''' Builds a landscape PrintDocument whose PrintPage handler is dgvPreview_Print. The row cursor
    ''' lp and the page counter pc are reset only when the user confirms the dialog, because the
    ''' handler carries both across pages.
    ''' </summary>
    Private Sub setdgvPreview_Print()
        Dim toolSharpPrint As New System.Drawing.Printing.PrintDocument
        With toolSharpPrint
            .DefaultPageSettings.Landscape = True
            .DocumentName = Me.Title
            AddHandler .PrintPage, AddressOf dgvPreview_Print
        End With

        Dim toolSharpPrintDlg As New Windows.Forms.PrintDialog
        toolSharpPrintDlg.Document = toolSharpPrint

        Dim response As Windows.Forms.DialogResult = toolSharpPrintDlg.ShowDialog()
        If response = Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            toolSharpPrint.Print()
        End If
    End Sub


    Dim lf As Integer
    ''' <summary>
    ''' Index of the next grid row to print; it persists between PrintPage calls so each page
    ''' continues where the last one stopped.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Page number shown in each footer; it is incremented once per printed page.
    ''' </summary>
    Dim pc As Integer

    ''' <summary>
    ''' Runs once per printed page. It redraws the header block and column titles every time, prints
    ''' as many rows as fit starting at lp, and sets HasMorePages so the PrintDocument calls it
    ''' again. All measurements are in the page's margin units.
    ''' </summary>
    Private Sub dgvPreview_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim pf, pp As System.Drawing.Font
            pf = New System.Drawing.Font("Arial", 7)
            pp = New System.Drawing.Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim pp2 As System.Drawing.Font = New System.Drawing.Font("Arial", 10)

            ' x walks across the columns and y walks down the page, both starting at the top-left
            ' of the margins.
            Dim x As Single = e.MarginBounds.Left
            Dim y As Single = e.MarginBounds.Top
            Dim fh As Single = pf.GetHeight(e.Graphics)
            Dim hh As Single = pp2.GetHeight(e.Graphics)

            ' Header block: account name in large bold, page title, the bank account label, and
            ' the caption text (the total or "Transaction Saved"), then a rule across the margins.
            e.Graphics.DrawString(My.Settings.AccountName, pp, System.Drawing.Brushes.Black, x, y)
            y += hh
            y += hh
            e.Graphics.DrawString(Me.Title, pp2, System.Drawing.Brushes.Black, x, y)

            y += hh
            y += fh
            e.Graphics.DrawString(Me.lblSelectedBankAccount.Text, pf, System.Drawing.Brushes.Black, x, y)

            y += hh
            e.Graphics.DrawString(Me.txtCaptionText.Text, pf, System.Drawing.Brushes.Black, x, y)

            y += hh
            Dim p1 As New System.Drawing.Point(e.MarginBounds.Left, y)
            Dim p2 As New System.Drawing.Point(e.MarginBounds.Right, y)

            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)

            y += fh

            Dim w, cellWidth, c As Integer

            Dim col As Integer

            ' Counts visible columns so the margin width can be split evenly; the hidden TaxCodeID
            ' column is left out.
            For col = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(col).Visible Then
                    c += 1
                End If
            Next
            ' Each visible column gets an equal share: a margin width of 1000 over 8 visible
            ' columns gives 125 per column, with text longer than that trimmed with an ellipsis.
            cellWidth = e.MarginBounds.Right - e.MarginBounds.Left
            cellWidth = Math.Round(cellWidth / c)

            Dim sf As New System.Drawing.StringFormat()
            sf.Trimming = System.Drawing.StringTrimming.EllipsisCharacter

            For col = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(col).Visible Then
                    Dim rect As New System.Drawing.RectangleF(x, y, cellWidth, fh)

                    e.Graphics.DrawString(dgvPreview.Columns(col).HeaderText.ToString, pf, System.Drawing.Brushes.Black, rect, sf)
                    x = x + rect.Width

                End If
            Next

            y = y + hh
            x = e.MarginBounds.Left

            ' Rows that fit on the page: each row moves y down by two font heights, and 25 units
            ' are kept free above the bottom margin. With bottom 800, y 200 and fh 12, (800 - 25 -
            ' 200) / 24 = 23.96, which the Integer conversion rounds to 24 rows.
            w = (e.MarginBounds.Bottom - 25 - y) / (fh + fh)

            Dim row As Integer = 0
            While row < w

                ' Leaves the loop early on the last page, once every grid row has been printed.
                If lp = dgvPreview.Rows.Count Then
                    Exit While
                End If

                For col = 0 To dgvPreview.Columns.Count - 1

                    If dgvPreview.Columns(col).Visible Then
                        Dim rect As New System.Drawing.RectangleF(x, y, cellWidth, fh)
                        ' Every column except the last in the grid's collection is trimmed with an
                        ' ellipsis; the last is drawn untrimmed.
                        If col < dgvPreview.Columns.Count - 1 Then
                            sf.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                        Else
                            sf.Trimming = System.Drawing.StringTrimming.None
                        End If

                        ' Date-typed cells with a value are parsed back and printed as short
                        ' dates; all other cells print their formatted grid text.
                        If dgvPreview.Rows(lp).Cells(col).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvPreview.Rows(lp).Cells(col).FormattedValue) <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgvPreview.Rows(lp).Cells(col).FormattedValue.ToString).ToShortDateString, pf, System.Drawing.Brushes.Black, rect, sf)
                        Else
                            e.Graphics.DrawString(dgvPreview.Rows(lp).Cells(col).FormattedValue.ToString, pf, System.Drawing.Brushes.Black, rect, sf)
                        End If
                        x = x + rect.Width

                    End If
                Next

                y = y + fh
                y = y + fh
                x = e.MarginBounds.Left
                row += 1
                lp = lp + 1
            End While
            ' Asks for another page while rows remain, so the next PrintPage call resumes at lp.
            If lp < dgvPreview.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' Footer: a rule 15 units above the bottom margin, then the page number near the right
            ' edge and the print date and user on the left.
            Dim p1b As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim p2b As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)

            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1b, p2b)

            pc = pc + 1
            e.Graphics.DrawString("Page: " & pc.ToString, pf, System.Drawing.Brushes.Black, CSng(e.MarginBounds.Right - 50), e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, pf, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            pf.Dispose()
            pp.Dispose()
            pp2.Dispose()
            sf.Dispose()
        Catch ex As Exception
            Dim strHead As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strHead, ex.Message, True)
        End Try
    End Sub

    Private Sub btnExcelDatatable_Click(sender As System.Object, e As System.EventArgs)
        stdexcel()
    End Sub

    ''' <summary>
    ''' Sends the bound DataTable, not the grid layout, to the Excel export with an empty second
    ''' argument.
    ''' </summary>
    Private Sub stdexcel()
        Dim xls As New pmsPrintFunctions.ExcelPrintData
        xls.CopyToExcel(CType(dgvPreview.DataSource, DataTable), "")
    End Sub

    ''' <summary>
    ''' Returns False only when an exception occurs, which makes Page_Loaded stop. On the first call
    ''' it fetches the tax codes and puts a "No Tax" row with ID 0 and rate 0 at index 0. Each call
    ''' rebuilds the combo items as "code - rate%", for example "No Tax - 0%", and selects index 0.
    ''' </summary>
    Private Function getRates() As Boolean
        Try
            If dtRates.Rows.Count = 0 Then
                ' Activator.GetObject only creates a remoting proxy for the address; the server is
                ' contacted when loadTxCodes is called.
                Dim cc As rem_gen.IBse = CType(Activator.GetObject(GetType(rem_gen.IBse), locationURI), rem_gen.IBse)
                ' A copy is kept so the "No Tax" row is inserted into a table owned by this page.
                dtRates = cc.loadTxCodes(My.Settings.UserID, m_UserS).Copy

                ' gross
                Dim Row As DataRow = dtRates.NewRow
                Row("TaxCodeID") = 0
                Row("TaxRate") = 0
                Row("TaxCode") = "No Tax"
                Row("Description") = ""
                dtRates.Rows.InsertAt(Row, 0)
                ' Committing the insert leaves the row Unchanged, like the rows fetched from the
                ' server.
                dtRates.AcceptChanges()
            End If

            cmbDefaultTaxCode.Items.Clear()
            Dim x As Integer
            For x = 0 To dtRates.Rows.Count - 1

                Me.cmbDefaultTaxCode.Items.Add(dtRates.Rows(x).Item("TaxCode") + " - " + dtRates.Rows(x).Item("TaxRate").ToString + "%")
            Next
            If Me.cmbDefaultTaxCode.Items.Count > 0 Then
                Me.cmbDefaultTaxCode.SelectedIndex = 0
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to load rates ", ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Marks the routed selection event handled so it does not bubble up to containing elements.
    ''' </summary>
    Private Sub cmbDefaultTaxCode_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub cmbDefaultPayMethod_SelectionChanged(sender As System.Object, e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Defines the deposit line columns that the grid columns and btnPost read by name. Columns.Add
    ''' throws on a duplicate name, so this must run only once per table; Page_Loaded is its caller.
    ''' TaxCodeID gets the Hidden mapping, which hides it in the table's XML form, while btnPost
    ''' still reads it.
    ''' </summary>
    Private Sub tableSchema()
        ' add columns to Preview table
        dtPreview.Columns.Add("AccountID", GetType(Integer))
        dtPreview.Columns.Add("Account", GetType(String))
        dtPreview.Columns.Add("Value", GetType(Decimal))
        dtPreview.Columns.Add("Method", GetType(String))
        dtPreview.Columns.Add("Reference", GetType(String))
        dtPreview.Columns.Add("TaxCodeID", GetType(Integer))
        dtPreview.Columns.Add("TaxCode", GetType(String))
        dtPreview.Columns.Add("Tax", GetType(Decimal))
        dtPreview.Columns.Add("TaxRate", GetType(Decimal))
        dtPreview.Columns("TaxCodeID").ColumnMapping = MappingType.Hidden
    End Sub

    ''' <summary>
    ''' 0 means no usable bank account: btnPost refuses to post, and ledgerBal sets it back to 0
    ''' when the balance lookup does not return exactly one row.
    ''' </summary>
    Dim bankAccountID As Integer

    ''' <summary>
    ''' Loads the balance for bankAccountID from the remote accounts service. Exactly one returned
    ''' row fills the labels, for example prefix "DR" and balance 1234.5 give "Balance: DR $
    ''' 1,234.50". Any other row count marks the account as not available and clears bankAccountID.
    ''' The wait cursor is reset in both the success path and the error path.
    ''' </summary>
    Private Function ledgerBal() As Boolean
        Try
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
            Dim x As rem_gen.IglAccountsform
            x = CType(Activator.GetObject(GetType(rem_gen.IglAccountsform), locationURI), rem_gen.IglAccountsform)

            Dim cb As New rem_gen.glExtTransactionsdata
            cb.AccountID = bankAccountID

            Dim dt As New DataTable
            dt = x.loadAccountBalance(cb, My.Settings.UserID, m_UserS).Copy

            If dt.Rows.Count = 1 Then
                Me.lblBankBalance.Text = "Balance: " + dt.Rows(0)("BalancePrefix") + " " + My.Settings.CurrencySymbol + " " + CDec(dt.Rows(0)("Balance")).ToString("N2")
                Me.lblSelectedBankAccount.Text = "Bank Account: " & bankAccountID.ToString & "  " + dt.Rows(0)("AccountName")
            Else
                Me.lblBankBalance.Text = "Balance:   not available"
                Me.lblSelectedBankAccount.Text = "Bank Account: " & bankAccountID.ToString & "  not available"
                bankAccountID = 0
            End If

            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        Catch ex As Exception
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
            ErrorMsgWrite.WriteMsg(Me.Title & ",  Error - unable to get bank account details ", ex.Message, True)
        End Try
    End Function

    ''' <summary>
    ''' AutoGenerateColumns is off, so only the columns added here appear, each bound through a
    ''' DataPropertyName that matches a dtPreview column. Only Value, Method and Reference are
    ''' editable. Fill mode shares the width by FillWeight: the visible weights total 850, so
    ''' Reference gets 175/850, about 21%.
    ''' </summary>
    Private Sub setdgvPreview_Style()
        With Me.dgvPreview

            .EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
            .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = Windows.Forms.BorderStyle.None
            .ForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = False
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver

            Dim dgvPreview_AccountID As New Windows.Forms.DataGridViewTextBoxColumn()
            dgvPreview_AccountID.DataPropertyName = "AccountID"
            dgvPreview_AccountID.Name = "AccountID"
            dgvPreview_AccountID.HeaderText = "Account"
            dgvPreview_AccountID.ReadOnly = True
            dgvPreview_AccountID.FillWeight = 80
            .Columns.Add(dgvPreview_AccountID)

            'AccountName 

            Dim dgvPreview_Description As New Windows.Forms.DataGridViewTextBoxColumn()
            dgvPreview_Description.DataPropertyName = "Account"
            dgvPreview_Description.Name = "Account"
            dgvPreview_Description.HeaderText = "Name"
            dgvPreview_Description.ReadOnly = True
            dgvPreview_Description.FillWeight = 130
            .Columns.Add(dgvPreview_Description)

            'Deposit Value                                 

            Dim dgvPreview_Value As New Windows.Forms.DataGridViewTextBoxColumn()
            dgvPreview_Value.DataPropertyName = "Value"
            dgvPreview_Value.Name = "Value"
            dgvPreview_Value.HeaderText = "Value"
            dgvPreview_Value.ReadOnly = False
            dgvPreview_Value.FillWeight = 100
            .Columns.Add(dgvPreview_Value)

            'Method

            Dim dgvPreview_Method As New System.Windows.Forms.DataGridViewComboBoxColumn
            ' Method cells must hold one of these four strings; addPayAccount copies
            ' cmbDefaultPayMethod.Text into new rows, so the page combo's item text needs to match
            ' them exactly.
            dgvPreview_Method.Items.AddRange(New Object() {"CH-Cash"})
            dgvPreview_Method.Items.AddRange(New Object() {"EL-Electronic"})
            dgvPreview_Method.Items.AddRange(New Object() {"CQ-Cheque"})
            dgvPreview_Method.Items.AddRange(New Object() {"CC-Card"})
            dgvPreview_Method.DataPropertyName = "Method"
            dgvPreview_Method.Name = "Method"
            dgvPreview_Method.ReadOnly = False
            dgvPreview_Method.HeaderText = "Method"
            dgvPreview_Method.FillWeight = 85
            .Columns.Add(dgvPreview_Method)

            'Reference

            Dim dgvPreview_Reference As New Windows.Forms.DataGridViewTextBoxColumn()
            dgvPreview_Reference.DataPropertyName = "Reference"
            dgvPreview_Reference.Name = "Reference"
            dgvPreview_Reference.ReadOnly = False
            dgvPreview_Reference.HeaderText = "Reference"
            dgvPreview_Reference.FillWeight = 175
            .Columns.Add(dgvPreview_Reference)


            'Tax code

            Dim dgvPreview_VATCode As New Windows.Forms.DataGridViewTextBoxColumn()
            dgvPreview_VATCode.DataPropertyName = "TaxCode"
            dgvPreview_VATCode.Name = "TaxCode"
            dgvPreview_VATCode.ReadOnly = True
            dgvPreview_VATCode.HeaderText = "TaxCode"
            dgvPreview_VATCode.FillWeight = 100
            .Columns.Add(dgvPreview_VATCode)

            Dim dgvPreview_VATCodeID As New Windows.Forms.DataGridViewTextBoxColumn()
            dgvPreview_VATCodeID.DataPropertyName = "TaxCodeID"
            dgvPreview_VATCodeID.Name = "TaxCodeID"
            ' Carries the tax code ID with each row for posting without showing it to the user.
            dgvPreview_VATCodeID.Visible = False
            .Columns.Add(dgvPreview_VATCodeID)

            Dim dgvPreview_VATValue As New Windows.Forms.DataGridViewTextBoxColumn()
            dgvPreview_VATValue.DataPropertyName = "Tax"
            dgvPreview_VATValue.Name = "Tax"
            dgvPreview_VATValue.ReadOnly = True
            dgvPreview_VATValue.FillWeight = 85
            dgvPreview_VATValue.HeaderText = "Tax"
            .Columns.Add(dgvPreview_VATValue)


            Dim dgvPreview_VATRate As New Windows.Forms.DataGridViewTextBoxColumn()
            dgvPreview_VATRate.DataPropertyName = "TaxRate"
            dgvPreview_VATRate.Name = "TaxRate"
            dgvPreview_VATRate.ReadOnly = True
            dgvPreview_VATRate.HeaderText = "TaxRate %"
            dgvPreview_VATRate.FillWeight = 95
            .Columns.Add(dgvPreview_VATRate)
        End With

        ' Binding happens after the columns exist, so the bound rows fill the columns defined
        ' above.
        Me.dgvPreview.DataSource = dtPreview
    End Sub

    ''' <summary>
    ''' Sorting moves the selected row, so the row position label is refreshed.
    ''' </summary>
    Private Sub dgvPreview_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPreview.Sorted
        setTextBinding()
    End Sub

    ''' <summary>
    ''' Moves the current cell to the row above; full-row selection makes that row the selected one,
    ''' so the selected index and the current row index stay equal.
    ''' </summary>
    Private Sub btnPreviousPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'check if there is a selected row
        If dgvPreview.SelectedRows.Count > 0 Then
            'check if current row index is 0
            If dgvPreview.SelectedRows(0).Index > 0 Then
                dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex - 1).Cells(0)
                setTextBinding()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Same as the previous-row button, moving one row down and stopping at the last row.
    ''' </summary>
    Private Sub btnNextPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'check if there is a selected row
        If dgvPreview.SelectedRows.Count > 0 Then
            'check if current row is the last row
            If dgvPreview.SelectedRows(0).Index < dgvPreview.Rows.Count - 1 Then
                dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex + 1).Cells(0)
                setTextBinding()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removing the grid row deletes its bound DataRow. AcceptChanges then drops it from
    ''' dtPreview.Rows, so the total and posting loops do not read a deleted row, which would throw.
    ''' </summary>
    Private Sub btnRemovePreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'check if there is a selected row
        If dgvPreview.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        'remove selected row
        dgvPreview.Rows.RemoveAt(dgvPreview.SelectedRows(0).Index)
        'update data source
        dtPreview.AcceptChanges()

        'update row text
        setTextBinding()

        'caption text
        setCaptionText()
        ' Ending with "Preview" also clears a "Transaction Saved" caption, so a new batch can be
        ' posted after a row is removed.
        txtCaptionText.Text = "Preview"

    End Sub

    ''' <summary>
    ''' Shows "Row n of m" for the selected row, for example "Row 2 of 5", or "Row 0 of 5" when
    ''' nothing is selected. When a row is selected, it also copies that row's Value into the entry
    ''' text box.
    ''' </summary>
    Private Sub setTextBinding()
        'update textbox according to selected row on Preview data grid view.
        'set row index to current row by default
        Try
            Dim SelectedRow As Integer = -1
            If dgvPreview.SelectedRows.Count > 0 Then
                SelectedRow = dgvPreview.SelectedRows(0).Index
            End If

            lblRowPreview.Text = "Row " + (SelectedRow + 1).ToString + " of " + dgvPreview.Rows.Count.ToString

            If SelectedRow < 0 Then Exit Sub
            txtBankEntryValue.Text = dgvPreview.SelectedRows(0).Cells("Value").Value


        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & ",  Error - unable to read invoice details   ", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the ledger account picker and adds a line only when the dialog returns OK and the
    ''' picker's cancel flag is not set.
    ''' </summary>
    Private Sub btnAddNewAccount_Click(sender As System.Object, e As System.EventArgs)
        Using x As New frmGeneralLedgerIndex
        x.ShowDialog()
        If x.DialogResult = Windows.Forms.DialogResult.OK Then
            If x.cancel = True Then Exit Sub

            addPayAccount(x.AccountID, x.AccountName)

        End If
        End Using
    End Sub

    ''' <summary>
    ''' Refuses the bank account itself. Otherwise it inserts a line at the top with Value and Tax
    ''' 0, the tax code from the row of dtRates that matches the combo index, and the default method
    ''' text. It then selects that row so the text box shows it.
    ''' </summary>
    Private Sub addPayAccount(ByVal AccountID As Integer, ByVal AccountName As String)
        Select Case AccountID
            ' The Select Case compares the picked ID with the current bank account, for example
            ' picking account 1200 when bankAccountID is 1200.
            Case bankAccountID
                Windows.Forms.MessageBox.Show("Account cannot be same as Bank", "Bank Deposits", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
                Exit Sub
            Case Else
                Exit Select
        End Select

        'get tax code
        Dim rateRow As Integer = Me.cmbDefaultTaxCode.SelectedIndex

        Dim Row As DataRow = dtPreview.NewRow

        Row("AccountID") = AccountID
        Row("Account") = AccountName
        Row("Value") = 0.0
        Row("Reference") = ""
        Row("TaxCode") = dtRates.Rows(rateRow).Item("TaxCode")
        Row("TaxCodeID") = dtRates.Rows(rateRow).Item("TaxCodeID")
        Row("TaxRate") = dtRates.Rows(rateRow).Item("TaxRate")
        Row("Tax") = 0.0
        Row("Method") = Me.cmbDefaultPayMethod.Text.ToString

        ' New lines go to index 0, so the newest line is always the first grid row, which is the
        ' row selected two lines below.
        dtPreview.Rows.InsertAt(Row, 0)
        dtPreview.AcceptChanges()


        dgvPreview.CurrentCell = dgvPreview.Rows(0).Cells(0)
        setTextBinding()
    End Sub

    ''' <summary>
    ''' CellValidating fires before the edited text is committed, so a non-numeric Value keeps the
    ''' user in the cell. The total refreshed here still reflects the old value; CellEndEdit
    ''' refreshes it again after the commit.
    ''' </summary>
    Private Sub dgvPreview_CellValidating(sender As Object, e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvPreview.CellValidating
        If dgvPreview.Columns(e.ColumnIndex).Name = "Value" Then
            If Not (IsNumeric(e.FormattedValue.ToString)) Then
                dgvPreview.CurrentCell.ErrorText = "Value must be in a  ##.00 format"
                e.Cancel = True
            Else
                dgvPreview.CurrentCell.ErrorText = "--"
                dgvPreview.CurrentCell.ErrorText = ""
                setCaptionText()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The new Value is committed by now, so the tax for the row is recomputed before the total.
    ''' </summary>
    Private Sub dgvPreview_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvPreview.CellEndEdit
        If dgvPreview.Columns(e.ColumnIndex).Name = "Value" Then
            setRowTax(dgvPreview.Rows(e.RowIndex))
        End If
        setCaptionText()
        dgvPreview.Rows(e.RowIndex).ErrorText = String.Empty
    End Sub

    ''' <summary>
    ''' A click can change the selected row, so both the total caption and the row label and text
    ''' box are refreshed.
    ''' </summary>
    Private Sub dgvPreview_Click(sender As System.Object, e As System.EventArgs) Handles dgvPreview.Click
        setCaptionText()
        setTextBinding()
    End Sub

    ''' <summary>
    ''' Applies the entry text box to the selected row. A non-numeric entry turns the box yellow
    ''' with a tooltip and changes nothing. A valid entry replaces Value, recomputes Tax and commits
    ''' the table.
    ''' </summary>
    Private Sub modifyPreview()
        If Not (dgvPreview.SelectedRows.Count > 0) Then Exit Sub

        txtBankEntryValue.Background = Windows.Media.Brushes.White

        If Not IsNumeric(txtBankEntryValue.Text.ToString) Then
            txtBankEntryValue.Background = Windows.Media.Brushes.Yellow
            txtBankEntryValue.ToolTip = "Value must be in a ##.00 format"
            Exit Sub
        End If

        ' need to write the values back first

        dgvPreview.SelectedRows.Item(0).Cells("Value").Value = txtBankEntryValue.Text
        setRowTax(dgvPreview.SelectedRows(0))
        dtPreview.AcceptChanges()

        setCaptionText()
    End Sub

    ''' <summary>
    ''' Tax is taken out of a tax-inclusive gross value, rounded to 4 places: Value × Rate /
    ''' (100 + Rate). For example, 120.00 at 20% gives 120 × 20 / 120 = 20.0000 tax and 100.00
    ''' net, and 100.00 at 20% gives 16.6667. Used when Value is set from the value box and when it
    ''' is edited in the grid.
    ''' </summary>
    Private Sub setRowTax(ByVal row As System.Windows.Forms.DataGridViewRow)
        row.Cells("Tax").Value = Decimal.Round(((row.Cells("Value").Value * row.Cells("TaxRate").Value) / (100.0 + row.Cells("TaxRate").Value)), 4)
    End Sub

    ''' <summary>
    ''' Sums Value over every line, for example 120.00 + 35.50 gives "Total Value: $ 155.50". Once
    ''' the caption reads "Transaction Saved" it is left unchanged so the saved state stays visible.
    ''' </summary>
    Private Sub setCaptionText()
        Dim rowindex As Integer
        Dim netvalue As Decimal

        If txtCaptionText.Text = "Transaction Saved" Then Exit Sub

        For rowindex = 0 To dtPreview.Rows.Count - 1
            netvalue = dtPreview.Rows(rowindex).Item("Value") + netvalue


        Next
        txtCaptionText.Text = "Total Value: " & My.Settings.CurrencySymbol & " " & netvalue.ToString("N2")
    End Sub

    Private Sub txtBankEntryValue_Keydown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        ' Return or Escape commits the text box entry to the selected row, the same as the Go
        ' button.
        If e.Key = Windows.Input.Key.Escape Or e.Key = Windows.Input.Key.Escape Or e.Key = Windows.Input.Key.Return Then
            modifyPreview()
            setCaptionText()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Applies the text box entry and refreshes the total, reporting any exception through the
    ''' page's error message.
    ''' </summary>
    Private Sub btnGo_Click(sender As System.Object, e As System.EventArgs)
        Try
            modifyPreview()
            setCaptionText()
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close ", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Posts every line with a Value above zero under one journal number. For 120.00 at 20%, this
    ''' gives credit 20.00 to the output tax account, credit 100.00 to the line's account and debit
    ''' 120.00 to the bank. Ledger postings use "BL" plus the number and the bank and tax rows use
    ''' "GL" plus the number, with "Method-Reference" as the description. Any posting call returning
    ''' False stops the loop at that point without posting the rest.
    ''' </summary>
    Private Sub btnPost_Click(sender As System.Object, e As System.EventArgs)
        'check if bank account is available
        If bankAccountID = 0 Then
            Windows.Forms.MessageBox.Show("Bank account must be selected.", "Bank Deposits", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If


        'check if transaction already saved
        If Me.txtCaptionText.Text = "Transaction Saved" Then
            Windows.Forms.MessageBox.Show("Clear previous transaction", "Bank Deposits", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If

        'check if tax applied
        Dim rowindex As Integer
        Dim bTax As Boolean = False
        For rowindex = 0 To dtPreview.Rows.Count - 1
            ' The output tax account is needed only when at least one line carries a real tax
            ' code; ID 0 is the "No Tax" row.
            If dtPreview.Rows(rowindex).Item("TaxCodeID") > 0 Then
                'tax applied
                bTax = True
                Exit For
            End If
        Next


        'get vat account
        Dim intVatln As Integer = 0

        If bTax Then
            Dim software = New pms_inv.glDefault
            ' verifyOutputTax must succeed before its AccountID is read as the account for tax
            ' credits.
            If Not software.verifyOutputTax(My.Settings.UserID, m_UserS) Then Exit Sub
            intVatln = software.AccountID

        End If

        'get journalNumber
        Dim cls As New getJournalNo
        ' One journal number is fetched per posting run and shared by every line.
        If cls.fetch(My.Settings.UserID, m_UserS) = False Then Exit Sub

        Dim strjno As String = cls.JournalNo

        'start posting        
        Dim glt As New glTransactions

        For rowindex = 0 To dtPreview.Rows.Count - 1
            'if non-zero value
            If dtPreview.Rows(rowindex).Item("Value") > 0 Then
                ' enter vat first
                'if vat exists

                If dtPreview.Rows(rowindex).Item("Tax") > 0 Then
                    'post charges            
                    If glt.addLedgerPostGL(intVatln, dtPreview.Rows(rowindex).Item("Tax"), "", "Credit", "BL" & strjno, dtPreview.Rows(rowindex).Item("Method") + "-" + dtPreview.Rows(rowindex).Item("Reference"), My.Settings.UserID, m_UserS) = False Then Exit Sub
                End If

                'post charges value
                If glt.addLedgerPostGL(dtPreview.Rows(rowindex).Item("AccountID"), dtPreview.Rows(rowindex).Item("Value") - dtPreview.Rows(rowindex).Item("Tax"), "", "Credit", "BL" & strjno, dtPreview.Rows(rowindex).Item("Method") + "-" + dtPreview.Rows(rowindex).Item("Reference"), My.Settings.UserID, m_UserS) = False Then Exit Sub

                'post cash at bank
                If glt.addJournalPostBank(dtPreview.Rows(rowindex).Item("AccountID"), "GL", "GL" & strjno, dtPreview.Rows(rowindex).Item("Value"), 0, "Debit", My.Settings.CurrencyID, dtPreview.Rows(rowindex).Item("Method") + "-" + dtPreview.Rows(rowindex).Item("Reference"), bankAccountID, My.Settings.UserID, m_UserS) = False Then Exit Sub
            End If
        Next

        ' create datatable with tax
        Dim dt As New DataTable
        Dim tRow As DataRow

        ' Clone copies only the schema of the transactions table, giving an empty table shaped for
        ' the tax journal rows.
        dt = glt.dtTransactions.Clone

        For rowindex = 0 To dtPreview.Rows.Count - 1
            ' One tax journal row is added for every row with a tax code and a Value above zero,
            ' matching the rows posted by the loop above.
            If dtPreview.Rows(rowindex).Item("TaxCodeID") > 0 AndAlso dtPreview.Rows(rowindex).Item("Value") > 0 Then
                tRow = dt.NewRow
                tRow("Tax") = dtPreview.Rows(rowindex).Item("Tax")
                tRow("TaxCodeID") = dtPreview.Rows(rowindex).Item("TaxCodeID")
                tRow("Reference") = "Deposits " + dtPreview.Rows(rowindex).Item("Reference")
                tRow("JournalNo") = "GL" & strjno
                tRow("InputOutput") = 1
                tRow("DebitCredit") = "Credit"
                tRow("CurrencyID") = My.Settings.CurrencyID
                dt.Rows.Add(tRow)
            End If
        Next
        ' Commits the added tax rows before they are handed to postToJournalTax.
        dt.AcceptChanges()


        'post taxes to journal
        If glt.dtTransactions.Rows.Count = 0 Then Exit Sub
        glt.postToJournalTax(dt, My.Settings.UserID, m_UserS)

        ' The saved caption blocks a second post of the same batch, and the balance label is
        ' reloaded to include the new deposits.
        Me.txtCaptionText.Text = "Transaction Saved"
        ledgerBal()


    End Sub

    ''' <summary>
    ''' Saves the default method and tax code indexes when the page leaves its host.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)
        saveIndexes()
    End Sub

    ''' <summary>
    ''' Writes each combo index as a string under the per-page key; Page_Loaded reads them back as
    ''' integers. Method and tax code are stored in separate Try blocks, so a failure writing one
    ''' does not skip the other.
    ''' </summary>
    Private Sub saveIndexes()
        'save control specific registry entries
        Try
            Dim key As RegistryKey
            ' Settings are kept per page under the page's Name. When the key does not exist yet,
            ' the Beltevex and page keys are created.
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If key Is Nothing = False Then
                key.SetValue("method", Me.cmbDefaultPayMethod.SelectedIndex.ToString)
                key.Close()
            Else
                Dim regKey As RegistryKey
                ' CreateSubKey opens a key that already exists or creates it, so this branch also
                ' works when only the page key is missing.
                regKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim regKey2 As RegistryKey
                regKey2 = regKey.CreateSubKey("Beltevex")
                Dim regKey3 As RegistryKey
                regKey3 = regKey2.CreateSubKey(Me.Name)
                regKey3.SetValue("method", Me.cmbDefaultPayMethod.SelectedIndex.ToString)
                regKey3.Close()
                regKey2.Close()
                regKey.Close()
            End If

        Catch

        End Try

        Try
            Dim key As RegistryKey
            key = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If key Is Nothing = False Then
                key.SetValue("taxcode", Me.cmbDefaultTaxCode.SelectedIndex.ToString)
                key.Close()
            Else
                Dim regKey As RegistryKey
                regKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim regKey2 As RegistryKey
                regKey2 = regKey.CreateSubKey("Beltevex")
                Dim regKey3 As RegistryKey
                regKey3 = regKey2.CreateSubKey(Me.Name)
                regKey3.SetValue("taxcode", Me.cmbDefaultTaxCode.SelectedIndex.ToString)
                regKey3.Close()
                regKey2.Close()
                regKey.Close()
            End If

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Swallows Backspace on the element this handler is attached to, so a navigation host does not
    ''' treat it as a request to go back.
    ''' </summary>
    Private Sub BackKey_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = Windows.Input.Key.Back Then
            e.Handled = True
        End If
    End Sub

End Class
