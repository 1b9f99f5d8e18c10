' Runs a WPF page for building a general journal transaction as a preview grid of debit and credit
' lines, then posting it or saving it as a reusable template. Page_Loaded builds the dtPreview
' schema, binds the grid to it, caches the account index and reloads any preview saved to XML.
' Ledger dialogs add rows through loadTable, edits go through ChangeDetails, and getBalances
' refreshes the caption totals after each change. Posting, templates and transaction IDs all go
' through remoting proxies at locationURI, passing UserID and m_UserS. The lf flag keeps the
' combo-box handlers idle while code, not the user, is changing selections.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports System.Windows.Navigation
Imports rem_gen
Imports SharedFunctions
Imports pmsPrintFunctions


Partial Public Class acc_generaljournal_entry_page
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/" + "SrvMgr"
    ''' <summary>
    ''' Write-only credential set by the caller before the page loads; it is passed with
    ''' My.Settings.UserID on each server call and to the customer and supplier dialogs.
    ''' </summary>
    Dim m_UserS As String
    WriteOnly Property UserS As String
        Set(value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' The one table behind the grid and behind posting, template saving, XML persistence and Excel
    ''' export; loadTemplate replaces it with a new instance, so hold no other reference to it.
    ''' </summary>
    Dim dtPreview As New DataTable("records")

    ''' <summary>
    ''' Re-entrancy flag: 0 makes cmbDebitCredit_SelectionChanged and cmbTemplate_SelectionChanged
    ''' return at once, so selections changed by code do not rewrite rows or reload templates; it
    ''' stays 0 until Page_Loaded finishes.
    ''' </summary>
    Dim lf As Integer = 0


    ''' <summary>
    ''' Row cursor for printing, carried between PrintPage calls so each page resumes at the first
    ''' row not yet printed.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Page counter for the printed footer; it is reset together with lp before each print job.
    ''' </summary>
    Dim pc As Integer
    ''' <summary>
    ''' The order matters: columns must exist before the grid binds to dtPreview, and readData needs
    ''' both the schema and the bound grid before setTextPosition can read the selected row.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            statBarSettings()
            tableSchema()

            setdgvPreview_Style()
            loadAccountIndex()
            txtCaptionText.Text = "New transaction preview     Currency: " & My.Settings.CurrencySymbol
            readData()

            ' Set last so combo-box events raised while loading do nothing.
            lf = 1
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to load ", ex.Message, True)
        End Try

    End Sub
#Region "Standard Toolbar Control"
    Private Sub statBarSettings()
        Try


        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & "  Error - unable to apply settngs  ", ex.Message, True)

        End Try
    End Sub


    ''' <summary>
    ''' Template index from the server, one row per entry in cmbTemplate and in the same order, so a
    ''' combo index doubles as a row index here.
    ''' </summary>
    Dim dtTempIndex As New DataTable
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim f As New frmAdmin
        If f.ShowDialog = Windows.Forms.DialogResult.OK Then

        End If
        f.Dispose()
    End Sub


    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Returns to the previous page if there is one, otherwise navigates to the home page;
            ' btnOK_Click uses the same logic.
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim mNService As NavigationService = NavigationService.GetNavigationService(Me)
                mNService.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try

    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As Object, ByVal e As EventArgs)
        getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim f As New frmAbout
        f.Show()
    End Sub
#End Region
#Region "Help"
    Private Sub btnHelp_Click(sender As Object, e As Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    Private Sub getHelpFile()
        Try
            Dim mNService As NavigationService = NavigationService.GetNavigationService(Me)
            ' Opens the manual URL from settings as an absolute URI in this page's navigation
            ' service.
            mNService.Navigate(New System.Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch exp As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to load help file url ", exp.Message, True)
        End Try
    End Sub
#End Region

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim mNService As NavigationService = NavigationService.GetNavigationService(Me)
                mNService.Navigate(New System.Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to close ", ex.Message, True)

        End Try
    End Sub

    ''' <summary>
    ''' Account index cached for the page's lifetime and handed as a copy to the general ledger
    ''' picker.
    ''' </summary>
    Dim dtIndex As New DataTable
    Private Sub loadAccountIndex()
        Try
            ' Fetches only when the cache is empty, so a failed or empty fetch is retried the next
            ' time this is called.
            If dtIndex.Rows.Count = 0 Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                Dim trn As IglAccountsform = CType(Activator.GetObject(GetType(IglAccountsform), locationURI), IglAccountsform)
                ' Copy detaches the cached table from the object returned by the proxy.
                dtIndex = trn.loadAccountIndex1(0, My.Settings.UserID, m_UserS).Copy
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " ,  Error - unable to read index", ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Dr and Cr are strings, not decimals, so a side that does not apply can hold "" while the
    ''' other holds the amount text; getBalances and verifyBalance convert them when they add them
    ''' up.
    ''' </summary>
    Private Sub tableSchema()
        dtPreview.Columns.Add("AccountID", GetType(Integer))

        dtPreview.Columns.Add("AccountName", GetType(String))
        dtPreview.Columns.Add("JournalNo", GetType(String))
        dtPreview.Columns.Add("Dr", GetType(String))
        dtPreview.Columns.Add("Cr", GetType(String))
        dtPreview.Columns.Add("Reference", GetType(String))
        dtPreview.Columns.Add("ConversionRate", GetType(Decimal))
        dtPreview.Columns.Add("Ledger", GetType(String))
        dtPreview.Columns.Add("DebitCredit", GetType(String))
    End Sub


    ''' <summary>
    ''' AutoGenerateColumns is off, so only the eight columns added here appear, whatever table is
    ''' bound later; DebitCredit and Ledger are bound but hidden, and only Reference can be edited
    ''' in the grid.
    ''' </summary>
    Private Sub setdgvPreview_Style()
        With dgvPreview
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

            .ReadOnly = False
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue

            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black

            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            Dim colAccountID As New DataGridViewTextBoxColumn
            colAccountID.DataPropertyName = "AccountID"
            colAccountID.Name = "AccountID"
            colAccountID.HeaderText = "AccountID"
            colAccountID.FillWeight = 75

            colAccountID.ReadOnly = True
            .Columns.Add(colAccountID)
            Dim colAccount As New DataGridViewTextBoxColumn
            colAccount.DataPropertyName = "AccountName"
            colAccount.Name = "AccountName"
            colAccount.HeaderText = "AccountName"
            colAccount.FillWeight = 85
            colAccount.ReadOnly = True
            .Columns.Add(colAccount)
            Dim colJournalNo As New DataGridViewTextBoxColumn
            colJournalNo.DataPropertyName = "JournalNo"
            colJournalNo.Name = "JournalNo"
            colJournalNo.HeaderText = "JournalNo"
            colJournalNo.FillWeight = 95
            colJournalNo.ReadOnly = True
            .Columns.Add(colJournalNo)

            Dim colDrTotal As New DataGridViewTextBoxColumn
            colDrTotal.DataPropertyName = "Dr"
            colDrTotal.Name = "Dr"
            colDrTotal.HeaderText = "Dr"
            colDrTotal.FillWeight = 90
            colDrTotal.ReadOnly = True
            .Columns.Add(colDrTotal)
            Dim colCrTotal As New DataGridViewTextBoxColumn
            colCrTotal.DataPropertyName = "Cr"
            colCrTotal.Name = "Cr"
            colCrTotal.HeaderText = "Cr"
            colCrTotal.FillWeight = 90
            colCrTotal.ReadOnly = True
            .Columns.Add(colCrTotal)


            Dim colReference As New DataGridViewTextBoxColumn
            colReference.DataPropertyName = "Reference"
            colReference.Name = "Reference"
            colReference.HeaderText = "Reference"
            colReference.FillWeight = 150
            colReference.ReadOnly = False


            .Columns.Add(colReference)

            Dim colDebitCredit As New DataGridViewTextBoxColumn
            colDebitCredit.DataPropertyName = "DebitCredit"
            colDebitCredit.Name = "DebitCredit"
            colDebitCredit.Visible = False
            .Columns.Add(colDebitCredit)
            Dim colLedger As New DataGridViewTextBoxColumn
            colLedger.DataPropertyName = "Ledger"
            colLedger.Name = "Ledger"
            colLedger.Visible = False
            .Columns.Add(colLedger)


        End With
        ' Binding comes after the columns exist so each DataPropertyName maps onto a dtPreview
        ' column.
        dgvPreview.DataSource = dtPreview
    End Sub

    ''' <summary>
    ''' Restores the preview that saveData wrote when the page last unloaded; the file is named
    ''' after the page's Name in the application directory, and if it is missing the grid stays
    ''' empty.
    ''' </summary>
    Private Sub readData()
        Try
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\" & Name & ".xml") Then

                dtPreview.ReadXml(My.Application.Info.DirectoryPath & "\" & Name & ".xml")
                setTextPosition()
            End If

        Catch exp As Exception
            ErrorMsgWrite.WriteMsg(Title & ", Error  - unable to read saved preview file", exp.Message, True)
        End Try

    End Sub

#Region "Print"
    Private Sub btnPrintDatatable_Click(sender As Object, e As EventArgs)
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
    ''' Lets the user pick a printer in a landscape PrintDocument; lp and pc are reset only once the
    ''' dialog is confirmed, and Print then raises dgvPreview_Print once per page.
    ''' </summary>
    Private Sub setdgvPreview_Print()

        Dim printDoc As New System.Drawing.Printing.PrintDocument
        printDoc.DefaultPageSettings.Landscape = True
        printDoc.DocumentName = Title
        ' Add event handler which will start printing a page
        AddHandler printDoc.PrintPage, AddressOf dgvPreview_Print

        Dim printDlg As New Windows.Forms.PrintDialog
        printDlg.Document = printDoc
        Dim mDiaRes As Windows.Forms.DialogResult = printDlg.ShowDialog
        If mDiaRes = Windows.Forms.DialogResult.OK Then
            lp = 0: pc = 0
            printDoc.Print()
        End If

    End Sub
    ''' <summary>
    ''' Draws one page: a heading block, the headers of the visible columns in equal widths, then as
    ''' many grid rows as fit from lp onward, and a footer; it sets HasMorePages while rows remain.
    ''' </summary>
    Private Sub dgvPreview_Print(sender As Object, e As PrintPageEventArgs)
        Try


            Dim font As New Font("Times New Roman", 14, FontStyle.Bold)


            Dim rowfont As New Font("Arial", 10)
            Dim fontSmall As New Font("Arial", 7)
            Dim fontheight As Single = fontSmall.GetHeight(e.Graphics)
            Dim rowheight As Single = rowfont.GetHeight(e.Graphics)
            Dim startX As Single = e.MarginBounds.Left
            Dim startY As Single = e.MarginBounds.Top

            e.Graphics.DrawString(My.Settings.AccountName, font, Brushes.Black, startX, startY)
            ' Each gap between heading lines is a row-font height; the caption is drawn in the
            ' small font, with the totals or status text.
            startY += rowheight
            startY += rowheight
            e.Graphics.DrawString(Me.Title, rowfont, Brushes.Black, startX, startY)


            startY += rowheight
            startY += fontheight
            e.Graphics.DrawString(txtCaptionText.Text, fontSmall, Brushes.Black, startX, startY)
            startY += rowheight

            Dim refStartPoint As New Point(e.MarginBounds.Left, startY)
            Dim refEndPoint As New Point(e.MarginBounds.Right, startY)
            ' Draw the line
            e.Graphics.DrawLine(Pens.Black, refStartPoint, refEndPoint)
            startY += fontheight
            Dim c As Integer
            Dim colCount As Integer = 0
            ' Counts only visible columns, so the hidden DebitCredit and Ledger columns get no
            ' width; with the six visible columns and a 900-unit margin width each column is 150
            ' wide.
            For c = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(c).Visible = True Then
                    colCount += 1
                End If
            Next
            Dim headerWidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            headerWidth = CInt(headerWidth / colCount)

            Dim format As New StringFormat
            format.Trimming = StringTrimming.EllipsisCharacter
            For c = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(c).Visible = True Then
                    Dim rectHeader As New RectangleF(startX, startY, headerWidth, fontheight)
                    e.Graphics.DrawString(dgvPreview.Columns(c).HeaderText.ToString, fontSmall, Brushes.Black, rectHeader, format)
                    startX += headerWidth
                End If
            Next c

            startY += rowheight
            startX = e.MarginBounds.Left
            Dim drawnrows As Integer


            ' Rows per page is the space left above the footer zone divided by a row pitch of two
            ' small-font heights, e.g. (750 - 25 - 200) / 22 = 23.86, which CInt rounds to 24.
            drawnrows = CInt((e.MarginBounds.Bottom - 25 - startY) / (fontheight + fontheight))

            Dim r As Integer = 0

            Do Until r > drawnrows - 1

                ' Print each row
                If lp = dgvPreview.Rows.Count Then
                    Exit Do
                End If
                For c = 0 To dgvPreview.Columns.Count - 1
                    If dgvPreview.Columns(c).Visible = True Then
                        Dim rect As New RectangleF(startX, startY, headerWidth, fontheight)
                        If c < dgvPreview.Columns.Count - 1 Then
                            format.Trimming = StringTrimming.EllipsisCharacter
                        Else

                            format.Trimming = StringTrimming.None
                        End If
                        ' Cells typed as DateTime with a value are reparsed and printed as a short
                        ' date; all others print their formatted value as shown in the grid.
                        If dgvPreview.Rows(lp).Cells(c).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvPreview.Rows(lp).Cells(c).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgvPreview.Rows(lp).Cells(c).FormattedValue.ToString).ToShortDateString, fontSmall, Brushes.Black, rect, format)
                        Else
                            e.Graphics.DrawString(dgvPreview.Rows(lp).Cells(c).FormattedValue.ToString, fontSmall, Brushes.Black, rect, format)
                        End If
                        startX += rect.Width


                    End If
                Next c
                startY += fontheight
                startY += fontheight
                startX = e.MarginBounds.Left
                r += 1
                ' lp moves forward per printed row and is not reset here, which is what lets the
                ' next PrintPage call continue where this one stopped.
                lp += 1
            Loop


            ' More pages are requested only while unprinted rows remain; the footer is still drawn
            ' on every page.
            If lp < dgvPreview.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' this draws the line just above the footer-text.
            Dim footerStartPoint As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim footerEndPoint As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)

            ' Draw the line
            e.Graphics.DrawLine(Pens.Black, footerStartPoint, footerEndPoint)


            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, fontSmall, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, fontSmall, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' The fonts and format are created per page, so they are disposed per page.
            font.Dispose()
            rowfont.Dispose()
            fontSmall.Dispose()
            format.Dispose()

        Catch exp As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to print transactions  ", exp.Message, True)
        End Try

    End Sub
#End Region
    Private Sub btnExcelDatatable_Click(sender As Object, e As EventArgs)
        stdexcel()
    End Sub
    ''' <summary>
    ''' Exports whatever table the grid is bound to, which after loadTemplate is the template copy
    ''' rather than the table built by tableSchema.
    ''' </summary>
    Private Sub stdexcel()
        Dim f As New pmsPrintFunctions.ExcelPrintData
        f.CopyToExcel(CType(dgvPreview.DataSource, DataTable), "")
    End Sub


    ''' <summary>
    ''' Adds one account line at the top of the preview; AccountID 0 means the ledger dialog was
    ''' cancelled or not confirmed, so nothing is added.
    ''' </summary>
    Private Sub loadTable(ByVal AccountID As Integer, ByVal AccountName As String, ByVal DrCr As String, ByVal ledgerAccount As String, ByVal converRate As Decimal)

        If AccountID = 0 Then
            Return
        End If
        Dim ptv As DataRow = dtPreview.NewRow

        ptv.Item("AccountID") = AccountID
        ptv.Item("AccountName") = AccountName

        ptv.Item("Reference") = ""
        ' The rate is rounded to four places, e.g. 1.234567 becomes 1.2346; posting later
        ' multiplies the customer or supplier amount by it.
        ptv.Item("ConversionRate") = Decimal.Round(converRate, 4)
        ptv.Item("DebitCredit") = DrCr


        ' The chosen side starts at "0" and the other side is blank, so a new line adds nothing to
        ' the totals until an amount is entered; if DrCr is neither value, both stay DBNull.
        If DrCr = "Debit" Then
            ptv.Item("Dr") = "0"
            ptv.Item("Cr") = ""
        ElseIf DrCr = "Credit" Then
            ptv.Item("Dr") = ""
            ptv.Item("Cr") = "0"
        End If

        ' Maps the ledger choice to the short code that posting switches on and to a placeholder
        ' journal number that posting overwrites.
        If ledgerAccount = "Purchase" Then
            ptv.Item("Ledger") = "pl"
            ptv.Item("JournalNo") = "PL-Preview"

        ElseIf ledgerAccount = "Sales" Then
            ptv.Item("Ledger") = "sl"
            ptv.Item("JournalNo") = "SL-Preview"

        ElseIf ledgerAccount = "GL" Then
            ptv.Item("Ledger") = "gl"
            ptv.Item("JournalNo") = "GL-Preview"

        ElseIf ledgerAccount = "BL" Then
            ptv.Item("Ledger") = "bl"
            ptv.Item("JournalNo") = "BL-Preview"

        End If

        ' Inserting at index 0 and moving the current cell there makes the new line the selected
        ' row, which setTextPosition then loads into the editors.
        dtPreview.Rows.InsertAt(ptv, 0)
        dgvPreview.CurrentCell = dgvPreview.Rows(0).Cells(0)

        getBalances()
    End Sub

    ''' <summary>
    ''' Copies the selected row into the edit controls: the amount from whichever side DebitCredit
    ''' names, the debit/credit combo and the row position, e.g. the third of five rows shows "Row 3
    ''' of 5".
    ''' </summary>
    Private Sub setTextPosition()

        ' lf is 0 while cmbDebitCredit.Text is set, so its SelectionChanged handler does not treat
        ' this as a user change and rewrite the row.
        lf = 0
        ' With no selected row there is nothing to show; lf is set back to 1 before returning so
        ' the handlers work again.
        If dgvPreview.SelectedRows.Count = 0 Then
            lf = 1
            Return
        End If

        If dgvPreview.SelectedRows(0).Cells("DebitCredit").Value = "Debit" Then
            txtPreviewAmount.Text = CStr(dgvPreview.SelectedRows(0).Cells("Dr").Value)

        ElseIf dgvPreview.SelectedRows(0).Cells("DebitCredit").Value = "Credit" Then
            txtPreviewAmount.Text = CStr(dgvPreview.SelectedRows(0).Cells("Cr").Value)

        End If
            cmbDebitCredit.Text = dgvPreview.SelectedRows(0).Cells("DebitCredit").Value
            Dim rowIndex As Integer = -1
            If dgvPreview.SelectedRows.Count > 0 Then
                rowIndex = dgvPreview.SelectedRows(0).Index
            End If
        lblRowPreview.Text = "Row " & (rowIndex + 1).ToString & " of " & dgvPreview.Rows.Count.ToString
            txtCurrentRow.Text = (rowIndex + 1).ToString

            lf = 1
        txtPreviewAmount.Focus()
    End Sub

    ''' <summary>
    ''' Moves the selection down one row and reloads the editors; nothing happens on the last row.
    ''' </summary>
    Private Sub btnNext_Click(sender As Object, e As EventArgs)
        If dgvPreview.SelectedRows.Count > 0 AndAlso dgvPreview.SelectedRows(0).Index < dgvPreview.Rows.Count - 1 Then
            dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex + 1).Cells(0)
            setTextPosition()
        End If
    End Sub

    ''' <summary>
    ''' Moves the selection up one row; nothing happens on the first row.
    ''' </summary>
    Private Sub btnPrevious_Click(sender As Object, e As EventArgs)
        If dgvPreview.SelectedRows.Count > 0 AndAlso dgvPreview.SelectedRows(0).Index > 0 Then
            dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex - 1).Cells(0)
            setTextPosition()
        End If
    End Sub

    ''' <summary>
    ''' Jumps to a 1-based row number typed in txtCurrentRow, e.g. "4" scrolls to and selects grid
    ''' index 3; numbers above the row count are ignored.
    ''' </summary>
    Private Sub btnFind_Click(sender As Object, e As EventArgs)
        If WholeNumber.valid(txtCurrentRow.Text) Then
            Dim currow As Integer = CInt(txtCurrentRow.Text)
            If currow <= dgvPreview.Rows.Count Then
                dgvPreview.FirstDisplayedScrollingRowIndex = currow - 1
                dgvPreview.CurrentCell = dgvPreview.Rows(currow - 1).Cells(0)
                setTextPosition()
            End If
        End If
    End Sub

    Private Sub btnRemove_Click(sender As Object, e As EventArgs)
        If dgvPreview.SelectedRows.Count = 0 Then
            Return
        End If
        ' Removing through the grid deletes the bound DataRow; AcceptChanges then drops it from
        ' dtPreview so later loops over Rows do not meet a row in the Deleted state.
        dgvPreview.Rows.RemoveAt(dgvPreview.SelectedRows(0).Index)
        dtPreview.AcceptChanges()
        setTextPosition()
    End Sub
    ''' <summary>
    ''' Empties the preview and the amount box; the caption reads "Status" until getBalances next
    ''' rewrites it.
    ''' </summary>
    Private Sub clear()
        dtPreview.Clear()
        txtCaptionText.Text = "Status"
        txtPreviewAmount.Text = ""
    End Sub
    ''' <summary>
    ''' Totals the grid by each row's DebitCredit, adding only the matching side, e.g. Debit rows of
    ''' 100 and 50 and a Credit row of 150 show 150.00 against 150.00; the result goes only into the
    ''' caption.
    ''' </summary>
    Private Sub getBalances()
        Dim Dr As Decimal = 0.0
        Dim Cr As Decimal = 0.0
        Dim i As Integer

        For i = 0 To dgvPreview.Rows.Count - 1 Step 1

            If dgvPreview.Rows(i).Cells("DebitCredit").Value = "Debit" Then
                Dr = dgvPreview.Rows(i).Cells("Dr").Value + Dr

            ElseIf dgvPreview.Rows(i).Cells("DebitCredit").Value = "Credit" Then
                Cr = dgvPreview.Rows(i).Cells("Cr").Value + Cr

            End If

        Next

        txtCaptionText.Text = "New Transaction: Debit Balances: " & My.Settings.CurrencySymbol & " " & Dr.ToString("N2") & "   Credit Balances: " & My.Settings.CurrencySymbol & " " & Cr.ToString("N2")
    End Sub

    ''' <summary>
    ''' Applies txtPreviewAmount to the selected row on the side given by dbcr and blanks the other
    ''' side, so each row carries one amount; callers make sure a row is selected.
    ''' </summary>
    Private Sub ChangeDetails(ByVal dbcr As String)
        ' The amount text must pass verifyDecimal before it is written, since it is stored as a
        ' string and converted later when totals are added up.
        If Not verifyDecimal.valid(txtPreviewAmount.Text) Then
            Windows.Forms.MessageBox.Show("Value must be entered in a ##.00 format", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        If dbcr = "Debit" Then
            dgvPreview.SelectedRows(0).Cells("Dr").Value = txtPreviewAmount.Text
            dgvPreview.SelectedRows(0).Cells("Cr").Value = ""
        ElseIf dbcr = "Credit" Then
            dgvPreview.SelectedRows(0).Cells("Cr").Value = txtPreviewAmount.Text
            dgvPreview.SelectedRows(0).Cells("Dr").Value = ""

        End If
        dgvPreview.SelectedRows(0).Cells("DebitCredit").Value = dbcr
        ' Commits the edit so the values reach dtPreview before getBalances reads them.
        dgvPreview.CommitEdit(DataGridViewDataErrorContexts.Commit)
        getBalances()


    End Sub


    Private Sub cmbLedger_SelectionChanged(sender As Object, e As Windows.RoutedEventArgs)
        ' Marks the event handled so it does not bubble up to ancestor handlers; the ledger choice
        ' is only read when a ledger account is picked.
        e.Handled = True
    End Sub
    ''' <summary>
    ''' A user change of debit/credit moves the current amount text onto the new side of the
    ''' selected row; choosing the type the row already has does nothing.
    ''' </summary>
    Private Sub cmbDebitCredit_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If lf = 0 Then
            Return
        End If
        ' Reads the label of the newly selected combo item, e.g. "Credit", and compares it with
        ' the row's stored DebitCredit.
        Dim cboItem As ComboBoxItem = CType(e.AddedItems(0), ComboBoxItem)
        Dim selectedType As String = cboItem.Content.ToString
        If dgvPreview.SelectedRows.Count = 0 Then
            Return
        End If

        If dgvPreview.SelectedRows(0).Cells("DebitCredit").Value = selectedType Then
        Else
            ChangeDetails(selectedType)
        End If
        e.Handled = True
    End Sub

#Region "ledgers"


    Private Sub txtPreviewAmount_KeyDown(sender As Object, e As Windows.Input.KeyEventArgs)
        ' Escape or Return applies the typed amount to the selected row, keeping the type it
        ' already has.
        If e.Key = Windows.Input.Key.Escape Or e.Key = Windows.Input.Key.Escape Or e.Key = Windows.Input.Key.Return Then
            If dgvPreview.SelectedRows.Count = 0 Then
                Return
            End If

            ChangeDetails(dgvPreview.SelectedRows(0).Cells("DebitCredit").Value)
            txtPreviewAmount.Focus()


        End If
    End Sub


    ''' <summary>
    ''' Does the same as pressing Return in the amount box.
    ''' </summary>
    Private Sub btnGo_Click(sender As Object, e As EventArgs)
        Try
            If dgvPreview.SelectedRows.Count = 0 Then
                Return
            End If
            ChangeDetails(dgvPreview.SelectedRows(0).Cells("DebitCredit").Value)
            txtPreviewAmount.Focus()
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to close ", ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' cmbLedger index 0 opens the general ledger picker with a copy of the cached index, 1 a
    ''' customer account picker and 2 a supplier account picker; only the customer and supplier
    ''' pickers supply a conversion rate, the general ledger keeps 1.
    ''' </summary>
    Private Sub btnGetLedgerAccount_Click(sender As Object, e As EventArgs)

        Dim ledgerAccount As String = ""
        Dim accID As Integer = 0
        Dim accName As String = ""

        Dim conversRate As Decimal = 1.0
        If cmbLedger.SelectedIndex = 0 Then
            Using f As New frmGeneralLedgerIndex
            f.UserID = My.Settings.UserID
            f.dtGLIndex = dtIndex.Copy

            f.ShowDialog()
            If f.DialogResult = Windows.Forms.DialogResult.OK Then
                ' A dialog can return OK with its cancel flag set; that also leaves without adding
                ' a line.
                If f.cancel = True Then
                    Return
                End If
                accID = f.AccountID
                accName = f.AccountName
                ledgerAccount = "GL"
            End If
            End Using


        ElseIf cmbLedger.SelectedIndex = 1 Then

            Using f As New frmSelectCustGLAccountDialog
            f.UserID = My.Settings.UserID
            f.UserS = m_UserS
            f.ShowDialog()
            If f.DialogResult = Windows.Forms.DialogResult.OK Then
                If f.cancel = True Then
                    Return
                End If
                accID = f.AccountID
                conversRate = f.ConversionRate
                accName = f.AccountName


                ledgerAccount = "Sales"

            End If
            End Using


        ElseIf cmbLedger.SelectedIndex = 2 Then

            Using f As New frmSelectSuppGLAccountDialog
            f.UserID = My.Settings.UserID
            f.UserS = m_UserS
            f.ShowDialog()
            If f.DialogResult = Windows.Forms.DialogResult.OK Then
                If f.cancel = True Then
                    Return
                End If
                accID = f.AccountID
                accName = f.AccountName
                conversRate = f.ConversionRate
                ledgerAccount = "Purchase"
            End If
            End Using

        End If

        ' The new line takes whatever debit/credit type is shown in cmbDebitCredit; if no picker
        ' was confirmed, accID is still 0 and loadTable ignores the call.
        loadTable(accID, accName, cmbDebitCredit.Text, ledgerAccount, conversRate)
        setTextPosition()
    End Sub


#End Region

    ''' <summary>
    ''' Posts the preview as one journal: confirm, check the balance, resolve control accounts, get
    ''' a journal number and transaction ID, post each line, then send the whole table to the
    ''' general journal.
    ''' </summary>
    Private Sub btnSaveTrans_Click(sender As Object, e As EventArgs)
        ' The caption reads "Transaction posted" only after a posting succeeds, so this stops the
        ' same preview being posted twice.
        If txtCaptionText.Text = "Transaction posted" Then
            Return
        End If
        If dtPreview.Rows.Count = 0 Then
            Return
        End If

        Dim yn As String
        yn = MsgBox("Post Journal Details.", MsgBoxStyle.OkCancel, Title)
        If yn = MsgBoxResult.Ok Then
            If Not verifyBalance() Then
                Return
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim debtorsacc As Integer
            Dim creditorsacc As Integer
            ' The debtors and creditors control accounts are looked up only when a customer or
            ' supplier line is present, because only those lines also post to a control account.
            If hasDebitorsTransaction() Then
                Dim gld As New glDefault
                If Not gld.verifyDebtors(My.Settings.UserID, m_UserS) Then
                    Return
                End If
                debtorsacc = gld.AccountID
            End If
            If hasCreditorsTransaction() Then
                Dim gld As New glDefault
                If Not gld.verifyCreditors(My.Settings.UserID, m_UserS) Then
                    Return
                End If
                creditorsacc = gld.AccountID
            End If

            Dim x As New glTransactions
            Dim i As Integer
            Dim AccountID As Integer
            Dim Reference As String
            Dim Balance As Decimal
            Dim DrCr As String
            x.dtTransactions.Clear()



            Dim m As New getJournalNo
            If Not m.fetch(My.Settings.UserID, m_UserS) Then
                Return
            End If
            Dim tid As Integer

            ' Template argument 0 asks for a posting transaction ID; 0 returned means the request
            ' failed and nothing is posted.
            tid = getTrnID(0)
            If tid = 0 Then
                Return
            End If

            Dim jNo As String = m.JournalNo
            DrCr = ""
            For i = 0 To dtPreview.Rows.Count - 1 Step 1
                ' Every row must be a Debit or a Credit; a row that is neither stops posting at
                ' that row with a message.
                If dtPreview.Rows(i).Item("DebitCredit") = "Debit" Then
                    Balance = CDec(dtPreview.Rows(i).Item("Dr"))
                    DrCr = "Debit"

                ElseIf dtPreview.Rows(i).Item("DebitCredit") = "Credit" Then
                    Balance = CDec(dtPreview.Rows(i).Item("Cr"))
                    DrCr = "Credit"
                Else
                    MsgBox("Transaction data incomplete", MsgBoxStyle.OkOnly, Title)
                    Return
                End If
                AccountID = dtPreview.Rows(i).Item("AccountID")
                Reference = dtPreview.Rows(i).Item("Reference")

                If dtPreview.Rows(i).Item("Ledger") = "pl" Then
                    ' Supplier lines post the amount times the conversion rate to the supplier
                    ' ledger and the unconverted amount to the creditors control account, e.g. 100
                    ' at rate 0.5 posts 50 and 100.
                    If Not x.addLedgerPostPL(AccountID, Balance * dtPreview.Rows(i).Item("ConversionRate"), Reference, DrCr, "GJ" & jNo, My.Settings.UserID, m_UserS) Then
                        Return
                    End If

                    If Not x.addLedgerPostGL(creditorsacc, Balance, "", DrCr, "GJ" & jNo, Reference, My.Settings.UserID, m_UserS) Then
                        Return
                    End If

                ElseIf dtPreview.Rows(i).Item("Ledger") = "gl" Then

                    ' General ledger lines post once, straight to their own account.
                    If Not x.addLedgerPostGL(AccountID, Balance, "", DrCr, "GJ" & jNo, Reference, My.Settings.UserID, m_UserS) Then
                        Return
                    End If

                ElseIf dtPreview.Rows(i).Item("Ledger") = "sl" Then

                    ' Customer lines mirror supplier lines, posting the converted amount to the
                    ' customer ledger and the unconverted amount to the debtors control account.
                    If Not x.addLedgerPostSL(AccountID, Balance * dtPreview.Rows(i).Item("ConversionRate"), Reference, DrCr, "GJ" & jNo, My.Settings.UserID, m_UserS) Then
                        Return
                    End If


                    If Not x.addLedgerPostGL(debtorsacc, Balance, "", DrCr, "GJ" & jNo, Reference, My.Settings.UserID, m_UserS) Then
                        Return
                    End If

                End If

                ' Replaces the preview journal number with the ledger code and the fetched number,
                ' e.g. "sl" and the journal number; rows whose ledger matches no branch above
                ' still get this new number.
                dtPreview.Rows(i).Item("JournalNo") = dtPreview.Rows(i).Item("Ledger") + jNo
            Next

            dtPreview.AcceptChanges()
            Dim dt As New DataTable
            ' A detached copy goes to the server, so its changes do not touch the grid's table.
            dt = dtPreview.Copy
            If Not x.postToGeneralJournal(tid, dt, "", txtDescription.Text, My.Settings.UserID, m_UserS) Then
                Return
            End If
            txtCaptionText.Text = "Transaction posted"
        End If
    End Sub
    ''' <summary>
    ''' True as soon as any customer line (ledger "sl") is found; an empty preview gives False.
    ''' </summary>
    Private Function hasDebitorsTransaction() As Boolean

        For i = 0 To dtPreview.Rows.Count - 1 Step 1
            If dtPreview.Rows(i).Item("Ledger") = "sl" Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' True as soon as any supplier line (ledger "pl") is found; an empty preview gives False.
    ''' </summary>
    Private Function hasCreditorsTransaction() As Boolean

        For i = 0 To dtPreview.Rows.Count - 1 Step 1
            If dtPreview.Rows(i).Item("Ledger") = "pl" Then
                Return True
            End If
        Next
        Return False
    End Function

#Region "Templates"


    ''' <summary>
    ''' Saves the preview as a named template on the server; it needs at least one line and the same
    ''' balance check as posting.
    ''' </summary>
    Private Sub btnSaveTemplate_Click(sender As Object, e As EventArgs)
        If dtPreview.Rows.Count = 0 Then
            Return
        End If
        If Not verifyBalance() Then
            Return
        End If

        ' A blank or placeholder name becomes "Template-" plus one more than the combo's item
        ' count, e.g. three saved templates give "Template-4".
        If cmbTemplate.Text = "< enter template name and save >" Or cmbTemplate.Text = "" Then
            cmbTemplate.Text = "Template-" & (cmbTemplate.Items.Count + 1).ToString
        End If

        ' Names are matched exactly against the cached index; a match stops the save before a
        ' transaction ID is taken.
        For i = 0 To dtTempIndex.Rows.Count - 1 Step 1
            If dtTempIndex.Rows(i).Item("Template") = cmbTemplate.Text Then
                Windows.Forms.MessageBox.Show("Template name already used", "Save templates", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return

            End If
        Next
        Dim tID As Integer
        ' Template argument 1 asks for a template transaction ID, unlike the 0 used for posting.
        tID = getTrnID(1)
        If tID = 0 Then
            Return
        End If
        ' Committing first leaves no pending row states in the table passed to gjTemplateInsert.
        dtPreview.AcceptChanges()
        Try
            Dim trn As IcJgJ = CType(Activator.GetObject(GetType(IcJgJ), locationURI), IcJgJ)
            trn.gjTemplateInsert(dtPreview, cmbTemplate.Text, tID, My.Settings.UserID, m_UserS)
            ' Reloading the index adds the new name to the combo; lf is 1 here, so its selection
            ' change also loads the first template into the grid.
            loadTemplateIndex()
        Catch exp As Exception
            ErrorMsgWrite.WriteMsg(Title & " Unable to save template.", exp.Message, True)
        End Try
    End Sub
    Private Sub btnDeleteTemplate_Click(sender As Object, e As EventArgs)
        If cmbTemplate.SelectedIndex < 0 Then
            Return
        End If
        Dim yn As String
        yn = MsgBox("Delete Template?", MsgBoxStyle.OkCancel, Title)
        If yn = MsgBoxResult.Ok Then
            Try
                Dim trn As IcJgJ = CType(Activator.GetObject(GetType(IcJgJ), locationURI), IcJgJ)
                ' Deletes by the TransactionNo in the index row at the combo's selected index,
                ' which relies on the two being kept in the same order.
                trn.deleteTemplate(1, dtTempIndex.Rows(cmbTemplate.SelectedIndex).Item("TransactionNo"), My.Settings.UserID, m_UserS)
                ' lf is 0 while the item is removed so the selection change that causes does not
                ' load a template into the grid.
                lf = 0

                Dim x As Integer = cmbTemplate.SelectedIndex
                cmbTemplate.Items.RemoveAt(x)
                dtTempIndex.Rows.RemoveAt(x)
                lf = 1
            Catch exp As Exception
                ErrorMsgWrite.WriteMsg(Title & " Unable to delete template.", exp.Message, True)
            End Try

        End If
    End Sub
    Private Sub btnRefreshTemplate_Click(sender As Object, e As EventArgs)
        loadTemplateIndex()
    End Sub
    ''' <summary>
    ''' Rebuilds the combo from a fresh index, adding names in row order so combo indexes match
    ''' index rows; selecting the first entry then triggers loadTemplate when lf is 1.
    ''' </summary>
    Private Sub loadTemplateIndex()

        Try
            Dim trn As IcJgJ = CType(Activator.GetObject(GetType(IcJgJ), locationURI), IcJgJ)
            dtTempIndex.Clear()
            dtTempIndex = trn.loadGJTemplateIndex(1, My.Settings.UserID, m_UserS)

            cmbTemplate.Items.Clear()

            For i = 0 To dtTempIndex.Rows.Count - 1
                cmbTemplate.Items.Add(dtTempIndex.Rows(i).Item("Template"))

            Next
            If dtTempIndex.Rows.Count > 0 Then
                cmbTemplate.SelectedIndex = 0
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & ",  Error - unable to load template index.   ", ex.Message, True)
        End Try


    End Sub

    Private Sub cmbTemplate_SelectionChanged(sender As Object, e As Windows.RoutedEventArgs)
        If lf = 0 Then
            Return
        End If

        loadTemplate()
        e.Handled = True

    End Sub

    ''' <summary>
    ''' Replaces the preview with a copy of the selected template's lines and rebinds the grid, then
    ''' updates totals and editors.
    ''' </summary>
    Private Sub loadTemplate()
        Try
            If cmbTemplate.SelectedIndex < 0 Then
                Return
            End If
            clear()
            Dim trn As IcJgJ = CType(Activator.GetObject(GetType(IcJgJ), locationURI), IcJgJ)
            dtPreview = trn.loadGJTemplate(1, dtTempIndex.Rows(cmbTemplate.SelectedIndex).Item("TransactionNo"), My.Settings.UserID, m_UserS).Copy
            ' Hidden ColumnMapping keeps these three columns out of XML written by WriteXml, which
            ' is what saveData later writes.
            dtPreview.Columns("TransactionID").ColumnMapping = MappingType.Hidden
            dtPreview.Columns("DebitCredit").ColumnMapping = MappingType.Hidden
            dtPreview.Columns("Ledger").ColumnMapping = MappingType.Hidden
            ' Rebinding is needed because dtPreview now refers to a new table; the grid keeps its
            ' own column set since AutoGenerateColumns is off.
            dgvPreview.DataSource = dtPreview
            getBalances()
            setTextPosition()
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Title & ",  Error - unable to load template   ", ex.Message, True)
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Returns False when both totals are zero, e.g. lines just added at "0", so an empty journal
    ''' cannot be posted or saved; unequal totals, e.g. 100 against 90, go ahead only if the user
    ''' confirms.
    ''' </summary>
    Private Function verifyBalance() As Boolean
        Dim Dr As Decimal = 0.0
        Dim Cr As Decimal = 0.0
        Dim i As Integer

        For i = 0 To dtPreview.Rows.Count - 1 Step 1

            If dtPreview.Rows(i).Item("DebitCredit") = "Debit" Then
                Dr = dtPreview.Rows(i).Item("Dr") + Dr
            ElseIf dtPreview.Rows(i).Item("DebitCredit") = "Credit" Then
                Cr = dtPreview.Rows(i).Item("Cr") + Cr
            End If

        Next

        If Dr = 0 And Cr = 0 Then
            Return False
        End If
        If Dr <> Cr Then


            Dim yn As String
            yn = CInt(MessageBox.Show("Credit Amounts not equal to Debit Amounts. Proceed anyway?", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation))
            If yn = MsgBoxResult.Ok Then
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Gets the next ID from the server, with Template 0 for posting and 1 for templates; any
    ''' exception is reported and gives 0, which callers treat as stop.
    ''' </summary>
    Private Function getTrnID(ByVal Template As Integer) As Integer
        Try

            Dim trn As IcJgJ = CType(Activator.GetObject(GetType(IcJgJ), locationURI), IcJgJ)
            Return trn.GJTrnID(Template, My.Settings.UserID, m_UserS)

        Catch exp As Exception
            ErrorMsgWrite.WriteMsg(Title & " Unable to get transaction ID.", exp.Message, True)
            Return 0
        End Try
    End Function


    Private Sub BackKey_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' Marks Backspace as handled so the key event goes no further.
        If e.Key = Windows.Input.Key.Back Then
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' The preview is written to disk every time the page unloads, and readData reloads it on the
    ''' next load.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        saveData()
        saveIndex()
    End Sub
    Private Sub saveData()
        If dtPreview.Rows.Count > 0 Then
            Dim yn As String
            ' Cancel clears the table before writing, so the saved file then holds only the schema
            ' and the next load starts with no rows.
            yn = CInt(MessageBox.Show("Save entries as Preview?", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question))
            If yn = MsgBoxResult.Cancel Then
                dtPreview.Clear()
            End If
        End If
        ' WriteSchema stores the column types with the data so ReadXml can restore the table
        ' faithfully.
        dtPreview.WriteXml(My.Application.Info.DirectoryPath & "\" & Name & ".xml", XmlWriteMode.WriteSchema)

    End Sub
    Private Sub saveIndex()

    End Sub

End Class
