' Builds a batch of bank expense payments in a grid and posts it to the general ledger through
' remote service objects. On load it fetches tax codes, restores the bank account and the default
' method and tax-code choices from the current user's registry, shows the bank balance, and sets
' up the grid bound to dtPreview. The user adds ledger accounts as rows and edits values in the
' grid or in the value box; each edit recomputes that row's included tax and the caption total.
' Posting debits each expense account and the input tax account, credits the bank, and then sends
' a tax journal. Rows can also be saved, loaded and deleted as named templates, printed page by
' page, or copied to Excel. The lf flag decides whether a template selection reloads the grid, and
' the combo indexes must stay aligned with the dtRates and dtTempIndex rows.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Windows.Navigation
Imports rem_gen

Partial Public Class acc_bank_exp_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Passed with the user ID from settings to every remote call; it is set only through the
    ''' write-only UserS property.
    ''' </summary>
    Dim m_UserS As String
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    ''' <summary>
    ''' Rows shown in dgvPreview, one per expense account; tableSchema creates it with a fixed
    ''' schema, and a template load replaces it wholesale.
    ''' </summary>
    Dim dtPreview As New DataTable
    ''' <summary>
    ''' Tax codes from the server with a "No Tax" row at index 0; row i matches item i of
    ''' cmbDefaultTaxCode, which addPayAccount relies on.
    ''' </summary>
    Dim dtRates As New DataTable
    ''' <summary>
    ''' lf is 1 when a template selection should load into the grid and 0 while templates are being
    ''' saved or deleted; lp is the next grid row to print and pc the number of pages printed, and
    ''' both carry over between PrintPage calls.
    ''' </summary>
    Dim lf, lp, pc As Integer
    ''' <summary>
    ''' Ledger account of the bank being paid from; it is read from the registry at load and set to
    ''' 0 by ledgerBal when no balance is found, which blocks posting.
    ''' </summary>
    Dim bankAccountID As Integer
    ''' <summary>
    ''' Template list from the server; row i holds the TransactionNo for cmbTemplate item i, so the
    ''' two are changed together.
    ''' </summary>
    Dim dtTempIndex As New DataTable
    ''' <summary>
    ''' Should be set before the page loads, because the remote calls made by Page_Loaded already
    ''' pass m_UserS.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' Order matters here. getRates fills cmbDefaultTaxCode and selects item 0 before the saved
    ''' tax-code index is restored over it. bankAccountID is read before statBarSettings looks up
    ''' its balance. tableSchema builds dtPreview's columns before setdgvPreview_Style binds the
    ''' grid to it. If the tax codes cannot be loaded, the rest of the setup is skipped.
    ''' </summary>
    Private Sub Page_Loaded(sender As Object, e As EventArgs)
        Try
            'load general ledger accounts into combo boxes.
            If getRates() = False Then Return
            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                ' Reads the bank account ID from a different subkey from the one saveIndexes
                ' writes; a missing key or value leaves the ID at 0, and any exception is ignored.
                regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\BCJ", True)
                If Not (regKey Is Nothing) Then
                    bankAccountID = regKey.GetValue("bankaccountID", "0")
                End If
                regKey.Close()
            Catch
            End Try
            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                ' Restores the payment method index that saveIndexes stores under a subkey named
                ' after this page; the stored string is converted to an Integer for SelectedIndex.
                regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
                If Not (regKey Is Nothing) Then
                    cmbDefaultPayMethod.SelectedIndex = regKey.GetValue("method", "0")
                End If
                regKey.Close()
            Catch
            End Try
            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                ' Uses the same subkey as the method; because this runs after getRates, the
                ' restored index refers to a dtRates row, counting the "No Tax" row at 0.
                regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
                If Not (regKey Is Nothing) Then
                    cmbDefaultTaxCode.SelectedIndex = regKey.GetValue("taxcode", "0")
                End If
                regKey.Close()
            Catch
            End Try
            tableSchema()
            statBarSettings()
            setdgvPreview_Style()
            lblInvoiceAmount.Text = "Payment Value " & My.Settings.CurrencySymbol
            ' Enables template loading on combo selection. lf is only cleared during a template
            ' delete or save.
            lf = 1
        Catch ex As Exception
            Dim errorMsg As String = Me.Title & " , Error  - unable to load form  "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Refreshes the bank balance and account labels through ledgerBal, which reports its own
    ''' errors.
    ''' </summary>
    Private Sub statBarSettings()
        Try
            If ledgerBal() = False Then Return
        Catch ex As Exception
            Dim errorMsg As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the connection settings dialog modally and disposes it afterwards; its result is not
    ''' acted on here.
    ''' </summary>
    Private Sub mnuConnect_Click(sender As Object, e As EventArgs)
        Dim conFm As New frmAdmin
        If conFm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
        End If
        conFm.Dispose()
    End Sub
    ''' <summary>
    ''' Goes back to the previous page in the navigation journal, or to HomePage.xaml when there is
    ''' no history.
    ''' </summary>
    Private Sub mnuClose_Click(sender As Object, e As EventArgs)
        Try
            If NavigationService.CanGoBack = True Then
                NavigationService.GoBack()
            Else
                Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub
    Private Sub mnuExit_Click(sender As Object, e As EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(sender As Object, e As EventArgs)
        getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(sender As Object, e As EventArgs)
        Dim ab As New frmAbout
        ab.Show()
    End Sub
    Private Sub btnHelp_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Navigates this page's host to the manual URL held in settings; a bad URL or a failed
    ''' navigation is reported rather than thrown.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
            ns.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim errorMsg As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Works like mnuClose_Click: goes back if there is history, otherwise goes home.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack = True Then
                NavigationService.GoBack()
            Else
                Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim errorMsg As String = Me.Title & " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Printing needs at least one installed printer; with none, the user is told and no print
    ''' dialog opens.
    ''' </summary>
    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'check that printer is available
        If PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Me.Title)
            Return
        End If
        stdprint()
    End Sub
    Private Sub stdprint()
        setdgvPreview_Print()
    End Sub
    ''' <summary>
    ''' Prints in landscape. lp and pc are reset only after the user confirms the dialog, so each
    ''' print run starts at the first row and page 1; pd.Print then calls dgvPreview_Print once per
    ''' page while HasMorePages is True.
    ''' </summary>
    Private Sub setdgvPreview_Print()
        Dim pd As New Drawing.Printing.PrintDocument
        pd.DefaultPageSettings.Landscape = True
        pd.DocumentName = Me.Title
        AddHandler pd.PrintPage, New PrintPageEventHandler(AddressOf dgvPreview_Print)

        Dim printDialog1 As New PrintDialog()
        printDialog1.Document = pd

        Dim result As System.Windows.Forms.DialogResult = printDialog1.ShowDialog()
        If result = System.Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            pd.Print()
        End If
    End Sub
    ''' <summary>
    ''' Each call draws one page: the headers, then grid rows from lp onward until the page is full
    ''' or the rows run out, then a footer with the page number. Between calls, lp tells the next
    ''' page where to resume.
    ''' </summary>
    Private Sub dgvPreview_Print(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Try
            Dim myHeaderFont As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim myHeaderFont1 As New Font("Arial", 10)
            Dim myFont As New Font("Arial", 7)
            Dim cellWidth As Integer
            Dim cellCount As Integer
            Dim xLeft As Single = e.MarginBounds.Left
            Dim xTop As Single = e.MarginBounds.Top
            Dim fontHeight As Single = myFont.GetHeight(e.Graphics)
            Dim header1FontHeigth As Single = myHeaderFont1.GetHeight(e.Graphics)
            Dim maxY As Single
            ' Header block: the account name from settings, the page title, the bank account label
            ' and the caption text, followed by a rule across the margins.
            e.Graphics.DrawString(My.Settings.AccountName, myHeaderFont, Brushes.Black, xLeft, xTop)
            xTop += header1FontHeigth
            xTop += header1FontHeigth
            e.Graphics.DrawString(Me.Title, myHeaderFont1, Brushes.Black, xLeft, xTop)
            xTop += header1FontHeigth
            xTop += fontHeight
            e.Graphics.DrawString(lblSelectedBankAccount.Text, myFont, Brushes.Black, xLeft, xTop)
            xTop += header1FontHeigth
            e.Graphics.DrawString(txtCaptionText.Text, myFont, Brushes.Black, xLeft, xTop)
            xTop += header1FontHeigth
            Dim p1 As New Point(e.MarginBounds.Left, xTop)
            Dim p2 As New Point(e.MarginBounds.Right, xTop)
            e.Graphics.DrawLine(Pens.Black, p1, p2)
            xTop += fontHeight

            ' Only visible columns are printed, so the hidden TaxCodeID column is skipped and the
            ' page width is shared among the others.
            For colCount As Integer = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(colCount).Visible = True Then cellCount += 1
            Next
            ' The width is divided evenly; for example, a margin width of 1000 over the 8 visible
            ' grid columns gives 125 per column. The Integer /= rounds any fractional result.
            cellWidth = e.MarginBounds.Right - e.MarginBounds.Left
            cellWidth /= cellCount
            Dim myFormat As New StringFormat()
            ' Header text that does not fit its cell ends in an ellipsis.
            myFormat.Trimming = StringTrimming.EllipsisCharacter
            For col As Integer = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(col).Visible = True Then
                    Dim cellRect As New RectangleF(xLeft, xTop, cellWidth, fontHeight)
                    e.Graphics.DrawString(dgvPreview.Columns(col).HeaderText.ToString, myFont, Brushes.Black, cellRect, myFormat)
                    xLeft += cellRect.Width
                End If
            Next

            xTop += header1FontHeigth
            xLeft = e.MarginBounds.Left
            ' Rows per page: each row advances xTop by two font heights, and 25 units are kept
            ' clear above the bottom margin for the footer. For example, a bottom of 750, an xTop
            ' of 250 and a font height of 11 give (750 − 25 − 250) ÷ 22 ≈ 21.6, which CInt rounds
            ' to 22 rows.
            maxY = CInt((e.MarginBounds.Bottom - 25 - xTop) / (fontHeight + fontHeight))
            Dim Count As Integer = 0
            ' Stops when the page quota is reached or lp reaches the row count; lp keeps counting
            ' across pages.
            While Count < maxY
                ' We have printed all of the items
                If lp = dgvPreview.Rows.Count Then Exit While
                For col As Integer = 0 To dgvPreview.Columns.Count - 1
                    If dgvPreview.Columns(col).Visible = True Then
                        Dim cellRect As New RectangleF(xLeft, xTop, cellWidth, fontHeight)
                        ' The last column is drawn untrimmed; the other columns end in an ellipsis
                        ' when their text is too wide.
                        If col < dgvPreview.Columns.Count - 1 Then
                            myFormat.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            myFormat.Trimming = StringTrimming.None
                        End If
                        ' DateTime cells with a non-empty formatted value are parsed again and
                        ' shown as a short date; all other cells print their formatted value as
                        ' the grid shows it.
                        If dgvPreview.Rows(lp).Cells(col).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvPreview.Rows(lp).Cells(col).FormattedValue) <> "" Then
                            e.Graphics.DrawString(DateTime.Parse(dgvPreview.Rows(lp).Cells(col).FormattedValue.ToString).ToShortDateString, myFont, Brushes.Black, cellRect, myFormat)
                        Else
                            e.Graphics.DrawString(dgvPreview.Rows(lp).Cells(col).FormattedValue.ToString, myFont, Brushes.Black, cellRect, myFormat)
                        End If
                        xLeft += cellRect.Width
                    End If
                Next
                xTop += fontHeight
                xTop += fontHeight
                xLeft = e.MarginBounds.Left
                Count += 1
                lp += 1
            End While

            ' Figure out if we have more data to print
            If lp < dgvPreview.Rows.Count Then
                ' Rows remain after lp, so the print document calls this handler again for another
                ' page.
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            ' Footer: a rule 15 units above the bottom margin, then the running page number at the
            ' right and the print time and user name at the left, drawn on the bottom margin line.
            p1 = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            p2 = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, p1, p2)
            pc += 1
            e.Graphics.DrawString("Page: " + pc.ToString, myFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " + Now() + "  Printed by: " & My.Settings.UserName, myFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' The fonts and the format are created for every page, so they are disposed at the end
            ' of each one; an exception skips this and goes to the error report.
            myHeaderFont.Dispose()
            myHeaderFont1.Dispose()
            myFont.Dispose()
            myFormat.Dispose()
        Catch ex As Exception
            Dim errorMsg As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
    End Sub

    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        stdexcel()
    End Sub
    ''' <summary>
    ''' Hands the table bound to the grid to the Excel export with an empty second argument; after a
    ''' template load, that is the template's copied table.
    ''' </summary>
    Private Sub stdexcel()
        Dim dt As DataTable
        Dim xl As New pmsPrintFunctions.ExcelPrintData
        dt = dgvPreview.DataSource
        xl.CopyToExcel(dt, "")
    End Sub
    ''' <summary>
    ''' Fetches tax codes from the server only while dtRates is empty, then rebuilds the combo from
    ''' it, so repeated calls reuse the cached table. Returns False after reporting an error, which
    ''' stops Page_Loaded.
    ''' </summary>
    Private Function getRates() As Boolean
        Try
            If dtRates.Rows.Count = 0 Then

                'load all tax codes.
                Dim rates As IBse
                ' Activator.GetObject returns a proxy for the remote IBse object at locationURI;
                ' the table it returns is copied before the extra row is added.
                rates = Activator.GetObject(GetType(rem_gen.IBse), locationURI)
                dtRates = rates.loadTxCodes(My.Settings.UserID, m_UserS).Copy
                ' The "No Tax" row goes in at index 0 with ID 0 and rate 0, so it is the first
                ' combo item and yields zero tax; TaxCodeID 0 is also what btnPost treats as
                ' untaxed.
                Dim newRow As DataRow = dtRates.NewRow
                newRow("TaxCodeID") = 0
                newRow("TaxRate") = 0
                newRow("TaxCode") = "No Tax"
                newRow("Description") = ""

                dtRates.Rows.InsertAt(newRow, 0)
                dtRates.AcceptChanges()
            End If

            cmbDefaultTaxCode.Items.Clear()
            For rateCount As Integer = 0 To dtRates.Rows.Count - 1
                ' Item text shows the code and the rate; for example, code "S" with rate 15
                ' appears as "S - 15%". Item order matches the dtRates rows.
                cmbDefaultTaxCode.Items.Add(dtRates.Rows(rateCount).Item("TaxCode") + " - " + dtRates.Rows(rateCount).Item("TaxRate").ToString + "%")
            Next
            If cmbDefaultTaxCode.Items.Count > 0 Then
                cmbDefaultTaxCode.SelectedIndex = 0
            End If
        Catch ex As Exception
            Dim errorMsg As String = Me.Title & " , Error  - unable to load rates "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Marks the routed SelectionChanged as handled so it travels no further; choosing a default
    ''' does not change existing rows.
    ''' </summary>
    Private Sub cmbDefaultTaxCode_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub cmbDefaultPayMethod_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Defines the dtPreview columns that the grid binds to by name; ColumnMapping hides TaxCodeID,
    ''' and loadTemplate sets the same mapping on a loaded table.
    ''' </summary>
    Private Sub tableSchema()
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
    ''' Loads the bank account's balance through the remote ledger service. When exactly one row
    ''' comes back, it shows the balance prefix, the amount to two decimals and the account name.
    ''' Any other count shows "not available" and resets bankAccountID to 0, which makes btnPost
    ''' refuse to post. The wait cursor is restored on both paths and after an error.
    ''' </summary>
    Private Function ledgerBal() As Boolean
        Try

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim FM As IglAccountsform
            FM = Activator.GetObject(GetType(IglAccountsform), locationURI)
            Dim accdta As New glExtTransactionsdata
            accdta.AccountID = bankAccountID
            Dim dt As New DataTable
            dt = FM.loadAccountBalance(accdta, My.Settings.UserID, m_UserS).Copy
            If dt.Rows.Count = 1 Then
                ' For example, prefix "Dr", symbol "$" and balance 1234.5 display as "Balance: Dr
                ' $ 1,234.50", with N2 grouping thousands by the current culture.
                lblBankBalance.Text = "Balance: " + dt.Rows(0).Item("BalancePrefix") + " " + My.Settings.CurrencySymbol + " " + CType(dt.Rows(0).Item("Balance"), Decimal).ToString("N2")
                lblSelectedBankAccount.Text = "Bank Account: " + bankAccountID.ToString + "  " + dt.Rows(0).Item("AccountName")
            Else
                lblBankBalance.Text = "Balance:   not available"
                lblSelectedBankAccount.Text = "Bank Account: " + bankAccountID.ToString + "  not available"
                bankAccountID = 0
            End If
            System.Windows.Forms.Cursor.Current = Cursors.Default


        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Dim errorMsg As String = Me.Title & ",  Error - unable to get bank account details "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
    End Function
    ''' <summary>
    ''' Grid columns are built by hand, because AutoGenerateColumns is off, and are bound to
    ''' dtPreview columns by DataPropertyName, so a table loaded from a template shows only these
    ''' columns. Of the visible columns, only Value, Method and Reference can be edited.
    ''' </summary>
    Private Sub setdgvPreview_Style()
        With dgvPreview
            .EditMode = Windows.Forms.DataGridViewEditMode.EditOnEnter
            .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = SystemColors.Window
            .BorderStyle = Windows.Forms.BorderStyle.None
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = False
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            Dim custPayAccID As New DataGridViewTextBoxColumn
            custPayAccID.DataPropertyName = "AccountID"
            custPayAccID.Name = "AccountID"
            custPayAccID.HeaderText = "Account"
            custPayAccID.ReadOnly = True
            custPayAccID.FillWeight = 80
            .Columns.Add(custPayAccID)

            Dim custPayAcc As New DataGridViewTextBoxColumn
            custPayAcc.DataPropertyName = "Account"
            custPayAcc.Name = "Account"
            custPayAcc.HeaderText = "Name"
            custPayAcc.ReadOnly = True
            custPayAcc.FillWeight = 130
            .Columns.Add(custPayAcc)

            Dim Amount As New DataGridViewTextBoxColumn
            Amount.DataPropertyName = "Value"
            Amount.Name = "Value"
            Amount.HeaderText = "Value"
            Amount.ReadOnly = False
            Amount.FillWeight = 100
            .Columns.Add(Amount)

            ' Method values come from four fixed items; new rows take cmbDefaultPayMethod's text,
            ' which should match one of these items, because a value outside the list raises the
            ' grid's DataError.
            Dim cl As New DataGridViewComboBoxColumn
            cl.Items.AddRange("CH-Cash")
            cl.Items.AddRange("EL-Electronic")
            cl.Items.AddRange("CQ-Cheque")
            cl.Items.AddRange("CC-Card")
            cl.DataPropertyName = "Method"
            cl.Name = "Method"
            cl.ReadOnly = False
            cl.HeaderText = "Method"
            cl.FillWeight = 85
            .Columns.Add(cl)

            Dim Ref As New DataGridViewTextBoxColumn
            Ref.DataPropertyName = "Reference"
            Ref.Name = "Reference"
            Ref.ReadOnly = False
            Ref.HeaderText = "Reference"
            Ref.FillWeight = 175
            .Columns.Add(Ref)

            Dim TXC As New DataGridViewTextBoxColumn
            TXC.DataPropertyName = "TaxCode"
            TXC.Name = "TaxCode"
            TXC.ReadOnly = True
            TXC.HeaderText = "TaxCode"
            TXC.FillWeight = 100
            .Columns.Add(TXC)

            ' Bound but hidden, so each row keeps its tax code ID for posting and for the tax
            ' journal while the user sees only the code text.
            Dim TXCID As New DataGridViewTextBoxColumn
            TXCID.DataPropertyName = "TaxCodeID"
            TXCID.Name = "TaxCodeID"
            TXCID.Visible = False
            .Columns.Add(TXCID)

            Dim tax As New DataGridViewTextBoxColumn
            tax.DataPropertyName = "Tax"
            tax.Name = "Tax"
            tax.ReadOnly = True
            tax.FillWeight = 85
            tax.HeaderText = "Tax"
            .Columns.Add(tax)

            Dim Tx As New DataGridViewTextBoxColumn
            Tx.DataPropertyName = "TaxRate"
            Tx.Name = "TaxRate"
            Tx.ReadOnly = True
            Tx.HeaderText = "TaxRate %"
            Tx.FillWeight = 95
            .Columns.Add(Tx)

        End With
        Me.dgvPreview.DataSource = dtPreview
    End Sub
    ''' <summary>
    ''' Sorting moves the selected row, so the row counter and the value box are refreshed.
    ''' </summary>
    Private Sub dgvPreview_Sorted(sender As Object, e As EventArgs) Handles dgvPreview.Sorted
        setTextBinding()
    End Sub
    ''' <summary>
    ''' Moves the current cell one row up; with full-row selection the selection moves too, and then
    ''' the value box is refreshed. Does nothing on the first row or when no row is selected.
    ''' </summary>
    Private Sub btnPreviousPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvPreview.SelectedRows.Count > 0 Then
            If dgvPreview.SelectedRows(0).Index > 0 Then
                dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex - 1).Cells(0)
                setTextBinding()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Moves the current cell one row down; does nothing on the last row or when no row is
    ''' selected.
    ''' </summary>
    Private Sub btnNextPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvPreview.SelectedRows.Count > 0 Then
            If dgvPreview.SelectedRows(0).Index < dgvPreview.Rows.Count - 1 Then
                dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex + 1).Cells(0)
                setTextBinding()
            End If
        End If
    End Sub
    Private Sub btnRemovePreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'remove a line from the grid view
        If dgvPreview.SelectedRows.Count = 0 Then Return
        ' Removing through the grid deletes the bound dtPreview row, and AcceptChanges then drops
        ' it from the table so totals skip it. The caption is then set to "Preview" over the
        ' total, which also clears a "Transaction Saved" caption that btnPost checks.
        dgvPreview.Rows.RemoveAt(dgvPreview.SelectedRows(0).Index())
        dtPreview.AcceptChanges()
        setTextBinding()
        setCaptionText()
        txtCaptionText.Text = "Preview"
    End Sub
    ''' <summary>
    ''' Shows "Row r of n" for the selected row and copies its Value into the entry box; with no
    ''' selection it shows "Row 0 of n" and leaves the box alone.
    ''' </summary>
    Private Sub setTextBinding()
        Try
            Dim rIdx As Integer = -1
            If dgvPreview.SelectedRows.Count > 0 Then rIdx = dgvPreview.SelectedRows(0).Index()
            lblRowPreview.Text = "Row " & (rIdx + 1).ToString & " of " & dgvPreview.Rows.Count.ToString
            If rIdx < 0 Then Exit Sub
            txtBankEntryValue.Text = dgvPreview.SelectedRows(0).Cells("Value").Value
        Catch ex As Exception
            Dim errorMsg As String = Me.Title & ",  Error - unable to read invoice details   "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the general ledger picker modally; only an OK result that is not flagged cancel adds
    ''' the chosen account, and the Using block disposes the form.
    ''' </summary>
    Private Sub btnAddNewAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Using LL As New frmGeneralLedgerIndex
        LL.ShowDialog()
        If LL.DialogResult = Windows.Forms.DialogResult.OK Then
            If LL.cancel = True Then Exit Sub
            addPayAccount(LL.AccountID, LL.AccountName)
        End If
        End Using
    End Sub
    ''' <summary>
    ''' Adds a zero-value row at the top with the default tax code and payment method. The default
    ''' tax-code index picks the dtRates row directly, which works because the combo items were
    ''' built in dtRates order. The new row becomes current, so the value box reflects it.
    ''' </summary>
    Private Sub addPayAccount(ByVal AccountID As Integer, ByVal AccountName As String)
        'check that bank account is different
        Select Case AccountID
            Case bankAccountID
                MessageBox.Show("Account cannot be same as Bank", "Bank Expenses", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
        End Select

        'default tax code will always be at top of combo box.
        Dim defTax As Integer = cmbDefaultTaxCode.SelectedIndex

        Dim newRow As DataRow = dtPreview.NewRow
        newRow("AccountID") = AccountID
        newRow("Account") = AccountName
        newRow("Value") = 0.0
        newRow("Reference") = ""
        newRow("TaxCode") = dtRates.Rows(defTax).Item("TaxCode")
        newRow("TaxCodeID") = dtRates.Rows(defTax).Item("TaxCodeID")
        newRow("TaxRate") = dtRates.Rows(defTax).Item("TaxRate")
        newRow("Tax") = 0.0
        newRow("Method") = cmbDefaultPayMethod.Text.ToString
        dtPreview.Rows.InsertAt(newRow, 0)
        dtPreview.AcceptChanges()
        dgvPreview.CurrentCell = dgvPreview.Rows(0).Cells(0)
        setTextBinding()
    End Sub

    ''' <summary>
    ''' Runs before a Value edit is committed; non-numeric text cancels the commit and keeps the
    ''' cell in edit mode with an error shown. Other columns are not checked.
    ''' </summary>
    Private Sub dgvPreview_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgvPreview.CellValidating
        If dgvPreview.Columns(e.ColumnIndex).Name = "Value" Then
            If Not IsNumeric(e.FormattedValue.ToString()) Then
                dgvPreview.CurrentCell.ErrorText = "Value must be in a  ##.00 format"
                e.Cancel = True
            Else
                dgvPreview.CurrentCell.ErrorText = "--"
                dgvPreview.CurrentCell.ErrorText = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' After a Value edit, the row's tax is recalculated; after any edit, the total is refreshed
    ''' and the row's error text is cleared.
    ''' </summary>
    Private Sub dgvPreview_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgvPreview.CellEndEdit
        If dgvPreview.Columns(e.ColumnIndex).Name = "Value" Then
            setRowTax(dgvPreview.Rows(e.RowIndex))
        End If
        setCaptionText()
        dgvPreview.Rows(e.RowIndex).ErrorText = String.Empty
    End Sub

    ''' <summary>
    ''' Keeps a "Transaction Saved" caption so that btnPost still refuses to post again; otherwise
    ''' the caption is refreshed to the running total.
    ''' </summary>
    Private Sub dgvPreview_Click(sender As Object, e As EventArgs) Handles dgvPreview.Click
        If txtCaptionText.Text <> "Transaction Saved" Then setCaptionText()
        setTextBinding()
    End Sub
    ''' <summary>
    ''' Applies the entry box to the selected row. Non-numeric text turns the box yellow and changes
    ''' nothing. Otherwise the value is written, the tax recalculated, the changes accepted and the
    ''' total refreshed. Replacing the caption with the total also lifts the "Transaction Saved"
    ''' block on posting.
    ''' </summary>
    Private Sub modifyPreview()
        'selected row.
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        txtBankEntryValue.Background = System.Windows.Media.Brushes.White
        If Not IsNumeric(txtBankEntryValue.Text.ToString()) Then
            txtBankEntryValue.Background = System.Windows.Media.Brushes.Yellow
            txtBankEntryValue.ToolTip = "Value must be in a ##.00 format"

            Exit Sub
        End If
        dgvPreview.SelectedRows(0).Cells("Value").Value = txtBankEntryValue.Text
        setRowTax(dgvPreview.SelectedRows(0))

        dtPreview.AcceptChanges()
        setCaptionText()
    End Sub
    ''' <summary>
    ''' The stored value includes tax, so this takes the tax portion out of it: Value × Rate ÷
    ''' (100 + Rate), rounded to 4 places. For example, 115.00 at 15% gives 115 × 15 ÷ 115 =
    ''' 15.0000 tax. Used when Value is set from the value box and when it is edited in the grid;
    ''' a template load also recalculates Tax.
    ''' </summary>
    Private Sub setRowTax(ByVal row As DataGridViewRow)
        row.Cells("Tax").Value = Decimal.Round(((row.Cells("Value").Value * row.Cells("TaxRate").Value) / (100.0 + row.Cells("TaxRate").Value)), 4)
    End Sub
    ''' <summary>
    ''' Sums Value over every dtPreview row, including zero rows; for example, rows of 115.00 and
    ''' 20.50 show "Total Value: $ 135.50" when "$" is the currency symbol.
    ''' </summary>
    Private Sub setCaptionText()
        Try
            Dim totalValue As Decimal
            For dtRow As Integer = 0 To dtPreview.Rows.Count - 1
                totalValue += dtPreview.Rows(dtRow).Item("Value")

            Next
            txtCaptionText.Text = "Total Value: " & My.Settings.CurrencySymbol & " " & totalValue.ToString("N2")
        Catch ex As Exception
            Dim errorMsg As String = Me.Title & " , Error  - unable to get total value "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Escape or Enter applies the entry box as btnGo_Click does and stops the key from going
    ''' further.
    ''' </summary>
    Private Sub txtBankEntryValue_Keydown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = Windows.Input.Key.Escape Or e.Key = Windows.Input.Key.Escape Or e.Key = Windows.Input.Key.Return Then
            modifyPreview()
            setCaptionText()
            e.Handled = True
        End If
    End Sub

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            modifyPreview()
            setCaptionText()
        Catch ex As Exception
            Dim errorMsg As String = Me.Title & " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Posting needs two things: a bank account whose balance ledgerBal found, and a caption other
    ''' than "Transaction Saved", so the same batch is not posted twice.
    ''' </summary>
    Private Sub btnPost_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'check that bank has been selected
        If bankAccountID = 0 Then
            MessageBox.Show("Bank account must be selected.", "Bank Expenses", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        If txtCaptionText.Text = "Transaction Saved" Then
            MessageBox.Show("Clear previous transaction", "Bank Expenses", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        'see if there is a tax code.
        Dim itemHasTax As Boolean = False
        ' The input tax account is needed only if some row has a real tax code, meaning an ID
        ' above 0; otherwise the verification is skipped and the account stays 0.
        For dtRow As Integer = 0 To dtPreview.Rows.Count - 1
            If dtPreview.Rows(dtRow).Item("TaxCodeID") > 0 Then
                itemHasTax = True
                Exit For
            End If
        Next
        Dim defaultInputTaxAccount As Integer = 0
        If itemHasTax = True Then
            'if item has tax, then ensure that input account is there.
            Dim inputTax As New glDefault
            If inputTax.verifyInputTax(My.Settings.UserID, m_UserS) = False Then Exit Sub
            defaultInputTaxAccount = inputTax.AccountID
        End If
        'get a journal number.
        Dim jnalNo As New getJournalNo
        ' One journal number is shared by every row; ledger posts use the prefix "BL", and bank
        ' and tax entries use "GL".
        If jnalNo.fetch(My.Settings.UserID, m_UserS) = False Then Exit Sub
        Dim journalNo As String = jnalNo.JournalNo
        'Post item values to ledger
        Dim glTrn As New glTransactions
        'Post item  values
        For dtRow As Integer = 0 To dtPreview.Rows.Count - 1
            ' Rows with a zero or negative Value are skipped. For a row with Value 115.00 and Tax
            ' 15.00, this debits 15.00 to the input tax account, debits 100.00 to the expense
            ' account and credits 115.00 against the bank. Any post that returns False stops the
            ' method at that point.
            If (dtPreview.Rows(dtRow).Item("Value") > 0) Then
                If dtPreview.Rows(dtRow).Item("Tax") > 0 Then
                    If (glTrn.addLedgerPostGL(defaultInputTaxAccount, dtPreview.Rows(dtRow).Item("Tax"), "", "Debit", "BL" & journalNo, dtPreview.Rows(dtRow).Item("Reference"), My.Settings.UserID, m_UserS) = False) Then Exit Sub
                End If
                If (glTrn.addLedgerPostGL(dtPreview.Rows(dtRow).Item("AccountID"), dtPreview.Rows(dtRow).Item("Value") - dtPreview.Rows(dtRow).Item("Tax"), "", "Debit", "BL" & journalNo, dtPreview.Rows(dtRow).Item("Reference"), My.Settings.UserID, m_UserS) = False) Then Exit Sub
                If (glTrn.addJournalPostBank(dtPreview.Rows(dtRow).Item("AccountID"), "GL", "GL" & journalNo, dtPreview.Rows(dtRow).Item("Value"), 0.0, "Credit", My.Settings.CurrencyID, dtPreview.Rows(dtRow).Item("Reference"), bankAccountID, My.Settings.UserID, m_UserS) = False) Then Exit Sub

            End If
        Next
        'Post input tax.
        Dim dtTx As New DataTable
        ' The tax journal table takes only the schema of glTrn.dtTransactions.
        dtTx = glTrn.dtTransactions.Clone
        ' Rows for the tax journal are selected by tax code ID, among rows posted to the ledger.
        For dtRow As Integer = 0 To dtPreview.Rows.Count - 1
            ' Uses the same rows as the ledger loop, narrowed to those with a tax code; each one
            ' adds its Tax as a debit input entry (InputOutput 0) under the GL journal number.
            If (dtPreview.Rows(dtRow).Item("TaxCodeID") > 0) AndAlso (dtPreview.Rows(dtRow).Item("Value") > 0) Then
                Dim tRow As DataRow = dtTx.NewRow
                tRow("Tax") = dtPreview.Rows(dtRow).Item("Tax")
                tRow("TaxCodeID") = dtPreview.Rows(dtRow).Item("TaxCodeID")
                tRow("Reference") = "Expenses " + dtPreview.Rows(dtRow).Item("Reference")
                tRow("JournalNo") = "GL" & journalNo
                tRow("InputOutput") = 0
                tRow("DebitCredit") = "Debit"
                tRow("CurrencyID") = My.Settings.CurrencyID
                dtTx.Rows.Add(tRow)
            End If
        Next
        dtTx.AcceptChanges()
        ' When glTrn.dtTransactions has no rows, nothing is sent to the tax journal and the
        ' caption stays as it was.
        If glTrn.dtTransactions.Rows.Count = 0 Then Exit Sub
        glTrn.postToJournalTax(dtTx, My.Settings.UserID, m_UserS)
        ' Marks the batch as posted, which btnPost checks, and then refreshes the bank balance.
        txtCaptionText.Text = "Transaction Saved"
        ledgerBal()
    End Sub

    Private Sub btnSaveTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'save template
        If dtPreview.Rows.Count = 0 Then Exit Sub
        ' An unnamed template gets "Template-N", with N one more than the current item count; for
        ' example, three saved templates give "Template-4". A name already in dtTempIndex is
        ' refused.
        If cmbTemplate.Text = "" Then
            cmbTemplate.Text = "Template-" & (CType(cmbTemplate.Items.Count + 1, String))
        End If
        For i As Integer = 0 To dtTempIndex.Rows.Count - 1
            If dtTempIndex.Rows(i).Item("Template") = cmbTemplate.Text Then
                System.Windows.Forms.MessageBox.Show("Template name already used", "Save templates", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        Next
        ' The server issues the template's transaction number; getTrnID returns 0 after an error,
        ' so saving stops.
        Dim trnNo As Integer = getTrnID(2)
        If trnNo = 0 Then Exit Sub
        Try
            Dim jsrw As IcJgJ
            jsrw = Activator.GetObject(GetType(IcJgJ), locationURI)

            'save data.
            Dim newDataRow As New dtDSParameters
            ' The whole grid table is sent as a copy, together with the template name and number.
            newDataRow.GeneralPurpose = dtPreview.Copy
            newDataRow.strEntity = cmbTemplate.Text
            newDataRow.intEntity = trnNo
            jsrw.blTemplateInsert(newDataRow, My.Settings.UserID, m_UserS)
            ' lf is 0 while the index reloads, so selecting item 0 does not replace the grid that
            ' was just saved.
            lf = 0
            loadTemplateIndex()
            lf = 1
        Catch ex As Exception
            Dim errorMsg As String = Me.Title & " Unable to save template."
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' The argument 2 is passed by every template call on this page: GJTrnID, loadGJTemplateIndex,
    ''' loadGJTemplate and deleteTemplate.
    ''' </summary>
    Private Function getTrnID(ByVal Template As Integer) As Integer
        Try
            Dim jnrl As IcJgJ
            jnrl = Activator.GetObject(GetType(IcJgJ), locationURI)
            Return jnrl.GJTrnID(Template, My.Settings.UserID, m_UserS)

        Catch ex As Exception
            Dim errorMsg As String = Me.Title & " Unable to get transaction ID."
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Deletes the selected template on the server, then removes the same index from the combo and
    ''' from dtTempIndex so the two stay aligned; lf is 0 meanwhile, so the selection change caused
    ''' by RemoveAt loads nothing.
    ''' </summary>
    Private Sub btnDeleteTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cmbTemplate.SelectedIndex < 0 Then Exit Sub
        Dim Answer As String
        Answer = MsgBox("Delete Template?", MsgBoxStyle.OkCancel, Me.Title)
        If Answer = MsgBoxResult.Ok Then
            Try
                Dim jnrl As IcJgJ
                jnrl = Activator.GetObject(GetType(IcJgJ), locationURI)
                jnrl.deleteTemplate(2, dtTempIndex.Rows(cmbTemplate.SelectedIndex).Item("TransactionNo"), My.Settings.UserID, m_UserS)
                lf = 0
                Dim cindx As Integer = cmbTemplate.SelectedIndex
                cmbTemplate.Items.RemoveAt(cindx)
                dtTempIndex.Rows.RemoveAt(cindx)
                lf = 1
            Catch ex As Exception
                Dim errorMsg As String = Me.Title & " Unable to delete template."
                ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' With lf at 1 here, a non-empty list also loads its first template over the current grid
    ''' rows.
    ''' </summary>
    Private Sub btnRefreshTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        loadTemplateIndex()
    End Sub
    ''' <summary>
    ''' Replaces dtTempIndex with the server's list and rebuilds cmbTemplate from its Template
    ''' column in the same order.
    ''' </summary>
    Private Sub loadTemplateIndex()
        Try
            Dim ap As IcJgJ
            ap = Activator.GetObject(GetType(IcJgJ), locationURI)
            dtTempIndex.Clear()
            dtTempIndex = ap.loadGJTemplateIndex(2, My.Settings.UserID, m_UserS)
            cmbTemplate.Items.Clear()
            For i As Integer = 0 To dtTempIndex.Rows.Count - 1
                cmbTemplate.Items.Add(dtTempIndex.Rows(i).Item("Template"))
            Next
            If dtTempIndex.Rows.Count > 0 Then
                ' Selecting index 0 raises SelectionChanged. Unless lf is 0, that loads the first
                ' template and replaces the current grid rows.
                cmbTemplate.SelectedIndex = 0
            End If

        Catch ex As Exception
            Dim errorMsg As String = Me.Title & ",  Error - unable to load template  "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
    End Sub
    Private Sub cmbTemplate_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        ' lf is 0 while a template is being deleted or saved, so changing the selection does not reload
        ' a template into the grid.
        If lf = 0 Then Exit Sub
        loadTemplate()
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Replaces dtPreview with a copy of the saved table, recalculates each Tax from Value and
    ''' TaxRate the same way setRowTax does, hides TaxCodeID again and rebinds the grid. With no
    ''' selection, nothing happens.
    ''' </summary>
    Private Sub loadTemplate()
        Try
            If cmbTemplate.SelectedIndex < 0 Then Exit Sub

            Dim jsrw As IcJgJ
            jsrw = Activator.GetObject(GetType(IcJgJ), locationURI)
            ' The TransactionNo comes from dtTempIndex at the combo's index, which is why the two
            ' lists must stay aligned.
            dtPreview = jsrw.loadGJTemplate(2, dtTempIndex.Rows(cmbTemplate.SelectedIndex).Item("TransactionNo"), My.Settings.UserID, m_UserS).Copy
            For dtRow As Integer = 0 To dtPreview.Rows.Count - 1
                dtPreview.Rows(dtRow).Item("Tax") = Decimal.Round(((dtPreview.Rows(dtRow).Item("Value") * dtPreview.Rows(dtRow).Item("TaxRate")) / (100.0 + dtPreview.Rows(dtRow).Item("TaxRate"))), 4)
            Next
            dtPreview.Columns("TaxCodeID").ColumnMapping = MappingType.Hidden
            dtPreview.AcceptChanges()
            dgvPreview.DataSource = dtPreview
            setTextBinding()
            setCaptionText()
            ' Set after setCaptionText, so the caption reads "Template Loaded" rather than the
            ' total; this also lifts the "Transaction Saved" block in btnPost.
            txtCaptionText.Text = "Template Loaded"

        Catch ex As Exception
            Dim errorMsg As String = Me.Title & ",  Error - unable to load template   "
            ErrorMsgWrite.WriteMsg(errorMsg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the default method and tax-code selections when the page unloads, so that Page_Loaded
    ''' can restore them.
    ''' </summary>
    Private Sub Page_UnLoaded(sender As Object, e As EventArgs)
        saveIndexes()
    End Sub

    ''' <summary>
    ''' Writes each index as a string under the page's subkey, creating the subkey under Software
    ''' when it is missing. Each write has its own Try, so one failure does not stop the other, and
    ''' errors are ignored.
    ''' </summary>
    Private Sub saveIndexes()
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If Not (regKey Is Nothing) Then
                regKey.SetValue("method", cmbDefaultPayMethod.SelectedIndex.ToString)
                regKey.Close()
            Else
                Dim regKeyAppRoot As Microsoft.Win32.RegistryKey
                Dim regKeySoftware As Microsoft.Win32.RegistryKey
                regKeyAppRoot = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                regKeySoftware = regKeyAppRoot.CreateSubKey("Beltevex")

                regKey = regKeySoftware.CreateSubKey(Me.Name)
                regKey.SetValue("method", cmbDefaultPayMethod.SelectedIndex.ToString)
                regKey.Close()
                regKeySoftware.Close()
                regKeyAppRoot.Close()
            End If

        Catch
        End Try

        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If Not (regKey Is Nothing) Then
                regKey.SetValue("taxcode", cmbDefaultTaxCode.SelectedIndex.ToString)
                regKey.Close()
            Else

                Dim regKeyAppRoot As Microsoft.Win32.RegistryKey
                Dim regKeySoftware As Microsoft.Win32.RegistryKey
                regKeyAppRoot = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                regKeySoftware = regKeyAppRoot.CreateSubKey("Beltevex")

                regKey = regKeySoftware.CreateSubKey(Me.Name)
                regKey.SetValue("taxcode", cmbDefaultTaxCode.SelectedIndex.ToString)
                regKey.Close()
                regKeySoftware.Close()
                regKeyAppRoot.Close()
            End If

        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Marks each Backspace press as handled, so handlers later on the routed event's path do not
    ''' act on it.
    ''' </summary>
    Private Sub BackKey_KeyDown(sender As Object, e As Windows.Input.KeyEventArgs)
        If e.Key = Windows.Input.Key.Back Then e.Handled = True
    End Sub
End Class
