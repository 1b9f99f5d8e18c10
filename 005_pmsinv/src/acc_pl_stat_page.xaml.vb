' Shows one supplier's accounts on three tabs: a statement for a range of months, outstanding
' invoices filtered by age, and a report of all suppliers whose balance exceeds a threshold. The
' user picks an account from an index served by remote services at locationURI. A batch of index
' rows lands in dtIndex and in cmbAccountIDs, and picking an entry runs loadPage for the active
' tab, which refills the shared grid dgvPreview. That grid feeds printing, Excel export and PDF
' creation; a created PDF can then be opened or emailed, and the address rows and file path are
' kept in fields between those steps. The lf flag holds selection handlers back while combos are
' refilled in code, and a search history file and per-user registry values are restored on load
' and saved on unload.
Imports System.Web
Imports System.Web.HttpUtility

Imports System.Data.SqlClient
Imports rem_gen
Imports System.Net.Mail
Imports System.IO

Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms


Imports Siberix.Drawing.Layout
Imports Siberix.Drawing.Layout.Text
Imports Siberix.Drawing.Layout.Table
Imports Siberix.Drawing
Imports Siberix.PDF
Imports Layout = Siberix.Drawing.Layout

Imports Microsoft.Win32
Imports SharedFunctions
Imports TabItem = System.Windows.Controls.TabItem
Imports Key = System.Windows.Input.Key
Imports System.Windows.Navigation

Partial Public Class acc_pl_stat_page
    'Supplier statement reports
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' Backing store for UserS; it is passed unchanged as the last argument of every service call
    ''' and to the address and invoice dialogs opened from this page.
    ''' </summary>
    Private m_UserS As String

    ''' <summary>
    ''' Current batch of account index rows; the selected index of cmbAccountIDs is used directly as
    ''' a row number into this table, so findIndex and loadNext always rebuild the table and the
    ''' combo together.
    ''' </summary>
    Dim dtIndex As New DataTable
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    ''' <summary>
    ''' Grid row cursor for printing: each PrintPage call starts drawing at this row and leaves it
    ''' at the first row not yet printed, so setdgvPreview_Print resets it to 0 before every job.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Page counter for the printed footer, incremented once per PrintPage call and reset with lp.
    ''' </summary>
    Dim pc As Integer
    ''' <summary>
    ''' Load flag: 0 while combos or the grid are being refilled in code, which makes the selection
    ''' and click handlers return early; set back to 1 once dtIndex and cmbAccountIDs agree again.
    ''' </summary>
    Dim lf As Integer = 0
    Dim TotalInvoices As Decimal

    ''' <summary>
    ''' Folder where PDFs and the email log are written; restored from the registry on load, chosen
    ''' through btnFilePath and saved again by saveIndexes.
    ''' </summary>
    Dim filepath As String = ""
    ''' <summary>
    ''' Full path of the most recently written PDF; empty until a PDF is created in this session,
    ''' and read by btnPDFOpen and eMailInvoice to find the file.
    ''' </summary>
    Dim fullpath As String = ""
    ''' <summary>
    ''' Data bound to the grid on the Statement and Outstanding Invoices tabs; replaced on each
    ''' reload.
    ''' </summary>
    Dim dsInvoices As New DataSet

    ''' <summary>
    ''' Row index in dtBadr of the company address whose AddressType is "Accounts"; set by
    ''' btnCreatePDF and read by both PDF writers and by btneMail, with -1 meaning no such row.
    ''' </summary>
    Dim adrFr As Integer
    ''' <summary>
    ''' Row index in dtSadr of the supplier's "Accounts" address, set and used in the same way as
    ''' adrFr.
    ''' </summary>
    Dim adrTo As Integer

    ''' <summary>
    ''' Supplier address rows; both address tables are read by column position, with columns 1 to 9
    ''' holding the address lines and the tel, email, fax and contact fields.
    ''' </summary>
    Dim dtSadr As New DataTable
    ''' <summary>
    ''' Company address rows for the PDF header and the email sender.
    ''' </summary>
    Dim dtBadr As New DataTable


    ''' <summary>
    ''' The history file is read first so its newest entry can seed the first search; each registry
    ''' value is then read on its own, and the page ends by running findIndex on that entry, or on
    ''' "0" when there is no history, so it opens on an account.
    ''' </summary>
    Private Sub Page_Loaded(sender As Object, e As System.EventArgs)
        statBarSettings()
        loadSearchHistory()


        setdgvPreview_Style()

        Try
            ' Each registry value is read in its own Try, so a missing key or bad value only
            ' leaves that one control at its default; the key is opened read-only here.
            Dim rkCpy As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
            If Not rkCpy Is Nothing Then
                ' Defaults to the current time when the value is absent; the stored text was
                ' written with Date.ToString, and CDate parses it back in the current culture.
                Dim fromVal As Object = rkCpy.GetValue("fromDate", Now)
                rkCpy.Close()
                wfdateTimeFromPicker.Value = CDate(fromVal)
            End If
        Catch ex As Exception
        End Try
        lblSummaryReportDebitBalance.Text = "Balance Exceeding " + My.Settings.CurrencySymbol
        Try
            Dim rkCpy As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
            If Not rkCpy Is Nothing Then
                ' saveIndexes stores this as "-1" or "0"; any non-zero value turns search-by-name
                ' on, so "-1" restores a checked box.
                Dim retVal As Integer = rkCpy.GetValue("filter", 0)
                rkCpy.Close()
                chkSearchBy.IsChecked = IIf(retVal = 0, False, True)
            End If
        Catch ex As Exception
        End Try

        Try
            Dim rkCpy As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
            If Not rkCpy Is Nothing Then
                filepath = CStr(rkCpy.GetValue("filepath", ""))
                rkCpy.Close()
            End If
        Catch ex As Exception
            filepath = ""
        End Try

        Try
            Dim rkCpy As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
            If Not rkCpy Is Nothing Then
                ' The balance threshold defaults to "0"; loadBalanceRpt checks it again before
                ' use.
                txtBalanceRpt.Text = CStr(rkCpy.GetValue("balance", "0"))
                rkCpy.Close()
            End If
        Catch ex As Exception
            txtBalanceRpt.Text = 0
        End Try
        lblpdfFilepath.Text = "filepath: " + filepath
        btnFilePath.ToolTip = "filepath: " + filepath

        ' With no history the search starts with "0", which findIndex accepts in account-ID mode
        ' because it is numeric.
        Dim sti As String = "0"
        If cmbSearchIndex.Items.Count > 0 Then
            sti = cmbSearchIndex.Items(0).ToString
        End If
        lf = 1
        findIndex(sti)
    End Sub
    Private Sub statBarSettings()
        Try

        Catch ex As Exception
            Dim strMessage As String = Me.Title & "  Error - unable to apply settngs  "
            WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub

    'menu clicks accessible to all users
    Private Sub mnuConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The admin dialog is modal; its result is not acted on here and the form is disposed
        ' after it closes.
        Dim dlgFrm As New frmAdmin
        If dlgFrm.ShowDialog = Windows.Forms.DialogResult.OK Then

        End If
        dlgFrm.Dispose()
    End Sub
    ''' <summary>
    ''' Goes back in the navigation history when possible, otherwise navigates to HomePage.xaml by
    ''' relative URI; btnOK_Click does exactly the same.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim nvs As NavigationService = NavigationService.GetNavigationService(Me)
                nvs.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub
    Private Sub mnuExit_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Shuts down the whole application, not just this page.
        System.Windows.Application.Current.Shutdown()
    End Sub
    Private Sub mnuAdminHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dlgFrm As New frmAbout
        dlgFrm.Show()
    End Sub
    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub
    ''' <summary>
    ''' Navigates the hosting frame to the absolute manualURL from settings; a missing or malformed
    ''' setting throws and is reported through WriteMsg.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim nvs As NavigationService = NavigationService.GetNavigationService(Me)
            nvs.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to load help file url "
            WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim nvs As NavigationService = NavigationService.GetNavigationService(Me)
                nvs.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to close "
            WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub


    Private Sub btnPrintDatatable_Click(sender As Object, e As System.EventArgs)
        ' Printing is refused when no printer is installed, before any dialog is shown.
        If PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Me.Title)
        Else
            stdprint()
        End If
    End Sub
    Private Sub stdprint()
        setdgvPreview_Print()
    End Sub
    ''' <summary>
    ''' Builds a portrait document titled after the page and attaches dgvPreview_Print as its page
    ''' handler; lp and pc are reset only when the user confirms the dialog, after which Print
    ''' raises PrintPage repeatedly until HasMorePages is False.
    ''' </summary>
    Private Sub setdgvPreview_Print()
        Dim prntdoc As New PrintDocument
        prntdoc.DefaultPageSettings.Landscape = False
        prntdoc.DocumentName = Me.Title

        AddHandler prntdoc.PrintPage, AddressOf dgvPreview_Print

        Dim pdiag As New PrintDialog
        pdiag.Document = prntdoc
        Dim rst As DialogResult = pdiag.ShowDialog()
        If rst = Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            prntdoc.Print()
        End If
    End Sub
    ''' <summary>
    ''' Each page repeats the heading block (company name, tab header, account or "All Suppliers",
    ''' status caption and a rule), then the column headers, then as many grid rows as fit starting
    ''' at lp, and finally the footer.
    ''' </summary>
    Private Sub dgvPreview_Print(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        Dim tabCtrl As TabItem

        Try
            Dim captionFont As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim headerFont As New Font("Arial", 10)


            Dim smallFont As New Font("Arial", 7)

            Dim xPos As Single = e.MarginBounds.Left
            Dim yPos As Single = e.MarginBounds.Top

            ' Data rows use the 7 pt font height; heading lines advance by the 10 pt header
            ' height.
            Dim rowHeight As Single = smallFont.GetHeight(e.Graphics)
            Dim rowHeight2 As Single = headerFont.GetHeight(e.Graphics)

            e.Graphics.DrawString(My.Settings.AccountName, captionFont, Brushes.Black, xPos, yPos)
            yPos += rowHeight2
            yPos += rowHeight2

            ' The tab's own header text follows "Supplier", so the printout names which report is
            ' shown.
            tabCtrl = TabControl1.SelectedItem
            e.Graphics.DrawString("Supplier " + tabCtrl.Header.ToString, headerFont, Brushes.Black, xPos, yPos)
            yPos += rowHeight2
            yPos += rowHeight
            ' chkShowAll is forced on by the Balances tab and by the show-all invoice view, so
            ' those printouts read "All Suppliers" instead of one account.
            If chkShowAll.IsChecked Then
                e.Graphics.DrawString("account: " + "All Suppliers", smallFont, Brushes.Black, xPos, yPos)
            Else
                e.Graphics.DrawString("account:  " + cmbAccountIDs.Text, smallFont, Brushes.Black, xPos, yPos)
            End If
            yPos += rowHeight2
            e.Graphics.DrawString("status: " + txtCaptionText.Text, smallFont, Brushes.Black, xPos, yPos)
            yPos += rowHeight2
            Dim topMargin As New Point(e.MarginBounds.Left, yPos)
            Dim bottomMargin As New Point(e.MarginBounds.Right, yPos)
            e.Graphics.DrawLine(Pens.Black, topMargin, bottomMargin)
            yPos += rowHeight
            ' Only visible columns are counted so hidden ones, such as AccountID, Tax or
            ' ConversionRate, take no page width.
            Dim visibleCount As Integer = 0
            Dim j As Integer = 0
            For j = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(j).Visible Then
                    visibleCount += 1
                End If

            Next

            ' Margin width is split evenly, for example 650 units across 5 visible columns gives
            ' 130 per column whatever the column content.
            Dim inColumnWidth As Integer = CInt((e.MarginBounds.Right - e.MarginBounds.Left) / visibleCount)

            ' Header text that is wider than its cell is cut with an ellipsis.
            Dim drawFormat As New StringFormat
            drawFormat.Trimming = StringTrimming.EllipsisCharacter
            For j = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(j).Visible Then
                    Dim lCellRectS As New RectangleF(xPos, yPos, inColumnWidth, rowHeight)

                    e.Graphics.DrawString(dgvPreview.Columns(j).HeaderText.ToString, smallFont, Brushes.Black, lCellRectS, drawFormat)

                    xPos += inColumnWidth
                End If
            Next

            yPos += rowHeight2

            xPos = e.MarginBounds.Left

            ' Each data row advances by two small-font heights and 25 units are kept above the
            ' bottom margin for the footer; with a bottom of 1000, yPos 180 and rowHeight 11 this
            ' gives 795 / 22 = 36.1, so 36 rows per page.
            Dim LinesPerPage As Single = CInt((e.MarginBounds.Bottom - 25 - yPos) / (rowHeight + rowHeight))
            Dim i As Integer = 0
            While (i < LinesPerPage)
                ' The loop also stops when every row has been printed, so the last page may hold
                ' fewer rows.
                If lp = dgvPreview.Rows.Count Then
                    Exit While
                End If
                For j = 0 To dgvPreview.Columns.Count - 1
                    If dgvPreview.Columns(j).Visible Then
                        Dim lCellRect As New RectangleF(xPos, yPos, inColumnWidth, rowHeight)

                        ' Every column but the last one in the collection is cut with an ellipsis;
                        ' the last is drawn untrimmed.
                        If j < dgvPreview.Columns.Count - 1 Then
                            drawFormat.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            drawFormat.Trimming = StringTrimming.None
                        End If
                        ' Date cells with a non-empty formatted value are reparsed and drawn as a
                        ' short date; empty dates fall through to plain text.
                        If dgvPreview.Rows(lp).Cells(j).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvPreview.Rows(lp).Cells(j).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgvPreview.Rows(lp).Cells(j).FormattedValue.ToString).ToShortDateString, smallFont, Brushes.Black, lCellRect, drawFormat)
                        Else
                            e.Graphics.DrawString(dgvPreview.Rows(lp).Cells(j).FormattedValue.ToString, smallFont, Brushes.Black, lCellRect, drawFormat)
                        End If

                        xPos += lCellRect.Width
                    End If
                Next
                yPos += rowHeight
                yPos += rowHeight
                xPos = e.MarginBounds.Left

                i += 1
                lp += 1

            End While

            ' While rows remain, HasMorePages makes the framework raise PrintPage again, and the
            ' next page resumes at the row lp now holds.
            If lp < dgvPreview.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            ' The footer rule sits 15 units above the bottom margin; the page number goes near the
            ' right edge and the print date and user at the left, on the margin line itself.
            Dim bottomPtr As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim bottomPtr2 As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, bottomPtr, bottomPtr2)

            pc += 1
            e.Graphics.DrawString("Page: " + pc.ToString, smallFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)

            e.Graphics.DrawString("Date Printed: " + Now + "  Printed by: " + My.Settings.UserName, smallFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            drawFormat.Dispose()
            captionFont.Dispose()
            headerFont.Dispose()
            smallFont.Dispose()

        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to print transactions  "
            WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub
    Private Sub btnExcelDatatable_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        stdexcel()
    End Sub
    ''' <summary>
    ''' Hands the grid's bound data source to the Excel helper, with an empty string as its second
    ''' argument.
    ''' </summary>
    Private Sub stdexcel()
        Dim excelObj As New pmsPrintFunctions.ExcelPrintData
        excelObj.CopyToExcel(dgvPreview.DataSource, "")
    End Sub

    ''' <summary>
    ''' Requires a PDF created in this session; the file path is then started as a process so the
    ''' system opens it with its associated viewer.
    ''' </summary>
    Private Sub btnPDFOpen_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If fullpath = "" Then
            MessageBox.Show("Save as PDF file before opening", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim pdf = New System.Diagnostics.Process
            Dim startInfo = New System.Diagnostics.ProcessStartInfo(fullpath)
            pdf.StartInfo = startInfo
            pdf.Start()
            pdf.Dispose()
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = Cursors.Default
            WriteMsg(Me.Title & " , Error  - unable to open PDF file ", ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' The folder dialog starts at the current folder when it still exists; a confirmed choice
    ''' updates the label and tooltip and is saved to the registry on unload, and any error leaves
    ''' the old folder in place.
    ''' </summary>
    Private Sub btnFilePath_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dirSvTo As New FolderBrowserDialog()
        Try
            If My.Computer.FileSystem.DirectoryExists(filepath) Then
                dirSvTo.SelectedPath = filepath
            End If
            If dirSvTo.ShowDialog() = Windows.Forms.DialogResult.OK Then
                filepath = dirSvTo.SelectedPath
                lblpdfFilepath.Text = "filepath: " + filepath
                btnFilePath.ToolTip = "filepath: " + filepath
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' A fresh copy of the company address (entity 1, settings AccountID) and of the selected
    ''' supplier's address (entity 2) is loaded on every click, so the tel, fax, email and contact
    ''' labels added below never stack across repeated clicks.
    ''' </summary>
    Private Sub btnCreatePDF_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not My.Computer.FileSystem.DirectoryExists(filepath) Then
            MessageBox.Show("The file path where PDF documents are saved must be specified.", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
        ' Exit Sub inside the Try still runs the Finally block, so the wait cursor is always
        ' reset.
        Dim indx As Integer = cmbAccountIDs.SelectedIndex
        If indx < 0 Then Exit Sub

        Dim bse As New Bse

        dtBadr.Clear()
        dtBadr = bse.loadAddress(My.Settings.AccountID, 1, My.Settings.UserID, m_UserS).Copy

        Dim dv2 As DataView = New DataView(dtBadr)
        ' The view is sorted on AddressType so Find can look up "Accounts"; Find returns a
        ' position in the sorted view, which IndexOf turns back into a table row, for example view
        ' position 0 for what is table row 2.
        dv2.Sort = "AddressType"
        adrFr = dv2.Find("Accounts")
        If adrFr <> -1 Then adrFr = dtBadr.Rows.IndexOf(dv2(adrFr).Row)
        If adrFr = -1 Then
            MessageBox.Show("Company accounts address not defined.", "Document create", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        dtSadr.Clear()
        ' The supplier's AccountID is taken from the dtIndex row at the combo's selected index.
        dtSadr = bse.loadAddress(dtIndex.Rows(indx)("AccountID"), 2, My.Settings.UserID, m_UserS).Copy
        Dim dv1 As DataView = New DataView(dtSadr)
        dv1.Sort = "AddressType"
        adrTo = dv1.Find("Accounts")
        If adrTo <> -1 Then adrTo = dtSadr.Rows.IndexOf(dv1(adrTo).Row)

        If adrTo = -1 Then
            MessageBox.Show("Supplier accounts address not defined.", "Document create", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Labels are added only to non-empty fields, so blank fields stay blank in the PDF;
        ' btneMail later strips the "email: " label again before sending.
        If dtBadr.Rows(adrFr)(6) > "" Then dtBadr.Rows(adrFr)(6) = "tel: " + dtBadr.Rows(adrFr)(6)
        If dtBadr.Rows(adrFr)(8) > "" Then dtBadr.Rows(adrFr)(8) = "fax: " + dtBadr.Rows(adrFr)(8)
        If dtBadr.Rows(adrFr)(7) > "" Then dtBadr.Rows(adrFr)(7) = "email: " + dtBadr.Rows(adrFr)(7)
        If dtBadr.Rows(adrFr)(9) > "" Then dtBadr.Rows(adrFr)(9) = "contact: " + dtBadr.Rows(adrFr)(9)

        If dtSadr.Rows(adrTo)(6) > "" Then dtSadr.Rows(adrTo)(6) = "tel: " + dtSadr.Rows(adrTo)(6)
        If dtSadr.Rows(adrTo)(8) > "" Then dtSadr.Rows(adrTo)(8) = "fax: " + dtSadr.Rows(adrTo)(8)
        If dtSadr.Rows(adrTo)(7) > "" Then dtSadr.Rows(adrTo)(7) = "email: " + dtSadr.Rows(adrTo)(7)
        If dtSadr.Rows(adrTo)(9) > "" Then dtSadr.Rows(adrTo)(9) = "contact: " + dtSadr.Rows(adrTo)(9)


        Dim tbCtrl As TabItem
        tbCtrl = TabControl1.SelectedItem
        ' Only the Statement and Outstanding Invoices tabs produce a PDF; on the Balances tab no
        ' file is written. Setting IsChecked in code does not raise the Click handler, so clearing
        ' show-all here is followed by an explicit reload of the invoices grid.
        If tbCtrl.Name = "TabPageStatement" Then
            ' On the Statement tab the PDF is built from the grid exactly as it is shown.
            chkShowAll.IsChecked = False
            If Not SaveAsPDFStatement() Then Exit Sub
        ElseIf tbCtrl.Name = "TabPageInvoices" Then
            chkShowAll.IsChecked = False
            ' The invoice list is reloaded for this one supplier before the PDF is built, and a
            ' False from either step stops the sequence.
            If Not getOsInvoices() Then Exit Sub
            If Not SaveAsPDFInvoices() Then Exit Sub

        End If

        Catch ex As Exception
            WriteMsg(Me.Title & " , Error  - unable to load addresses ", ex.Message, True)
        Finally
        System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Needs adrFr and adrTo already set by btnCreatePDF; an empty grid returns Nothing, which a
    ''' Boolean function returns as False, as do an unselected account and any failure, so the
    ''' caller stops.
    ''' </summary>
    Private Function SaveAsPDFStatement() As Boolean
        Dim ms As MemoryStream = Nothing
        Dim bmp As System.Drawing.Image = Nothing
        Try
            'declare
            If Me.dgvPreview.Rows.Count = 0 Then Return Nothing

            Dim prv As Integer

            Dim indx As Integer = cmbAccountIDs.SelectedIndex
            If indx < 0 Then Exit Function

            ' The account name has its whitespace stripped and is cut to 30 characters before it
            ' is made filename-safe; year, short month name and day are appended, so a second run
            ' on the same day overwrites the same file.
            Dim AccountName As String = stripWhiteSpace.stripped(dtIndex.Rows(indx)("AccountName"))
            If AccountName.Length > 30 Then AccountName = AccountName.Substring(0, 30)
            Dim filename As String = "Statement-" + SharedFunctions.safeFileName.clean(AccountName) + "-" + Now.Year.ToString + "-" + glPeriods.returnMonthNameShort(Now.Month).ToString + "-" + Now.Day.ToString

            Dim doc As New Document
            ' Compression and encoding are switched on for the generated PDF stream.
            doc.Options.Compress = True
            doc.Options.Encode = True
            doc.Info.Title = "SupplierStatement"
            doc.Info.Author = My.Settings.AccountName
            doc.Info.Creator = "PMS Inventory and Production Systems (www.pms-vendor.example)"

            ' captionStyle is the 14 pt company name, captionStyle1 the 10 pt dark blue titles,
            ' and textStyle the 8 pt body used for addresses and table cells.
            Dim captionStyle As New Layout.Style
            captionStyle.Font = New Font("Times New Roman", 14, FontStyle.Bold)
            captionStyle.Brush = New Drawing.SolidBrush(Color.Black)

            Dim captionStyle1 As New Layout.Style
            captionStyle1.Font = New Font("Arial", 10, FontStyle.Regular)
            captionStyle1.Brush = New Drawing.SolidBrush(Color.DarkBlue)

            Dim textStyle As New Siberix.Drawing.Layout.Style
            textStyle.Font = New Font("Arial", 8)
            textStyle.Brush = New Drawing.SolidBrush(Color.Black)

            Dim labelStyle As New Siberix.Drawing.Layout.Style
            labelStyle.Font = New Font("Arial", 7, FontStyle.Bold)
            labelStyle.Brush = New Drawing.SolidBrush(Color.Black)

            Dim table As Layout.Table.Table = Nothing
            Dim tableRow As Layout.Table.Row = Nothing
            Dim tableCell As Layout.Table.Cell = Nothing
            Dim text As Layout.Text.Text = Nothing

            Dim page As Page

            '////////////////outer rectangle
            page = doc.Pages.AddPage
            ' The header box on page 1 is filled light grey with a black border at (20, 35), 570
            ' wide and 130 high; PaintMode.Both draws both fill and outline.
            page.Graphics.Brush = New Drawing.SolidBrush(Color.FromArgb(250, 250, 250))
            page.Graphics.Pen = New Drawing.Pen(Color.Black)

            page.Graphics.DrawRoundRect(20, 35, 570, 130, 5, 5, PaintMode.Both)

            '//////////////////caption//////////////////////
            text = New Layout.Text.Text
            text.Style = captionStyle
            text.AddContent(My.Settings.AccountName & vbCr)

            'logo

            Dim dtLogo As New DataTable
            ' The logo comes from the first row of the company's logo table; no rows or a DBNull
            ' value means no logo is drawn.
            Dim bse As New Bse

            dtLogo = bse.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy
            If dtLogo.Rows.Count > 0 Then
                If Not IsDBNull(dtLogo.Rows(0)("Logo")) Then
                    Dim img() As Byte = dtLogo.Rows(0)("Logo")

                    ' The memory stream stays open until the Finally block because a GDI+ image
                    ' decoded from a stream needs that stream for as long as the image is used.
                    ms = New MemoryStream(img)
                    ms.Position = 0

                    bmp = System.Drawing.Image.FromStream(ms)

                    page.Graphics.DrawImage(bmp, 75, 385, 45, bmp.Width, bmp.Height)
                End If
            End If


            text.Style = textStyle

            text.AddContent(vbCr)
            text.AddContent(dtBadr.Rows(adrFr)(1))
            text.AddContent(vbCr)
            text.AddContent(dtBadr.Rows(adrFr)(2))
            text.AddContent(vbCr)
            text.AddContent(dtBadr.Rows(adrFr)(3) + "  " + dtBadr.Rows(adrFr)(4))
            text.AddContent(vbCr)
            If dtBadr.Rows(adrFr)(5) > "" Then
                text.AddContent(dtBadr.Rows(adrFr)(5))
                text.AddContent(vbCr)
            End If

            text.AddContent(vbCr)
            If dtBadr.Rows(adrFr)(6) > "" Then
                text.AddContent(dtBadr.Rows(adrFr)(6) + "   " + dtBadr.Rows(adrFr)(8))
                text.AddContent(vbCr)
            End If
            text.AddContent(dtBadr.Rows(adrFr)(7) + "   " + dtBadr.Rows(adrFr)(9))


            text.AddContent(vbCr)
            text.AddContent(vbCr)

            text.Alignment = TextAlignment.Left
            ' The title line carries today's short date in the dark blue caption style.
            text.AddContent("Supplier Statement                         Date: " + Now.ToShortDateString, captionStyle1)
            text.AddContent(vbCr)
            text.AddContent(vbCr)

            ' The text is measured at a width of 570 before it is placed at (25, 45) and drawn, so
            ' its lines wrap within the box.
            text.Width = 570
            text.Measure(page.Graphics)
            text.Left = 25
            text.Top = 45
            text.Draw(page.Graphics)


            '////////account, address outer rectangle

            page.Graphics.DrawRoundRect(20, 165, 570, 30, 5, 5, PaintMode.Both)


            ' Supplier name band: a box from y 165, 30 high, with the name drawn at y 175.
            text = New Layout.Text.Text
            text.Interval = 2
            text.Style = textStyle

            text.AddContent("Supplier:   " + dtIndex.Rows(indx)("AccountName"), captionStyle1)
            text.AddContent(vbCr)
            text.Spacings.Bottom = 20
            text.Alignment = TextAlignment.Left

            text.Width = 570
            text.Measure(page.Graphics)
            text.Left = 25
            text.Top = 175
            text.Draw(page.Graphics)

            ' The supplier address box runs from y 195 to 290, and its text is limited to the left
            ' 280 units.
            page.Graphics.DrawRoundRect(20, 195, 570, 95, 5, 5, PaintMode.Both)
            text = New Layout.Text.Text
            text.Interval = 2

            text.Style = textStyle
            text.AddContent("Accounts", textStyle)
            text.AddContent(vbCr)
            ' Unlike the company block, every supplier address line is printed even when empty.
            text.AddContent(dtSadr.Rows(adrTo)(1))

            text.AddContent(vbCr)
            text.AddContent(dtSadr.Rows(adrTo)(2))
            text.AddContent(vbCr)
            text.AddContent(dtSadr.Rows(adrTo)(3) + "  " + dtSadr.Rows(adrTo)(4))
            text.AddContent(vbCr)
            text.AddContent(dtSadr.Rows(adrTo)(5))
            text.AddContent(vbCr)
            text.AddContent(vbCr)
            text.AddContent(dtSadr.Rows(adrTo)(6) + "    " + dtSadr.Rows(adrTo)(8))
            text.AddContent(vbCr)
            text.AddContent(dtSadr.Rows(adrTo)(7) + "    " + dtSadr.Rows(adrTo)(9))

            text.Spacings.Bottom = 10
            text.Alignment = TextAlignment.Left

            text.Width = 280
            text.Measure(page.Graphics)
            text.Left = 25
            text.Top = 200
            text.Draw(page.Graphics)

            '-------------------details-----------------------------
            Dim firstPage As Boolean = True
            ' rowY is the lowest point a table may reach: a table is kept on its page only while
            ' its top plus height plus 80 stays at or below 700.
            Dim rowY As Single = 700
            Dim newPage As Boolean = True
            Dim i As Integer = 0

            ' Each grid row becomes one table row; a new table with its own header row is started
            ' on every page.
            For i = 0 To dgvPreview.Rows.Count - 1


                If newPage Then
                    ' The first page's table starts at 292.5, just below the address box that ends
                    ' at 290; tables on later pages start at 45.
                    table = New Layout.Table.Table

                    table.Borders = New Layout.Borders(0.5, Color.Black, Drawing2D.DashStyle.Solid)
                    table.CellPaddings = New Layout.Paddings(5)

                    table.CellBorders = New Layout.Borders(0.5, Color.Black, Drawing2D.DashStyle.Solid)

                    table.Left = 20

                    If firstPage Then
                        table.Top = 292.5
                        firstPage = False
                    Else
                        table.Top = 45

                    End If

                    tableRow = table.AddRow

                    tableCell = tableRow.AddCell
                    tableCell.WidthPercentage = 10
                    tableCell.BackColor = Color.FromArgb(250, 250, 250)
                    text = tableCell.AddText

                    text.Style = textStyle
                    text.AddContent("Date")


                    tableCell.VerticalAlignment = Layout.VerticalAlignment.Middle

                    tableCell = tableRow.AddCell
                    tableCell.WidthPercentage = 10
                    tableCell.BackColor = Color.FromArgb(250, 250, 250)
                    text = tableCell.AddText

                    text.Style = textStyle
                    text.AddContent("Reference")


                    tableCell.VerticalAlignment = Layout.VerticalAlignment.Middle

                    tableCell = tableRow.AddCell
                    tableCell.WidthPercentage = 10
                    tableCell.BackColor = Color.FromArgb(250, 250, 250)
                    text = tableCell.AddText

                    text.Style = textStyle
                    text.AddContent("Debit")


                    tableCell.VerticalAlignment = Layout.VerticalAlignment.Middle

                    tableCell = tableRow.AddCell
                    tableCell.WidthPercentage = 10
                    tableCell.BackColor = Color.FromArgb(250, 250, 250)
                    text = tableCell.AddText

                    text.Style = textStyle
                    text.AddContent("Credit")


                    tableCell.VerticalAlignment = Layout.VerticalAlignment.Middle


                    tableCell = tableRow.AddCell
                    tableCell.WidthPercentage = 10
                    tableCell.BackColor = Color.FromArgb(250, 250, 250)
                    text = tableCell.AddText

                    text.Style = textStyle
                    text.AddContent("Balance")


                    tableCell.VerticalAlignment = Layout.VerticalAlignment.Middle


                    newPage = False

                End If

                ' Date uses the grid's formatted value; Dr, Cr and Balance are already display
                ' strings because loadStatement replaced them with four-decimal text, blanks or
                ' prefixed balances.
                tableRow = table.AddRow

                tableCell = tableRow.AddCell
                tableCell.WidthPercentage = 10
                tableCell.BackColor = Color.White
                text = tableCell.AddText

                text.Style = textStyle
                text.AddContent(dgvPreview.Rows(i).Cells("Date").FormattedValue)
                text.Alignment = TextAlignment.Left


                tableCell = tableRow.AddCell
                tableCell.WidthPercentage = 10
                tableCell.BackColor = Color.White
                text = tableCell.AddText

                text.Style = textStyle
                text.AddContent(dgvPreview.Rows(i).Cells("Reference").Value)
                text.Alignment = TextAlignment.Left


                tableCell = tableRow.AddCell
                tableCell.WidthPercentage = 10
                tableCell.BackColor = Color.White
                text = tableCell.AddText

                text.Style = textStyle
                text.AddContent(dgvPreview.Rows(i).Cells("Dr").Value)
                text.Alignment = TextAlignment.Left


                tableCell = tableRow.AddCell
                tableCell.WidthPercentage = 10
                tableCell.BackColor = Color.White
                text = tableCell.AddText

                text.Style = textStyle
                text.AddContent(dgvPreview.Rows(i).Cells("Cr").Value)
                text.Alignment = TextAlignment.Left


                tableCell = tableRow.AddCell
                tableCell.WidthPercentage = 10
                tableCell.BackColor = Color.White
                text = tableCell.AddText

                text.Style = textStyle
                text.AddContent(dgvPreview.Rows(i).Cells("Balance").Value)
                text.Alignment = TextAlignment.Left


                ' The previous layout is dropped so the measure below includes the row just added.
                table.DropLayout()

                table.Width = 570
                table.Measure(page.Graphics)

                ' Example: a first-page table with height 330 gives 292.5 + 330 + 80 = 702.5 >
                ' 700, so the row just added is removed, the table is drawn, a page is added and i
                ' is stepped back, so the For loop's next pass adds the same row to a fresh table
                ' at the top of the new page.
                If table.Top + table.Height + 80 > rowY Then

                    'reset row to restart at new page
                    i = i - 1

                    table.Rows.Remove(table.Rows.Size - 1)
                    table.DropLayout()
                    table.Width = 570
                    table.Measure(page.Graphics)
                    table.Draw(page.Graphics)


                    '//new page
                    page = doc.Pages.AddPage

                    newPage = True
                End If

            Next

            ' Only tables that overflowed are drawn inside the loop, so the last table is drawn
            ' here; the balance text goes 10 units below its bottom edge.
            table.Draw(page.Graphics)
            Dim rowPosition As Integer = table.Top + table.Height + 5

            page.Graphics.Font = New Font("Arial", 7)
            page.Graphics.Brush = New Drawing.SolidBrush(Drawing.Color.Black)
            page.Graphics.DrawString(20, rowPosition + 5, lblBalance.Text)

            '// numbers

            i = 0
            ' Footers are drawn in a second pass once all pages exist, so the total is known; i is
            ' incremented before drawing, giving "Page 1 of 3" through "Page 3 of 3" for a
            ' three-page document.
            prv = doc.Pages.Content.Size
            While i < prv
                page = doc.Pages.Content.Item(i)
                Dim nPos As Integer = CInt(page.Width / 3)
                i += 1
                page.Graphics.Font = New Font("Arial", 7)
                page.Graphics.Brush = New Drawing.SolidBrush(Drawing.Color.Black)
                ' The left footer always shows the supplier's AccountID, with the registration
                ' number added when the setting is non-empty; the tax number is drawn a third of
                ' the page width plus 100 in.
                If My.Settings.RegNo > "" Then
                    page.Graphics.DrawString(50, page.Height - 20, dtIndex.Rows(indx)("AccountID").ToString + "   Reg No: " + My.Settings.RegNo)
                Else
                    page.Graphics.DrawString(50, page.Height - 20, dtIndex.Rows(indx)("AccountID").ToString)
                End If

                If My.Settings.VatNo > "" Then
                    page.Graphics.DrawString(nPos + 100, page.Height - 20, "Tax No:  " + My.Settings.VatNo)
                End If
                page.Graphics.DrawString(page.Width - 80, page.Height - 20, "Page " + i.ToString + " of " + prv.ToString)
                page.Graphics.Flush()
            End While

            Dim stream As FileStream
            ' fullpath is set before the file is opened with FileMode.Create, which overwrites an
            ' older file of the same name; the inner Finally closes the stream even if Generate
            ' fails, and the outer Catch then returns False.
            fullpath = filepath + "\" + filename + ".pdf"
            stream = New FileStream(fullpath, FileMode.Create, FileAccess.Write)
            Try
                doc.Generate(stream)
            Finally
                stream.Close()
            End Try
            ' btneMail checks this label against its placeholder text and uses it in the message
            ' body and the log line.
            lblPDFfilename.Text = "file: " + filename + ".pdf"
        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to generate pdf  "
            WriteMsg(strMessage, ex.Message, True)
            Return False
        Finally
            ' The image and then its stream are released only after Generate has run, on every
            ' exit path.
            If bmp IsNot Nothing Then bmp.Dispose()
            If ms IsNot Nothing Then ms.Dispose()
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Same layout, paging and footer as SaveAsPDFStatement, but with the "AgeingInvoices" file
    ''' name, the Date, Invoice No, Original Amount, Remaining and Days columns with amounts at two
    ''' decimals, and the invoice caption below the table; btnCreatePDF reloads the grid for one
    ''' supplier before calling it.
    ''' </summary>
    Private Function SaveAsPDFInvoices() As Boolean
        Dim ms As MemoryStream = Nothing
        Dim bmp As System.Drawing.Image = Nothing
        Try
            'declare
            If Me.dgvPreview.Rows.Count = 0 Then Return Nothing

            Dim prv As Integer

            Dim indx As Integer = cmbAccountIDs.SelectedIndex
            If indx < 0 Then Exit Function

            Dim AccountName As String = stripWhiteSpace.stripped(dtIndex.Rows(indx)("AccountName"))
            ' Same file name rule as the statement: whitespace stripped, 30 characters at most,
            ' made safe, then year, short month and day.
            If AccountName.Length > 30 Then AccountName = AccountName.Substring(0, 30)
            Dim filename As String = "AgeingInvoices-" + SharedFunctions.safeFileName.clean(AccountName) + "-" + Now.Year.ToString + "-" + glPeriods.returnMonthNameShort(Now.Month).ToString + "-" + Now.Day.ToString

            'create document
            Dim doc As New Document
            doc.Options.Compress = True
            doc.Options.Encode = True
            doc.Info.Title = "Supplier Ageing Invoices"
            doc.Info.Author = My.Settings.AccountName
            doc.Info.Creator = "PMS Inventory and Production Systems (www.pms-vendor.example)"

            Dim captionStyle As New Layout.Style
            captionStyle.Font = New Font("Times New Roman", 14, FontStyle.Bold)
            captionStyle.Brush = New Drawing.SolidBrush(Color.Black)

            Dim captionStyle1 As New Layout.Style
            captionStyle1.Font = New Font("Arial", 10, FontStyle.Regular)
            captionStyle1.Brush = New Drawing.SolidBrush(Color.DarkBlue)

            Dim textStyle As New Siberix.Drawing.Layout.Style
            textStyle.Font = New Font("Arial", 8)
            textStyle.Brush = New Drawing.SolidBrush(Color.Black)


            Dim labelStyle As New Siberix.Drawing.Layout.Style
            labelStyle.Font = New Font("Arial", 7, FontStyle.Bold)
            labelStyle.Brush = New Drawing.SolidBrush(Color.Black)

            Dim table As Layout.Table.Table = Nothing
            Dim tableRow As Layout.Table.Row = Nothing
            Dim tableCell As Layout.Table.Cell = Nothing
            Dim text As Layout.Text.Text = Nothing

            Dim page As Page
            '////////////////outer rectangle
            page = doc.Pages.AddPage
            page.Graphics.Brush = New Drawing.SolidBrush(Color.FromArgb(250, 250, 250))
            page.Graphics.Pen = New Drawing.Pen(Color.Black)

            page.Graphics.DrawRoundRect(20, 35, 570, 130, 5, 5, PaintMode.Both)

            '//////////////////caption//////////////////////
            text = New Layout.Text.Text
            text.Style = captionStyle
            text.AddContent(My.Settings.AccountName & vbCr)

            'logo

            Dim dtLogo As New DataTable
            Dim bse As New Bse

            dtLogo = bse.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy
            If dtLogo.Rows.Count > 0 Then
                If Not IsDBNull(dtLogo.Rows(0)("Logo")) Then
                    Dim img() As Byte = dtLogo.Rows(0)("Logo")

                    ms = New MemoryStream(img)
                    ms.Position = 0

                    bmp = System.Drawing.Image.FromStream(ms)

                    page.Graphics.DrawImage(bmp, 75, 385, 45, bmp.Width, bmp.Height)
                End If
            End If


            text.Style = textStyle

            text.AddContent(vbCr)
            text.AddContent(dtBadr.Rows(adrFr)(1))
            text.AddContent(vbCr)
            text.AddContent(dtBadr.Rows(adrFr)(2))
            text.AddContent(vbCr)
            text.AddContent(dtBadr.Rows(adrFr)(3) + "  " + dtBadr.Rows(adrFr)(4))
            text.AddContent(vbCr)
            If dtBadr.Rows(adrFr)(5) > "" Then
                text.AddContent(dtBadr.Rows(adrFr)(5))
                text.AddContent(vbCr)
            End If

            text.AddContent(vbCr)
            If dtBadr.Rows(adrFr)(6) > "" Then
                text.AddContent(dtBadr.Rows(adrFr)(6) + "   " + dtBadr.Rows(adrFr)(8))
                text.AddContent(vbCr)
            End If
            text.AddContent(dtBadr.Rows(adrFr)(7) + "   " + dtBadr.Rows(adrFr)(9))

            text.AddContent(vbCr)
            text.AddContent(vbCr)

            text.Alignment = TextAlignment.Left

            Dim LessDays As Integer
            If RadioODaysMore.IsChecked Then
                LessDays = 0
            ElseIf Radio30DaysMore.IsChecked Then
                LessDays = 30
            ElseIf Radio60DaysMore.IsChecked Then
                LessDays = 60
            ElseIf Radio90DaysMore.IsChecked Then
                LessDays = 90
            End If

            text.AddContent("Ageing Invoices                 Date: " + Now.ToShortDateString, captionStyle1)
            text.AddContent(vbCr)
            text.AddContent(vbCr)

            text.Width = 570
            text.Measure(page.Graphics)
            text.Left = 25
            text.Top = 45
            text.Draw(page.Graphics)


            '////////account, address outer rectangle

            page.Graphics.DrawRoundRect(20, 165, 570, 30, 5, 5, PaintMode.Both)


            text = New Layout.Text.Text
            text.Interval = 2
            text.Style = textStyle

            text.AddContent("Supplier:   " + dtIndex.Rows(indx)("AccountName"), captionStyle1)
            text.AddContent(vbCr)
            text.Spacings.Bottom = 20
            text.Alignment = TextAlignment.Left

            text.Width = 570
            text.Measure(page.Graphics)
            text.Left = 25
            text.Top = 175
            text.Draw(page.Graphics)


            page.Graphics.DrawRoundRect(20, 195, 570, 95, 5, 5, PaintMode.Both)
            text = New Layout.Text.Text
            text.Interval = 2

            text.Style = textStyle
            text.AddContent("Accounts", textStyle)
            text.AddContent(vbCr)
            text.AddContent(dtSadr.Rows(adrTo)(1))

            text.AddContent(vbCr)
            text.AddContent(dtSadr.Rows(adrTo)(2))
            text.AddContent(vbCr)
            text.AddContent(dtSadr.Rows(adrTo)(3) + "  " + dtSadr.Rows(adrTo)(4))
            text.AddContent(vbCr)
            text.AddContent(dtSadr.Rows(adrTo)(5))
            text.AddContent(vbCr)
            text.AddContent(vbCr)
            text.AddContent(dtSadr.Rows(adrTo)(6) + "    " + dtSadr.Rows(adrTo)(8))
            text.AddContent(vbCr)
            text.AddContent(dtSadr.Rows(adrTo)(7) + "    " + dtSadr.Rows(adrTo)(9))


            text.Spacings.Bottom = 10
            text.Alignment = TextAlignment.Left
            text.Width = 280
            text.Measure(page.Graphics)
            text.Left = 25
            text.Top = 200
            text.Draw(page.Graphics)

            '-------------------details-----------------------------
            Dim firstPage As Boolean = True
            Dim rowY As Single = 700
            Dim newPage As Boolean = True
            Dim i As Integer = 0


            For i = 0 To dgvPreview.Rows.Count - 1


                ' A table with its own header row is started for each page, at 292.5 on the first
                ' page and 45 after that.
                If newPage Then
                    table = New Layout.Table.Table

                    table.Borders = New Layout.Borders(0.5, Color.Black, Drawing2D.DashStyle.Solid)
                    table.CellPaddings = New Layout.Paddings(5)

                    table.CellBorders = New Layout.Borders(0.5, Color.Black, Drawing2D.DashStyle.Solid)

                    table.Left = 20

                    If firstPage Then
                        table.Top = 292.5
                        firstPage = False
                    Else
                        table.Top = 45

                    End If

                    tableRow = table.AddRow

                    tableCell = tableRow.AddCell
                    tableCell.WidthPercentage = 10
                    tableCell.BackColor = Color.FromArgb(250, 250, 250)
                    text = tableCell.AddText

                    text.Style = textStyle
                    text.AddContent("Date")


                    tableCell.VerticalAlignment = Layout.VerticalAlignment.Middle

                    tableCell = tableRow.AddCell
                    tableCell.WidthPercentage = 10
                    tableCell.BackColor = Color.FromArgb(250, 250, 250)
                    text = tableCell.AddText

                    text.Style = textStyle
                    text.AddContent("Invoice No")


                    tableCell.VerticalAlignment = Layout.VerticalAlignment.Middle


                    tableCell = tableRow.AddCell
                    tableCell.WidthPercentage = 10
                    tableCell.BackColor = Color.FromArgb(250, 250, 250)
                    text = tableCell.AddText

                    text.Style = textStyle
                    text.AddContent("Original Amount")


                    tableCell.VerticalAlignment = Layout.VerticalAlignment.Middle


                    tableCell = tableRow.AddCell
                    tableCell.WidthPercentage = 10
                    tableCell.BackColor = Color.FromArgb(250, 250, 250)
                    text = tableCell.AddText

                    text.Style = textStyle
                    text.AddContent("Remaining")


                    tableCell.VerticalAlignment = Layout.VerticalAlignment.Middle

                    tableCell = tableRow.AddCell
                    tableCell.WidthPercentage = 10
                    tableCell.BackColor = Color.FromArgb(250, 250, 250)
                    text = tableCell.AddText

                    text.Style = textStyle
                    text.AddContent("Days")


                    tableCell.VerticalAlignment = Layout.VerticalAlignment.Middle

                    newPage = False

                End If

                tableRow = table.AddRow

                tableCell = tableRow.AddCell
                tableCell.WidthPercentage = 10
                tableCell.BackColor = Color.White
                text = tableCell.AddText

                text.Style = textStyle
                ' Original and Remaining are converted to Decimal and shown with two decimals; the
                ' date uses the grid's "d" format.
                text.AddContent(dgvPreview.Rows(i).Cells("Date").FormattedValue.ToString)
                text.Alignment = TextAlignment.Left


                tableCell = tableRow.AddCell
                tableCell.WidthPercentage = 10
                tableCell.BackColor = Color.White
                text = tableCell.AddText

                text.Style = textStyle
                text.AddContent(dgvPreview.Rows(i).Cells("InvoiceNo").Value)
                text.Alignment = TextAlignment.Left


                tableCell = tableRow.AddCell
                tableCell.WidthPercentage = 10
                tableCell.BackColor = Color.White
                text = tableCell.AddText

                text.Style = textStyle
                text.AddContent(CDec(dgvPreview.Rows(i).Cells("OriginalAmount").Value).ToString("N2"))
                text.Alignment = TextAlignment.Left


                tableCell = tableRow.AddCell
                tableCell.WidthPercentage = 10
                tableCell.BackColor = Color.White
                text = tableCell.AddText

                text.Style = textStyle
                text.AddContent(CDec(dgvPreview.Rows(i).Cells("Remaining").Value).ToString("N2"))
                text.Alignment = TextAlignment.Left


                tableCell = tableRow.AddCell
                tableCell.WidthPercentage = 10
                tableCell.BackColor = Color.White
                text = tableCell.AddText

                text.Style = textStyle
                text.AddContent(dgvPreview.Rows(i).Cells("Days").Value.ToString)
                text.Alignment = TextAlignment.Left


                table.DropLayout()

                table.Width = 570
                table.Measure(page.Graphics)

                ' Same overflow rule as the statement: a row that pushes top plus height plus 80
                ' past 700 is removed and retried on a new page.
                If table.Top + table.Height + 80 > rowY Then

                    'reset row to restart at new page
                    i = i - 1

                    table.Rows.Remove(table.Rows.Size - 1)
                    table.DropLayout()
                    table.Width = 570
                    table.Measure(page.Graphics)
                    table.Draw(page.Graphics)


                    '//new page
                    page = doc.Pages.AddPage

                    newPage = True
                End If

            Next

            ' The caption placed under the last table comes from setCaptionText: age filter,
            ' invoice count and total.
            table.Draw(page.Graphics)
            Dim rowPosition As Integer = table.Top + table.Height + 5

            page.Graphics.Font = New Font("Arial", 7)
            page.Graphics.Brush = New Drawing.SolidBrush(Drawing.Color.Black)
            page.Graphics.DrawString(20, rowPosition + 7, Me.txtCaptionText.Text)

            '// numbers

            i = 0
            ' Footers are added after paging, numbered 1 to the page count on each page.
            prv = doc.Pages.Content.Size
            While i < prv
                page = doc.Pages.Content.Item(i)
                Dim nPos As Integer = CInt(page.Width / 3)
                i += 1
                page.Graphics.Font = New Font("Arial", 7)
                page.Graphics.Brush = New Drawing.SolidBrush(Drawing.Color.Black)
                If My.Settings.RegNo > "" Then
                    page.Graphics.DrawString(50, page.Height - 20, dtIndex.Rows(indx)("AccountID").ToString + "   Reg No: " + My.Settings.RegNo)
                Else
                    page.Graphics.DrawString(50, page.Height - 20, dtIndex.Rows(indx)("AccountID").ToString)
                End If
                If My.Settings.VatNo > "" Then
                    page.Graphics.DrawString(nPos + 100, page.Height - 20, "Tax No:  " + My.Settings.VatNo)
                End If
                page.Graphics.DrawString(page.Width - 80, page.Height - 20, "Page " + i.ToString + " of " + prv.ToString)
                page.Graphics.Flush()
            End While


            Dim stream As FileStream
            ' The file at this path is overwritten when it already exists, and the path stays in
            ' fullpath for opening and emailing.
            fullpath = filepath + "\" + filename + ".pdf"
            stream = New FileStream(fullpath, FileMode.Create, FileAccess.Write)
            Try
                doc.Generate(stream)
            Finally
                stream.Close()
            End Try
            ' Here the label holds only the file name, without the "file: " prefix the statement
            ' uses.
            lblPDFfilename.Text = filename + ".pdf"
        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to generate pdf  "
            WriteMsg(strMessage, ex.Message, True)
            Return False
        Finally
            If bmp IsNot Nothing Then bmp.Dispose()
            If ms IsNot Nothing Then ms.Dispose()
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Needs a PDF created in this session, so the filename label must differ from its placeholder
    ''' and fullpath must be set; sender and recipient come from the address rows the last PDF used.
    ''' </summary>
    Private Sub btneMail_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            If lblPDFfilename.Text = "pdf filename" Or lblPDFfilename.Text = "" Then
                MessageBox.Show("PDF file name not available", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If fullpath = "" Then
                MessageBox.Show("PDF file path not available", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            Dim mFrom As String = dtBadr.Rows(adrFr)("eMail").ToString
            Dim mTo As String = dtSadr.Rows(adrTo)("eMail").ToString
            ' Removes the seven-character "email: " label that btnCreatePDF adds to non-empty
            ' email fields.
            If mFrom.StartsWith("email: ") Then mFrom = mFrom.Substring(7)
            If mTo.StartsWith("email: ") Then mTo = mTo.Substring(7)
            If EMail.valid(mFrom) = False Then
                MessageBox.Show("Company email format incorrect", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If EMail.valid(mTo) = False Then
                MessageBox.Show("Supplier email format incorrect", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If My.Settings.MailServer = "" Then
                MessageBox.Show("Company Mail Server Not specified", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If


            ' The subject depends on the tab; on the Balances tab it stays empty.
            Dim MsgSubject As String = ""
            Dim tab1 As TabItem = TabControl1.SelectedItem
            If tab1.Name = "TabPageStatement" Then
                MsgSubject = "Statement"
            ElseIf tab1.Name = "TabPageInvoices" Then
                MsgSubject = "Outstanding Invoices"
            End If

            eMailInvoice(mFrom, mTo, MsgSubject, "file attachment " + lblPDFfilename.Text)

        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to create email data "
            WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Attaches the file at fullpath and sends through the configured server using the current
    ''' user's default credentials; after a send it updates the caption and appends a line to
    ''' emailLog-SupplierStatements.txt in filepath. Only FormatException is handled here; any other
    ''' exception reaches the handler in btneMail.
    ''' </summary>
    Private Sub eMailInvoice(ByVal MsgFrom As String, ByVal MsgTo As String, ByVal MsgSubject As String, ByVal MsgBody As String)
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' Disposing the message also disposes its attachment, which releases the PDF file.
            Using eml As New MailMessage(MsgFrom, MsgTo, MsgSubject, MsgBody)
            Dim attach As System.Net.Mail.Attachment
            attach = New System.Net.Mail.Attachment(fullpath)
            eml.Attachments.Add(attach)
            Using smtp As New SmtpClient(My.Settings.MailServer)
            smtp.UseDefaultCredentials = True
            smtp.Send(eml)
            End Using

            Dim tab1 As TabItem
            tab1 = TabControl1.SelectedItem
            If tab1.Name = "TabPageStatement" Then
                txtCaptionText.Text = "Supplier statement emailed"
            ElseIf tab1.Name = "TabPageInvoices" Then
                txtCaptionText.Text = "Outstanding Invoices emailed"
            End If

            ' The log is opened in append mode; each send adds a blank line, then the time, file
            ' label, sender and recipient.
            Dim writer1 As StreamWriter = New StreamWriter(filepath + "\emailLog-SupplierStatements.txt", True)
            writer1.WriteLine()
            writer1.WriteLine("{0}  {1}  {2}  {3}", Now, lblPDFfilename.Text, MsgFrom, MsgTo)
            writer1.Close()
            End Using

        Catch ex As System.FormatException
            WriteMsg(Me.Title & " - Unable to email", If(ex.InnerException IsNot Nothing, ex.InnerException.Message + "  ", "") + ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Reads one search per line from the file named after the page plus index99.txt in the
    ''' application folder; a missing file is reported through WriteMsg with False as its third
    ''' argument, unlike the other errors on this page.
    ''' </summary>
    Private Sub loadSearchHistory()
        Try
            Dim reader As New StreamReader(My.Application.Info.DirectoryPath + "\" + Me.Name + "index99.txt", True)
            Do While reader.Peek <> -1
                cmbSearchIndex.Items.Add(reader.ReadLine)
            Loop
            reader.Close()
        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - Unable to read saved values "
            WriteMsg(strMessage, ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Fill mode shares the grid width among visible columns by FillWeight; for the single-account
    ''' invoice view that is 80, 85, 100, 100 and 80, so Date takes 80 / 445, about 18 percent.
    ''' </summary>
    Private Sub setdgvPreview_Style()
        With Me.dgvPreview

            .EditMode = DataGridViewEditMode.EditOnEnter
            .BorderStyle = BorderStyle.None
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False

            .RowsDefaultCellStyle.BackColor = Color.White

            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black

            .BackgroundColor = SystemColors.Window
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

        End With
    End Sub


    ''' <summary>
    ''' Returns False when no account is selected or the row cannot be read. Otherwise it writes
    ''' "Row r of n" from the index row's Row and Count fields and the balance label from Prefix,
    ''' CurrencySymbol and Bal at two decimals; loadStatement and the statement PDF read lblBalance,
    ''' so this must run before them.
    ''' </summary>
    Private Function indexBinding() As Boolean
        lblRowCount.Text = "Row 0 of 0"
        Dim indx As Integer = cmbAccountIDs.SelectedIndex
        If indx < 0 Then Exit Function
        Try
            lblRowCount.Text = "Row " + dtIndex.Rows(indx)("Row").ToString + " of " + dtIndex.Rows(indx)("Count").ToString

            lblBalance.Text = "Balance: " + dtIndex.Rows(indx)("Prefix") + " " + dtIndex.Rows(indx)("CurrencySymbol") + " " + CDec(dtIndex.Rows(indx)("Bal")).ToString("N2")
        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to read account index  "
            WriteMsg(strMessage, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' dir 0 fetches the batch before the first combo entry and dir 1 the batch after the last,
    ''' keyed on AccountID in ID mode or AccountName in name mode; an empty result leaves the
    ''' current batch untouched.
    ''' </summary>
    Private Function loadNext(ByVal dir As Integer) As Boolean
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim PL As rem_gen.IadminSupplier
            PL = DirectCast(Activator.GetObject(GetType(rem_gen.IadminSupplier), locationURI), rem_gen.IadminSupplier)

            Dim dt As New DataTable
            Dim cmbpos As Integer = 0
            Dim idx As Integer = cmbAccountIDs.SelectedIndex
            If idx < 0 Then Exit Function
            If dir = 0 Then
                cmbpos = 0
            Else
                cmbpos = cmbAccountIDs.Items.Count - 1
            End If

            If chkSearchBy.IsChecked = False Then

                dt = PL.indexNext(dtIndex.Rows(cmbpos)("AccountID"), dir, 0, My.Settings.UserID, m_UserS).Copy

            ElseIf chkSearchBy.IsChecked = True Then

                dt = PL.indexNext(dtIndex.Rows(cmbpos)("AccountName"), dir, 1, My.Settings.UserID, m_UserS).Copy
            End If


            If dt.Rows.Count > 0 Then
                Dim r As DataRow
                lf = 0
                ' lf is 0 while the table and combo are rebuilt so clearing and adding items loads
                ' nothing; it is set to 1 before the selection below, so that selection fires
                ' cmbAccountIDs_SelectionChanged and loads the tab.
                dtIndex.Clear()

                dtIndex = dt.Clone
                Dim j As Integer = 0
                cmbAccountIDs.Items.Clear()
                For Each r In dt.Rows
                    dtIndex.ImportRow(r)
                    ' Combo entries here come from cmbStringFormat.getItem, while findIndex builds
                    ' them as "ID  -  Name".
                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(j, r("AccountID"), r("AccountName"), ""))
                    j += 1
                Next
                lf = 1
                ' Moving forward selects the first entry of the new batch and moving back selects
                ' its last, so stepping carries on in the same direction.
                If dir = 1 Then
                    cmbAccountIDs.SelectedIndex = 0
                ElseIf dir = 0 Then
                    cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1
                End If
                dtIndex.AcceptChanges()
            End If
        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to load index "
            WriteMsg(strMessage, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Searches with whatever is typed or chosen in the history combo.
    ''' </summary>
    Private Sub btnIndexFind_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.findIndex(cmbSearchIndex.Text)
    End Sub

    ''' <summary>
    ''' Escape or Return starts a search with the combo's text and marks the key handled.
    ''' </summary>
    Private Sub cmbSearchIndex_Keydown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Return Then
            Me.findIndex(cmbSearchIndex.Text)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Choosing a history entry runs a search for it, except while lf is 0 during code-driven
    ''' refills.
    ''' </summary>
    Private Sub cmbSearchIndex_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If lf = 0 Then Exit Sub

        If e.AddedItems.Count > 0 Then
            findIndex(e.AddedItems(0).ToString)
        End If
        e.Handled = True
    End Sub


    'loads numbered range of account ids
    Private Sub cmbAccountIDs_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' indexBinding runs first so lblBalance is current before loadPage builds captions from
        ' it.
        If lf = 0 Then Exit Sub
        indexBinding()
        Dim tabCtrl As TabItem
        tabCtrl = TabControl1.SelectedItem
        loadPage(tabCtrl.Name.ToString)

        e.Handled = True
    End Sub
    ''' <summary>
    ''' Searches with the account combo's current text.
    ''' </summary>
    Private Sub btnGoIndex_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.findIndex(cmbAccountIDs.Text)
    End Sub
    Private Sub cmbAccountIDs_Keydown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Return Then
            Me.findIndex(cmbAccountIDs.Text)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Name mode passes the text as it is; ID mode accepts only numeric text, so "12a" is rejected
    ''' with a message before any service call. On a hit the batch, history and combo are rebuilt;
    ''' on a miss a message is shown and the current batch stays.
    ''' </summary>
    Private Sub findIndex(ByVal FindString As String)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            Dim PL As rem_gen.IadminSupplier
            PL = DirectCast(Activator.GetObject(GetType(rem_gen.IadminSupplier), locationURI), rem_gen.IadminSupplier)
            Dim dt As New DataTable

            If chkSearchBy.IsChecked Then
                dt = PL.indexFind(1, FindString, 1, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = False Then
                If IsNumeric(FindString) = False Then
                    MessageBox.Show("Value must be a whole number", "Index Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                Else
                    dt = PL.indexFind(0, FindString, 1, My.Settings.UserID, m_UserS).Copy
                End If
            End If
            If dt.Rows.Count > 0 Then
                dtIndex.Clear()

                dtIndex = dt.Copy
                ' The first entry is selected while lf is 0, so the selection handler loads
                ' nothing; indexBinding and loadPage are then called once explicitly.
                lf = 0


                ' The search moves to the front of the history with any duplicate removed, so each
                ' value appears once, newest first.
                If cmbSearchIndex.Items.Contains(FindString) Then
                    cmbSearchIndex.Items.Remove(FindString)
                End If
                cmbSearchIndex.Items.Insert(0, FindString)
                cmbSearchIndex.Text = ""

                cmbAccountIDs.Items.Clear()
                Dim j As Integer

                For j = 0 To dtIndex.Rows.Count - 1
                    cmbAccountIDs.Items.Add(dtIndex.Rows(j)("AccountID").ToString + "  -  " + dtIndex.Rows(j)("AccountName"))
                Next
                If cmbAccountIDs.Items.Count > 0 Then cmbAccountIDs.SelectedIndex = 0
                lf = 1
                indexBinding()
                Dim tabCtrl As TabItem
                tabCtrl = TabControl1.SelectedItem
                loadPage(tabCtrl.Name.ToString)
                Exit Sub
            Else
                MessageBox.Show("Account not found.", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to find value "
            WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub

    'loads previous account id records
    Private Sub btnIndexPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Within the batch this steps one entry back; at the first entry it fetches the previous
        ' batch from the service.
        If cmbAccountIDs.SelectedIndex > 0 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex - 1
        ElseIf cmbAccountIDs.SelectedIndex = 0 Then
            loadNext(0)
        End If
    End Sub
    'loads next account id records
    Private Sub btnIndexNext_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Within the batch this steps one entry forward; at the last entry it fetches the next
        ' batch.
        If cmbAccountIDs.SelectedIndex < cmbAccountIDs.Items.Count - 1 Then

            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex + 1
        ElseIf cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1 Then
            loadNext(1)
        End If
    End Sub

    Private Sub btnModifyAddresses_Click(sender As Object, e As System.EventArgs)
        ' Edits made in the address dialog take effect on the next PDF, because btnCreatePDF
        ' reloads the addresses each time.
        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim indexpos As Integer = cmbAccountIDs.SelectedIndex
        If indexpos < 0 Then Exit Sub
        Dim frmAdr As New frmAdrDetailsDLG()
        frmAdr.UserID = My.Settings.UserID
        frmAdr.UserS = m_UserS
        frmAdr.AccountID = dtIndex.Rows(indexpos)("AccountID")
        frmAdr.AccountName = dtIndex.Rows(indexpos)("AccountName")
        frmAdr.EntityType = 2 'suppliers
        frmAdr.ShowDialog()
        If frmAdr.DialogResult = Windows.Forms.DialogResult.OK Then
        End If
        frmAdr.Dispose()
    End Sub

    'tabctrl functions
    Private Sub TabControl1_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Switching tabs reloads the grid for the new tab, except while lf is 0.
        If lf = 0 Then Exit Sub
        Dim tabCtrl As TabItem
        tabCtrl = TabControl1.SelectedItem
        loadPage(tabCtrl.Name.ToString)
        e.Handled = True
    End Sub
    Private Sub loadPage(ByVal tabname As String)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Select Case tabname
            Case "TabPageStatement"
                chkShowAll.IsChecked = False
                loadStatement()

            Case "TabPageInvoices"
                getOsInvoices()

            Case "TabPageBalances"
                txtCaptionText.Text = "Status"
                dgvPreview.Columns.Clear()

                loadBalanceRpt()

                chkShowAll.IsChecked = True

        End Select
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Reloads the current tab; on the Statement tab loadPage clears show-all again straight away.
    ''' </summary>
    Private Sub chkShowAll_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If lf = 0 Then Exit Sub
        Dim tabCtrl As TabItem
        tabCtrl = TabControl1.SelectedItem
        loadPage(tabCtrl.Name.ToString)

    End Sub

    'TabPageInvoiceLines 
    Private Sub RadioODaysMore_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The age radio buttons reload the current tab, and on the Invoices tab the new day filter
        ' takes effect.
        Dim tabCtrl As TabItem
        tabCtrl = TabControl1.SelectedItem
        loadPage(tabCtrl.Name.ToString)
    End Sub
    Private Sub Radio30DaysMore_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tabCtrl As TabItem
        tabCtrl = TabControl1.SelectedItem
        loadPage(tabCtrl.Name.ToString)
    End Sub
    Private Sub Radio60DaysMore_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tabCtrl As TabItem
        tabCtrl = TabControl1.SelectedItem
        loadPage(tabCtrl.Name.ToString)
    End Sub
    Private Sub Radio90DaysMore_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tabCtrl As TabItem
        tabCtrl = TabControl1.SelectedItem
        loadPage(tabCtrl.Name.ToString)
    End Sub

    'dgvPreview
    Private Sub dgvPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPreview.Click

    End Sub

    Private Sub dgvPreview_Sorted(sender As Object, e As System.EventArgs) Handles dgvPreview.Sorted
    End Sub

    ''' <summary>
    ''' On the Statement tab a double-click re-runs the search for the current account; on the
    ''' Invoices tab it opens the selected invoice's lines.
    ''' </summary>
    Private Sub dgvPreview_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPreview.DoubleClick
        If Me.dgvPreview.SelectedRows.Count = 0 Then
            Exit Sub
        End If

        Dim TabCtrl As TabItem
        TabCtrl = Me.TabControl1.SelectedItem

        If TabCtrl.Name = "TabPageStatement" Then
            ' lf is held at 0 while the search text is set, so the history combo's handler does
            ' not start a search of its own before the explicit call below.
            lf = 0
            Me.cmbSearchIndex.Text = dtIndex.Rows(Me.cmbAccountIDs.SelectedIndex)(If(chkSearchBy.IsChecked.GetValueOrDefault(), "AccountName", "AccountID")).ToString
            lf = 1
            Me.findIndex(Me.cmbSearchIndex.Text)
        ElseIf TabCtrl.Name = "TabPageInvoices" Then
            ' These cells are read even when their columns are hidden in single-account mode,
            ' because hidden bound columns still hold their values.
            Dim AccountName As String = (Me.dgvPreview.SelectedRows(0).Cells("AccountName").Value)
            Dim InvoiceNo As String = (Me.dgvPreview.SelectedRows(0).Cells("InvoiceNo").Value)
            Dim AccountID As Integer = (Me.dgvPreview.SelectedRows(0).Cells("AccountID").Value)
            Dim Ledger As String = "PL"
            loadInvoiceDetails(InvoiceNo, AccountID, Ledger, AccountName)
        End If
    End Sub
    ''' <summary>
    ''' Tax, shipping, remaining and net are multiplied by the row's ConversionRate and rounded to
    ''' four decimals, for example Remaining 50 at rate 1.25 gives 62.5000; the hidden Shipping,
    ''' Tax, Net and ConversionRate columns from setdgvInvoiceColumns must be present.
    ''' </summary>
    Private Sub loadInvoiceDetails(ByVal InvoiceNo As String, ByVal AccountID As Integer, ByVal Ledger As String, ByVal AccountName As String)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim dlg As New frmInvoiceLinesDLG()

        dlg.InvoiceNo = InvoiceNo
        dlg.AccountID = AccountID
        dlg.UserID = My.Settings.UserID
        dlg.UserS = m_UserS

        dlg.shipping = Decimal.Round(Me.dgvPreview.SelectedRows(0).Cells("Shipping").Value * Me.dgvPreview.SelectedRows(0).Cells("ConversionRate").Value, 4)
        dlg.tax = Decimal.Round(Me.dgvPreview.SelectedRows(0).Cells("Tax").Value * Me.dgvPreview.SelectedRows(0).Cells("ConversionRate").Value, 4)
        dlg.Remaining = Decimal.Round(Me.dgvPreview.SelectedRows(0).Cells("Remaining").Value * Me.dgvPreview.SelectedRows(0).Cells("ConversionRate").Value, 4)
        dlg.netValue = Decimal.Round(Me.dgvPreview.SelectedRows(0).Cells("Net").Value * Me.dgvPreview.SelectedRows(0).Cells("ConversionRate").Value, 4)
        dlg.Ledger = Ledger
        dlg.InvoiceDate = Me.dgvPreview.SelectedRows(0).Cells("Date").Value
        dlg.Text = "Account:  " + AccountName + "      Invoice No " + InvoiceNo
        dlg.AccountName = AccountName
        dlg.ShowDialog()
        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
        End If
        dlg.Dispose()
    End Sub
    ''' <summary>
    ''' Returns False, its default, when the index is empty, lf is 0 or no account is selected; the
    ''' day filter 0, 30, 60 or 90 from the radio buttons goes in intEntity, and AccountID 0 asks
    ''' for every supplier when show-all is ticked.
    ''' </summary>
    Private Function getOsInvoices() As Boolean
        If dtIndex.Rows.Count = 0 Then Exit Function
        If lf = 0 Then Exit Function
        Dim filterDays As Integer

        Dim indx As Integer
        Dim CurrSymbol As String

        Dim rowcount As Integer

        Try
            dsInvoices.Clear()

            Dim intr As rem_gen.Ipj = DirectCast(Activator.GetObject(GetType(rem_gen.Ipj), locationURI), rem_gen.Ipj)

            indx = cmbAccountIDs.SelectedIndex
            If indx < 0 Then Exit Function
            Dim inc As New rem_gen.glExtTransactionsdata

            If RadioODaysMore.IsChecked Then
                filterDays = 0
            ElseIf Radio30DaysMore.IsChecked Then
                filterDays = 30
            ElseIf Radio60DaysMore.IsChecked Then
                filterDays = 60
            ElseIf Radio90DaysMore.IsChecked Then
                filterDays = 90
            End If

            CurrSymbol = dtIndex.Rows(indx)("CurrencySymbol")
            inc.intEntity = filterDays
            rowcount = 0

            If chkShowAll.IsChecked Then inc.AccountID = 0 Else inc.AccountID = dtIndex.Rows(indx)("AccountID")
            dsInvoices = intr.loadOsInvoices(inc, My.Settings.UserID, m_UserS).Copy
            If dsInvoices.Tables.Count = 0 Then Return Nothing

            'hidden

            dsInvoices.Tables(0).Columns("TransactionID").ColumnMapping = MappingType.Hidden
            ' TransactionID, Tax and Shipping get the Hidden column mapping; the grid's columns
            ' still come only from setdgvInvoiceColumns.
            dsInvoices.Tables(0).Columns("Tax").ColumnMapping = MappingType.Hidden
            dsInvoices.Tables(0).Columns("Shipping").ColumnMapping = MappingType.Hidden
            ' Columns are cleared and rebuilt on every load, so the invoice layout replaces
            ' whatever the previous tab left in the grid.
            Me.dgvPreview.Columns.Clear()
            setdgvInvoiceColumns()

            ' For one supplier the account columns are hidden but still bound, so the double-click
            ' handler can still read them.
            If chkShowAll.IsChecked = False Then
                dgvPreview.Columns("AccountID").Visible = False
                dgvPreview.Columns("AccountName").Visible = False
            End If

            'bind data
            Me.dgvPreview.DataSource = dsInvoices.Tables(0)

        Catch ex As Exception
            Dim strMessage As String = Me.Title & ",  Error - unable to load outstanding invoice details   "
            WriteMsg(strMessage, ex.Message, True)
            Return False
        End Try
        ' The caption is only rebuilt after a successful load.
        setCaptionText()
        Return True
    End Function

    ''' <summary>
    ''' AutoGenerateColumns is switched off again because loadBalanceRpt turns it on; the visible
    ''' columns share width by FillWeight, so Name at 130 is widest.
    ''' </summary>
    Private Sub setdgvInvoiceColumns()
        With Me.dgvPreview

            .AutoGenerateColumns = False

            Dim column5 As New DataGridViewTextBoxColumn
            column5.DataPropertyName = "Date"
            column5.Name = "Date"
            column5.HeaderText = "Date"
            column5.DefaultCellStyle.Format = "d"
            column5.FillWeight = 80
            .Columns.Add(column5)

            Dim column1 As New DataGridViewTextBoxColumn
            column1.DataPropertyName = "AccountID"
            column1.Name = "AccountID"
            column1.HeaderText = "Account"
            column1.FillWeight = 80
            .Columns.Add(column1)

            Dim column2 As New DataGridViewTextBoxColumn
            column2.DataPropertyName = "AccountName"
            column2.Name = "AccountName"
            column2.HeaderText = "Name"
            column2.FillWeight = 130
            .Columns.Add(column2)

            Dim column10 As New DataGridViewTextBoxColumn
            column10.DataPropertyName = "InvoiceNo"
            column10.Name = "InvoiceNo"
            column10.HeaderText = "Invoice"
            column10.FillWeight = 85
            .Columns.Add(column10)

            Dim column3 As New DataGridViewTextBoxColumn
            column3.DataPropertyName = "OriginalAmount"
            column3.Name = "OriginalAmount"
            column3.HeaderText = "Original"
            column3.FillWeight = 100
            .Columns.Add(column3)

            Dim column4 As New DataGridViewTextBoxColumn
            column4.DataPropertyName = "Remaining"
            column4.Name = "Remaining"
            column4.HeaderText = "Remaining"
            column4.FillWeight = 100
            .Columns.Add(column4)

            Dim column6 As New DataGridViewTextBoxColumn
            column6.DataPropertyName = "Days"
            column6.Name = "Days"
            column6.HeaderText = "Days"
            column6.FillWeight = 80
            .Columns.Add(column6)

            '**************** secondary columns ******************************
            Dim column6a As New DataGridViewTextBoxColumn
            ' These secondary columns are bound but hidden; setCaptionText and loadInvoiceDetails
            ' read their values.
            column6a.DataPropertyName = "ConversionRate"
            column6a.Name = "ConversionRate"
            column6a.HeaderText = "Rate"
            column6a.Visible = False
            .Columns.Add(column6a)

            Dim column7a As New DataGridViewTextBoxColumn
            column7a.DataPropertyName = "Tax"
            column7a.Name = "Tax"
            column7a.Visible = False
            .Columns.Add(column7a)

            Dim column7b As New DataGridViewTextBoxColumn
            column7b.DataPropertyName = "Shipping"
            column7b.Name = "Shipping"
            column7b.Visible = False
            .Columns.Add(column7b)

            Dim column7c As New DataGridViewTextBoxColumn
            column7c.DataPropertyName = "Net"
            column7c.Name = "Net"
            column7c.Visible = False
            .Columns.Add(column7c)

        End With

    End Sub
    ''' <summary>
    ''' For one supplier the Remaining values are summed as they are and shown with that account's
    ''' currency symbol; for all suppliers each one is divided by its ConversionRate and shown with
    ''' the settings symbol, so 110 at rate 1.1 plus 50 at rate 1 gives 150.00.
    ''' </summary>
    Private Sub setCaptionText()
        Dim RemaingBalance As Decimal
        Dim CurrSymbol As String
        Dim FilterDays As Integer
        Dim Rowcount As Integer
        Try
            CurrSymbol = My.Settings.CurrencySymbol

            If RadioODaysMore.IsChecked Then
                FilterDays = 0
            ElseIf Radio30DaysMore.IsChecked Then
                FilterDays = 30
            ElseIf Radio60DaysMore.IsChecked Then
                FilterDays = 60
            ElseIf Radio90DaysMore.IsChecked Then
                FilterDays = 90
            End If

            If Not chkShowAll.IsChecked Then
                For i As Integer = 0 To dgvPreview.Rows.Count - 1
                    RemaingBalance = dgvPreview.Rows(i).Cells("Remaining").Value + RemaingBalance
                Next

                CurrSymbol = dtIndex.Rows(cmbAccountIDs.SelectedIndex)("CurrencySymbol")
            Else
                For i As Integer = 0 To dgvPreview.Rows.Count - 1
                    RemaingBalance = dgvPreview.Rows(i).Cells("Remaining").Value / dgvPreview.Rows(i).Cells("ConversionRate").Value + RemaingBalance
                Next
            End If


            ' For example "More than days: 30   Invoices: 2    Total: S 150.00", where S is the
            ' chosen symbol.
            txtCaptionText.Text = "More than days: " + FilterDays.ToString + "   " + "Invoices: " + dgvPreview.Rows.Count.ToString + "    Total: " + CurrSymbol + " " + RemaingBalance.ToString("N2")

        Catch ex As Exception
            Dim strMessage As String = Me.Title & ",  Error - unable to read outstanding invoice balance totals   "
            WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub

    'tab Statement - account
    Private Sub chkShowLastZeroBal_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Reloads the current tab so the zero-balance option applies at once.
        Dim tabCtrl As TabItem
        tabCtrl = TabControl1.SelectedItem
        loadPage(tabCtrl.Name.ToString)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' The range runs from the first day of the from-month at 00:00:00 to the last day of the
    ''' till-month at 23:59:59, so the day part of both pickers is ignored and a February in a leap
    ''' year ends on day 29.
    ''' </summary>
    Private Sub loadStatement()
        Try
            Dim indx As Integer


            dsInvoices.Clear()
            Dim bus As rem_gen.IplBalanceLogload = DirectCast(Activator.GetObject(GetType(rem_gen.IplBalanceLogload), locationURI), rem_gen.IplBalanceLogload)

            Dim inc As New rem_gen.glExtTransactionsdata
            inc.fromDate = New Date(wfdateTimeFromPicker.Value.Year, wfdateTimeFromPicker.Value.Month, 1, 0, 0, 0)
            inc.tillDate = New Date(wfdateTimeTillPicker.Value.Year, wfdateTimeTillPicker.Value.Month, _
                                    Date.DaysInMonth(wfdateTimeTillPicker.Value.Year, wfdateTimeTillPicker.Value.Month), 23, 59, 59)
            If chkShowLastZeroBal.IsChecked Then
                ' intEntity is 1 when the last-zero-balance box is ticked and 0 otherwise.
                inc.intEntity = 1
            Else
                inc.intEntity = 0
            End If
            indx = cmbAccountIDs.SelectedIndex
            If indx < 0 Then Exit Sub
            inc.AccountID = dtIndex.Rows(indx)("AccountID")
            dsInvoices = bus.loadAccountBalanceLogSu(inc, My.Settings.UserID, m_UserS).Copy
            ' The statement columns are rebuilt before binding, so the layout does not depend on
            ' the previous tab.
            Me.dgvPreview.Columns.Clear()

            setdgvStatementColumns()

            Me.dgvPreview.DataSource = dsInvoices.Tables(0)

            Dim j As Integer
            ' Zero Dr or Cr values are blanked and all others rewritten with four decimals;
            ' Balance becomes the hidden prefix, two spaces and BalanceDec, so BalanceDec 1234.5
            ' with prefix P reads "P  1,234.5000".
            For j = 0 To dgvPreview.Rows.Count - 1
                If dgvPreview.Rows(j).Cells("Dr").Value = 0 Then
                    dgvPreview.Rows(j).Cells("Dr").Value = ""
                End If
                If dgvPreview.Rows(j).Cells("Cr").Value = 0 Then
                    dgvPreview.Rows(j).Cells("Cr").Value = ""
                End If
                If dgvPreview.Rows(j).Cells("Dr").Value <> "" Then dgvPreview.Rows(j).Cells("Dr").Value = CDec(dgvPreview.Rows(j).Cells("Dr").Value).ToString("N4")
                If dgvPreview.Rows(j).Cells("Cr").Value <> "" Then dgvPreview.Rows(j).Cells("Cr").Value = CDec(dgvPreview.Rows(j).Cells("Cr").Value).ToString("N4")
                dgvPreview.Rows(j).Cells("Balance").Value = dgvPreview.Rows(j).Cells("BalancePrefix").Value + "  " + CDec(dgvPreview.Rows(j).Cells("BalanceDec").Value).ToString("N4")
            Next
            ' The caption names the from and till months and years and appends lblBalance, so it
            ' shows whatever indexBinding last wrote.
            txtCaptionText.Text = "from " & glPeriods.returnMonthName(wfdateTimeFromPicker.Value.Month) + " " & wfdateTimeFromPicker.Value.Year.ToString & " to " & glPeriods.returnMonthName(wfdateTimeTillPicker.Value.Month) + " " & wfdateTimeTillPicker.Value.Year.ToString & "   " & lblBalance.Text

        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to load supplier statement  "
            WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' BalancePrefix and BalanceDec are bound but hidden; loadStatement builds the visible Balance
    ''' text from them.
    ''' </summary>
    Private Sub setdgvStatementColumns()

        With Me.dgvPreview
            .AutoGenerateColumns = False

            Dim column5 As New DataGridViewTextBoxColumn
            column5.DataPropertyName = "Date"
            column5.Name = "Date"
            column5.HeaderText = "Date"
            column5.DefaultCellStyle.Format = "d"
            .Columns.Add(column5)

            Dim column1 As New DataGridViewTextBoxColumn
            column1.DataPropertyName = "Reference"
            column1.Name = "Reference"
            column1.HeaderText = "Reference"
            .Columns.Add(column1)

            Dim column2 As New DataGridViewTextBoxColumn
            column2.DataPropertyName = "Dr"
            column2.Name = "Dr"
            column2.HeaderText = "Dr"
            .Columns.Add(column2)

            Dim column4 As New DataGridViewTextBoxColumn
            column4.DataPropertyName = "Cr"
            column4.Name = "Cr"
            column4.HeaderText = "Cr"
            .Columns.Add(column4)

            Dim column3 As New DataGridViewTextBoxColumn
            column3.DataPropertyName = "Balance"
            column3.Name = "Balance"
            column3.HeaderText = "Balance"
            .Columns.Add(column3)

            'not visible
            Dim column6 As New DataGridViewTextBoxColumn
            column6.DataPropertyName = "BalancePrefix"
            column6.Name = "BalancePrefix"
            column6.Visible = False
            .Columns.Add(column6)

            Dim column7 As New DataGridViewTextBoxColumn
            column7.DataPropertyName = "BalanceDec"
            column7.Name = "BalanceDec"
            column7.Visible = False
            .Columns.Add(column7)
        End With
    End Sub

    'tab Balance reports - debit balances
    Private Sub chkShowDebitBalances_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Switching between debit and credit balances reloads the current tab.
        Dim tabCtrl As TabItem
        tabCtrl = TabControl1.SelectedItem
        loadPage(tabCtrl.Name.ToString)
    End Sub
    Private Sub loadBalanceRpt()

        Try
            Me.dgvPreview.AutoGenerateColumns = True

            Dim bs As rem_gen.IsuppReports
            bs = DirectCast(Activator.GetObject(GetType(rem_gen.IsuppReports), locationURI), rem_gen.IsuppReports)

            If verifyDecimal.valid(txtBalanceRpt.Text) = False Then
                txtBalanceRpt.Text = 0
            End If

            If chkShowDebitBalances.IsChecked = False Then
                Me.dgvPreview.DataSource = bs.indexRptByBalance(CDec(txtBalanceRpt.Text), 2, My.Settings.UserID, m_UserS).Tables(0)
            Else
                Me.dgvPreview.DataSource = bs.indexRptByBalance(CDec(txtBalanceRpt.Text), 1, My.Settings.UserID, m_UserS).Tables(0)
            End If
            dgvPreview.Columns("ConversionRate").Visible = False

            If chkShowDebitBalances.IsChecked = False Then
                txtCaptionText.Text = "Credit Balances Exceeding " + My.Settings.CurrencySymbol + " " + txtBalanceRpt.Text + " - Supplier Records: " + dgvPreview.Rows.Count.ToString
            Else
                txtCaptionText.Text = "Debit Balances Exceeding " + My.Settings.CurrencySymbol + " " + txtBalanceRpt.Text + " - Supplier Records: " + dgvPreview.Rows.Count.ToString
            End If

        Catch ex As Exception
            Dim strMessage As String = Me.Title & " , Error  - unable to load balance report "
            WriteMsg(strMessage, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Reloads the current tab with the current dates, threshold and filters.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tabCtrl As TabItem
        tabCtrl = TabControl1.SelectedItem
        loadPage(tabCtrl.Name.ToString)
    End Sub

    ''' <summary>
    ''' Search history and registry settings are written when the page unloads.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As Object, ByVal e As System.EventArgs)
        saveIndexes()
    End Sub

    ''' <summary>
    ''' Moves the current account's key to the front of the history and writes at most 25 entries,
    ''' overwriting the file; then each registry value is saved in its own Try, creating the key
    ''' under HKEY_CURRENT_USER\Software when it is missing.
    ''' </summary>
    Private Sub saveIndexes()
        Try
            Dim sti As String = "0"
            Dim indx As Integer = cmbAccountIDs.SelectedIndex
            If indx >= 0 Then
                If chkSearchBy.IsChecked = False Then
                    ' The key saved follows the search mode: AccountID in ID mode, AccountName in
                    ' name mode.
                    sti = dtIndex.Rows(indx)("AccountID")
                ElseIf chkSearchBy.IsChecked = True Then
                    sti = dtIndex.Rows(indx)("AccountName")
                End If
                If cmbSearchIndex.Items.Contains(sti) Then
                    cmbSearchIndex.Items.Remove(sti)
                End If
                cmbSearchIndex.Items.Insert(0, sti)
            End If

            indx = 0
            If cmbSearchIndex.Items.Count > 0 Then
                Dim writer1 As StreamWriter = New StreamWriter(My.Application.Info.DirectoryPath + "\" + Me.Name + "index99.txt", False)
                For Each sSearch As String In cmbSearchIndex.Items
                    If sSearch > "" Then
                        writer1.WriteLine(sSearch)
                    End If
                    indx += 1
                    ' The counter also counts empty entries that are skipped, so fewer than 25
                    ' lines may be written.
                    If indx = 25 Then
                        Exit For
                    End If
                Next
                writer1.Close()
            End If
        Catch ex As Exception

        End Try
        Try
            ' CInt of True is -1, so "filter" is stored as "-1" or "0", and Page_Loaded reads any
            ' non-zero value as checked.
            Dim iSearch As Integer = CInt(chkSearchBy.IsChecked)

            ' Settings live under HKEY_CURRENT_USER\SOFTWARE\Beltevex\<page name>. The key is
            ' created on the first save.
            Dim rkApp As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            ' Make a key under Software\AppName registry tree, if it already does not exist
            If rkApp Is Nothing Then

                ' The missing key is created step by step, the company folder first and then the
                ' page's own key, and all three handles are closed after the write.
                Dim rkSft As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                ' Add your Organization key to software registry tree
                Dim rkOrg As RegistryKey = rkSft.CreateSubKey("Beltevex")
                ' Add your application key to organization registry tree
                Dim rkSubKey As RegistryKey = rkOrg.CreateSubKey(Me.Name)
                ' Persist registry data to your created key
                rkSubKey.SetValue("filter", iSearch.ToString)
                rkSubKey.Close()
                rkOrg.Close()
                rkSft.Close()
            Else
                rkApp.SetValue("filter", iSearch.ToString)
                rkApp.Close()
            End If
        Catch ex As Exception

        End Try
        Try
            Dim rkApp As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            ' Make a key under Software\AppName registry tree, if it already does not exist
            If rkApp Is Nothing Then
                Dim rkSft As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                ' Add your Organization key to software registry tree
                Dim rkOrg As RegistryKey = rkSft.CreateSubKey("Beltevex")
                ' Add your application key to organization registry tree
                Dim rkSubKey As RegistryKey = rkOrg.CreateSubKey(Me.Name)
                ' Persist registry data to your created key
                rkSubKey.SetValue("filepath", filepath)
                rkSubKey.Close()
                rkOrg.Close()
                rkSft.Close()
            Else
                rkApp.SetValue("filepath", filepath)
                rkApp.Close()
            End If
        Catch ex As Exception

        End Try
        Try
            Dim rkApp As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            ' Make a key under Software\AppName registry tree, if it already does not exist
            If rkApp Is Nothing Then
                Dim rkSft As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                ' Add your Organization key to software registry tree
                Dim rkOrg As RegistryKey = rkSft.CreateSubKey("Beltevex")
                ' Add your application key to organization registry tree
                Dim rkSubKey As RegistryKey = rkOrg.CreateSubKey(Me.Name)
                ' Persist registry data to your created key
                rkSubKey.SetValue("balance", txtBalanceRpt.Text)
                rkSubKey.Close()
                rkOrg.Close()
                rkSft.Close()
            Else
                rkApp.SetValue("balance", txtBalanceRpt.Text)
                rkApp.Close()
            End If
        Catch ex As Exception

        End Try
        Try
            Dim rkApp As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            ' Make a key under Software\AppName registry tree, if it already does not exist
            If rkApp Is Nothing Then
                Dim rkSft As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                ' Add your Organization key to software registry tree
                Dim rkOrg As RegistryKey = rkSft.CreateSubKey("Beltevex")
                ' Add your application key to organization registry tree
                Dim rkSubKey As RegistryKey = rkOrg.CreateSubKey(Me.Name)
                ' Persist registry data to your created key
                rkSubKey.SetValue("fromDate", Me.wfdateTimeFromPicker.Value.ToString)
                rkSubKey.Close()
                rkOrg.Close()
                rkSft.Close()
            Else
                ' The from date is stored with ToString in the current culture and parsed back by
                ' CDate on load; the till date is not saved.
                rkApp.SetValue("fromDate", Me.wfdateTimeFromPicker.Value.ToString)
                rkApp.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BackKey_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)

    End Sub


End Class
