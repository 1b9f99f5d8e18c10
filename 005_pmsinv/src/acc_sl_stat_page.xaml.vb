Imports System.Drawing
Imports System.IO
Imports System.IO.Stream
Imports System.Windows.Controls
Imports System.Windows.Forms


Partial Public Class acc_sl_stat_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Current block of account index rows returned by the server; row N corresponds to item N of
    ''' cmbAccountIDs, so every handler uses cmbAccountIDs.SelectedIndex directly as a row index
    ''' here.
    ''' </summary>
    Private dtIndex As New DataTable
    ''' <summary>
    ''' Session value passed with every server and dialog call on this page; it is only ever set
    ''' through the UserS property.
    ''' </summary>
    Dim m_UserS As String

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & _
                             "://" & _
                             My.Settings.ConnectServer.ToString & _
                             ":" & My.Settings.ConnectPort.ToString & "/" & "SrvMgr"
    ''' <summary>
    ''' Index of the next grid row to print; dgvPreview_Print advances it across PrintPage calls,
    ''' and setdgvPreview_Print resets it to 0 before each print job.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Printed page counter for the footer, reset with lp before each job and incremented once per
    ''' PrintPage call.
    ''' </summary>
    Dim pc As Integer
    ''' <summary>
    ''' Load flag: 0 makes the selection, tab and Show All handlers return early, 1 lets them reload
    ''' data; it stays 0 until Page_Loaded sets it just before the first search.
    ''' </summary>
    Dim lf As Integer = 0
    Dim TotalInvoices As Decimal
    ''' <summary>
    ''' Folder where PDFs and the email log are written; restored from the registry on load, changed
    ''' by btnFilePath_Click and saved again on unload.
    ''' </summary>
    Dim filepath As String = ""
    ''' <summary>
    ''' Full path of the last PDF written by either SaveAsPDF function; stays empty until one
    ''' succeeds, which is what btnPDFOpen_Click and btneMail_Click check.
    ''' </summary>
    Dim fullpath As String = ""
    ''' <summary>
    ''' Result set shared by the statement and outstanding-invoice loaders; whichever ran last
    ''' supplies the grid's data source.
    ''' </summary>
    Dim dsInvoices As New DataSet
    ''' <summary>
    ''' Row indexes of the "Accounts" address inside dtBadr (company, adrFr) and dtCadr (customer,
    ''' adrTo), set by btnCreatePDF_Click and reused by the PDF builders and the email step.
    ''' </summary>
    Dim adrFr As Integer
    Dim adrTo As Integer
    ''' <summary>
    ''' Customer and company address tables loaded for the selected account when a PDF is made;
    ''' their tel, fax, email and contact fields are rewritten with label prefixes, which is why
    ''' plainEMail strips "email: " before sending.
    ''' </summary>
    Dim dtCadr As New DataTable
    Dim dtBadr As New DataTable

    ''' <summary>
    ''' Must be set before the page loads, because Page_Loaded already runs a server search that
    ''' sends m_UserS.
    ''' </summary>
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    ''' <summary>
    ''' Restores saved settings and then runs the first search. The search history must be loaded
    ''' before searchText is picked, and lf is set to 1 only just before findIndex so that no
    ''' handler reloads data while controls are being initialised.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        statBarSettings()
        loadSearchHistory()
        setdgvPreview_Style()
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            ' Each registry value is read in its own Try so that a missing or unreadable value
            ' does not stop the others; if the page's subkey is absent, the controls keep their
            ' defaults.
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
            If Not regKey Is Nothing Then
                Dim fromVal As Object = regKey.GetValue("fromDate", Now())
                regKey.Close()
                wfdateTimeFromPicker.Value = fromVal
            End If
        Catch ex As Exception
        End Try

        lblSummaryReportDebitBalance.Text = "Balance Exceeding " & My.Settings.CurrencySymbol
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            Dim ft As Integer
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
            If Not regKey Is Nothing Then
                ' saveIndexes stores the search mode as CInt of the checkbox, -1 for checked and 0
                ' for unchecked, so any non-zero value restores name search.
                ft = regKey.GetValue("filter", 0)
                chkSearchBy.IsChecked = ft <> 0
                regKey.Close()
            End If
        Catch ex As Exception
        End Try
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
            If Not regKey Is Nothing Then
                ' On a read failure filepath is cleared, so btnCreatePDF_Click will refuse to save
                ' until a folder is chosen.
                filepath = regKey.GetValue("filepath", "")
                regKey.Close()
            End If
        Catch ex As Exception
            filepath = ""
        End Try
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
            If Not regKey Is Nothing Then
                ' Threshold for the balances report; loadBalanceRpt resets it to 0 later if the
                ' text is not a valid decimal.
                txtBalanceRpt.Text = regKey.GetValue("balance", "0")
                regKey.Close()
            End If
        Catch ex As Exception
            txtBalanceRpt.Text = 0
        End Try

        lblpdfFilepath.Text = "filepath: " & filepath
        btnFilePath.ToolTip = "filepath: " & filepath
        ' The most recent search from the history starts the page; with no history, "0" is used,
        ' which passes the whole-number check in ID mode.
        Dim searchText As String = "0"
        If cmbSearchIndex.Items.Count > 0 Then
            searchText = cmbSearchIndex.Items(0).ToString
        End If

        ' Must be 1 before findIndex, otherwise the later getOsInvoices call would return False at
        ' its lf check.
        lf = 1
        findIndex(searchText)
    End Sub

    Private Sub statBarSettings()

        Try

        Catch ex As Exception
            Dim pName As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(pName, ex.Message, True)
        End Try
    End Sub

    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'connect to required server
        Dim ctserv As New frmAdmin
        If ctserv.ShowDialog = Windows.Forms.DialogResult.OK Then

        End If
        ctserv.Dispose()

    End Sub

    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            ' Returns to the previous page in the frame's journal, or to HomePage.xaml when there
            ' is no history; btnOK_Click does the same.
            If NavigationService.CanGoBack Then
                NavigationService.GoBack()
            Else
                Dim ns As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try

    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub


    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        getHelpFile()

    End Sub

    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'show the standard pms infobox
        Dim frmInfo As New frmAbout
        frmInfo.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    Private Sub getHelpFile()

        Try
            Dim ns As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            ' Navigates this page's frame to the manual URL in settings; a malformed URL makes the
            ' Uri constructor throw, and the error is logged.
            ns.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim pName As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(pName, ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            If NavigationService.CanGoBack Then

                NavigationService.GoBack()
            Else
                Dim ns As System.Windows.Navigation.NavigationService = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim pName As String = Me.Title & " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(pName, ex.Message, True)
        End Try

    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Checking installed printers first avoids opening the print dialog with nothing to print
        ' to.
        If Drawing.Printing.PrinterSettings.InstalledPrinters.Count > 0 Then
            stdprint()
        Else
            MsgBox("No installed printers found", MsgBoxStyle.OkOnly, Me.Title)
        End If

    End Sub

    Private Sub stdprint()
        setdgvPreview_Print()
    End Sub


    ''' <summary>
    ''' Prints the grid in landscape through a WinForms PrintDocument whose PrintPage handler is
    ''' dgvPreview_Print, after the user confirms the print dialog.
    ''' </summary>
    Private Sub setdgvPreview_Print()
        Dim pq As New System.Drawing.Printing.PrintDocument

        pq.DefaultPageSettings.Landscape = True
        pq.DocumentName = Me.Title
        AddHandler pq.PrintPage, AddressOf dgvPreview_Print

        Dim pd As New Windows.Forms.PrintDialog
        pd.Document = pq
        Dim result As DialogResult = pd.ShowDialog

        If result = Windows.Forms.DialogResult.OK Then
            ' The page and row cursors are fields shared with the PrintPage handler, so they must
            ' be reset before each job or a second print would start after the last row.
            lp = 0
            pc = 0
            pq.Print()
        End If
    End Sub

    ''' <summary>
    ''' Draws one printed page: a header with the account name, tab, account or "All Customers" and
    ''' status line, then column headers and as many grid rows as fit, continuing from lp. Setting
    ''' HasMorePages makes the PrintDocument call it again for the next page.
    ''' </summary>
    Private Sub dgvPreview_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim RowsPerPage As Single
            Dim TotalWidth As Integer
            Dim i As Integer

            Using headfont As New System.Drawing.Font("Times New Roman", 14, Drawing.FontStyle.Bold), subHeadfont As New System.Drawing.Font("Arial", 10), normalfont As New System.Drawing.Font("Arial", 7)
            Dim leftmargin As Single = e.MarginBounds.Left
            Dim topmargin As Single = e.MarginBounds.Top
            Dim rowheigth As Single = normalfont.GetHeight(e.Graphics)
            Dim subheadheigth As Single = subHeadfont.GetHeight(e.Graphics)
            Dim m As New Drawing.StringFormat

            e.Graphics.DrawString(My.Settings.AccountName, headfont, Brushes.Black, leftmargin, topmargin)
            ' Vertical position advances in fixed steps of the sub-heading or body font height,
            ' measured on the printer's Graphics.
            topmargin = topmargin + subheadheigth
            topmargin = topmargin + subheadheigth
            Dim ts As TabItem = TabControl1.SelectedItem
            e.Graphics.DrawString("Customer " + ts.Header.ToString, subHeadfont, Brushes.Black, leftmargin, topmargin)
            topmargin = topmargin + subheadheigth
            topmargin = topmargin + rowheigth
            ' The Balances tab sets Show All, so its printout names all customers instead of one
            ' account.
            If chkShowAll.IsChecked Then
                e.Graphics.DrawString("account: " + "All Customers", normalfont, Drawing.Brushes.Black, leftmargin, topmargin)
            Else
                e.Graphics.DrawString("account:  " + cmbAccountIDs.Text, normalfont, Drawing.Brushes.Black, leftmargin, topmargin)
            End If

            topmargin = topmargin + subheadheigth
            e.Graphics.DrawString("status: " + txtCaptionText.Text, normalfont, Drawing.Brushes.Black, leftmargin, topmargin)
            topmargin = topmargin + subheadheigth
            Dim PR1 As New System.Drawing.Point(e.MarginBounds.Left, topmargin)
            Dim PR2 As New System.Drawing.Point(e.MarginBounds.Right, topmargin)
            e.Graphics.DrawLine(Pens.Black, PR1, PR2)
            topmargin = topmargin + rowheigth

            ' TotalWidth first counts the visible columns and is then reused as the width of each
            ' column, so every visible column gets an equal share.
            For i = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(i).Visible Then
                    TotalWidth = TotalWidth + 1
                End If
            Next
            ' For example, margin bounds 900 units wide with 6 visible columns give columns 150
            ' units wide.
            TotalWidth = CInt((e.MarginBounds.Right - e.MarginBounds.Left) / TotalWidth)
            m.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
            For i = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(i).Visible Then

                    Dim myheadrect As New System.Drawing.RectangleF(leftmargin, topmargin, TotalWidth, rowheigth)
                    e.Graphics.DrawString(dgvPreview.Columns(i).HeaderText.ToString, normalfont, Drawing.Brushes.Black, myheadrect, m)
                    leftmargin = leftmargin + TotalWidth
                End If
            Next
            topmargin = topmargin + subheadheigth
            leftmargin = e.MarginBounds.Left
            ' Each printed row takes two row heights, so the space left above the footer is
            ' divided by twice the row height; with Bottom 750, top 180 and row height 12, 545 /
            ' 24 = 22.7 and CInt rounds this to 23 rows.
            RowsPerPage = CInt(CSng((e.MarginBounds.Bottom - 25 - topmargin) / (rowheigth + rowheigth)))

            Dim j As Integer = 0
            Dim rect As RectangleF

            While j < RowsPerPage
                ' Stops early on the last page once every grid row has been printed.
                If lp = dgvPreview.Rows.Count Then
                    Exit While
                End If
                For i = 0 To dgvPreview.Columns.Count - 1
                    If dgvPreview.Columns(i).Visible Then
                        rect = New RectangleF(leftmargin, topmargin, TotalWidth, rowheigth)
                        ' Text in each column is cut off with an ellipsis except in the last
                        ' column of the collection, whose text may overflow its cell.
                        If i < dgvPreview.Columns.Count - 1 Then
                            m.Trimming = System.Drawing.StringTrimming.EllipsisCharacter
                        Else
                            m.Trimming = System.Drawing.StringTrimming.None
                        End If
                        ' Date cells are re-parsed from their formatted text and printed as short
                        ' dates; empty date cells fall through to plain text.
                        If dgvPreview.Rows(lp).Cells(i).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvPreview.Rows(lp).Cells(i).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgvPreview.Rows(lp).Cells(i).FormattedValue.ToString).ToShortDateString, normalfont, Drawing.Brushes.Black, rect, m)
                        Else
                            e.Graphics.DrawString(dgvPreview.Rows(lp).Cells(i).FormattedValue.ToString, normalfont, Drawing.Brushes.Black, rect, m)
                        End If
                        leftmargin = leftmargin + rect.Width
                    End If
                Next
                ' Advancing two row heights leaves a blank line between printed rows, which
                ' matches the RowsPerPage calculation.
                topmargin = topmargin + rowheigth
                topmargin = topmargin + rowheigth
                leftmargin = e.MarginBounds.Left
                j = j + 1
                lp = lp + 1
            End While
            ' lp has already been advanced past the last printed row, so any rows left mean
            ' another page is requested.
            If lp < dgvPreview.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            'footer
            Dim O1 As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim O2 As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, O1, O2)
            ' Incremented before drawing, so the first page prints as "Page: 1".
            pc = pc + 1
            e.Graphics.DrawString("Page: " + pc.ToString, normalfont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " + Now + "  Printed by: " + My.Settings.UserName, normalfont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            m.Dispose()
            End Using
        Catch ex As Exception
            Dim pName As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(pName, ex.Message, True)
        End Try
    End Sub


    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        stdexcel()
    End Sub

    Private Sub stdexcel()
        Dim pex As New pmsPrintFunctions.ExcelPrintData
        ' Passes the grid's data source, whichever table the current tab bound, to the Excel
        ' export.
        pex.CopyToExcel(dgvPreview.DataSource, "")
    End Sub

    Private Sub btnPDFOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' fullpath is set only by a successful PDF save during this visit to the page, so opening
        ' needs a save first.
        If fullpath = "" Then
            MessageBox.Show("Save as PDF file before opening", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' Hands the saved PDF path to a new process; the cursor is reset only on failure.
            Dim pi As New System.Diagnostics.ProcessStartInfo(fullpath)
            Dim pr As New System.Diagnostics.Process
            pr.StartInfo = pi
            pr.Start()
            pr.Dispose()
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = Cursors.Default
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to open PDF file ", ex.Message, True)
        End Try

    End Sub


    Private Sub btnFilePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dia As New Windows.Forms.FolderBrowserDialog
        Try
            ' The folder dialog starts in the current folder when it still exists; the choice is
            ' shown in the label and tooltip and written to the registry on unload.
            If My.Computer.FileSystem.DirectoryExists(filepath) Then
                dia.SelectedPath = filepath
            End If


            If (dia.ShowDialog = Windows.Forms.DialogResult.OK) Then
                filepath = dia.SelectedPath
                lblpdfFilepath.Text = "filepath: " & filepath
                btnFilePath.ToolTip = "filepath: " & filepath
            End If
        Catch


        End Try


    End Sub


    Private Sub btnCreatePDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' A PDF needs an existing output folder, checked before any server call.
        If Not My.Computer.FileSystem.DirectoryExists(filepath) Then
            MessageBox.Show("The file path where PDF documents are saved must be specified.", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' Early exits inside the Try still pass through Finally, so the wait cursor is reset on
        ' every path.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
        Dim x As Integer = cmbAccountIDs.SelectedIndex
        If x < 0 Then Exit Sub

        Dim RetrieveDB As New Bse

        'company address
        dtBadr.Clear()
        ' Company address rows for the company account in settings; Copy leaves a separate table
        ' that the prefixing below can rewrite.
        dtBadr = RetrieveDB.loadAddress(My.Settings.AccountID, 1, My.Settings.UserID, m_UserS).Copy
        Dim firstview As New DataView(dtBadr)
        firstview.Sort = "AddressType"
        ' Find needs the view sorted on AddressType and returns an index into the view, or -1 when
        ' no row has AddressType "Accounts".
        adrFr = firstview.Find("Accounts")

        If adrFr = -1 Then
            MessageBox.Show("Company accounts address not defined.", "Document create", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' The view index is turned back into a row index of the table, because the PDF and email
        ' code index dtBadr.Rows directly.
        adrFr = dtBadr.Rows.IndexOf(firstview(adrFr).Row)
        'customer address
        dtCadr.Clear()
        ' Customer address rows for the selected account; 3 is the same value
        ' btnModifyAddresses_Click passes as EntityType for the customer's address dialog.
        dtCadr = RetrieveDB.loadAddress(dtIndex.Rows(x).Item("AccountID"), 3, My.Settings.UserID, m_UserS).Copy
        Dim secondview As New DataView(dtCadr)
        secondview.Sort = "AddressType"
        adrTo = secondview.Find("Accounts")
        If adrTo = -1 Then
            MessageBox.Show("Customer accounts address not defined.", "Document create", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        adrTo = dtCadr.Rows.IndexOf(secondview(adrTo).Row)
        ' Adds label prefixes to non-empty tel (6), fax (8), email (7) and contact (9) fields of
        ' both chosen rows. Both tables are reloaded on each call, so prefixes do not pile up
        ' across repeated PDFs.
        If dtBadr.Rows(adrFr).Item(6) > "" Then
            dtBadr.Rows(adrFr).Item(6) = "tel: " + dtBadr.Rows(adrFr).Item(6)
        End If
        If dtBadr.Rows(adrFr).Item(8) > "" Then
            dtBadr.Rows(adrFr).Item(8) = "fax: " + dtBadr.Rows(adrFr).Item(8)
        End If
        If dtBadr.Rows(adrFr).Item(7) > "" Then
            dtBadr.Rows(adrFr).Item(7) = "email: " + dtBadr.Rows(adrFr).Item(7)
        End If
        If dtBadr.Rows(adrFr).Item(9) > "" Then
            dtBadr.Rows(adrFr).Item(9) = "contact: " + dtBadr.Rows(adrFr).Item(9)
        End If
        If dtCadr.Rows(adrTo).Item(6) > "" Then
            dtCadr.Rows(adrTo).Item(6) = "tel: " + dtCadr.Rows(adrTo).Item(6)
        End If
        If dtCadr.Rows(adrTo).Item(8) > "" Then
            dtCadr.Rows(adrTo).Item(8) = "fax: " + dtCadr.Rows(adrTo).Item(8)
        End If
        If dtCadr.Rows(adrTo).Item(7) > "" Then
            dtCadr.Rows(adrTo).Item(7) = "email: " + dtCadr.Rows(adrTo).Item(7)
        End If
        If dtCadr.Rows(adrTo).Item(9) > "" Then
            dtCadr.Rows(adrTo).Item(9) = "contact: " + dtCadr.Rows(adrTo).Item(9)
        End If

        Dim ts As TabItem = TabControl1.SelectedItem
        ' The Statement tab prints what the grid already holds; the Invoices tab first reloads the
        ' grid for this account only. Setting IsChecked in code does not raise Click, so
        ' chkShowAll_Click does not reload here. Other tabs produce no PDF.
        If ts.Name = "TabPageStatement" Then
            chkShowAll.IsChecked = False
            If Not SaveAsPDFStatement() Then
                Exit Sub
            End If
        ElseIf ts.Name = "TabPageInvoices" Then
            chkShowAll.IsChecked = False
            ' Reloading is needed because the grid may still hold all customers' invoices from
            ' before Show All was cleared.
            If Not getOsInvoices() Then Exit Sub
            If Not SaveAsPDFInvoices() Then
                Exit Sub
            End If
        End If

        Catch ex As Exception
            Dim pName As String = Me.Title & " , Error  - unable to create pdf  "
            ErrorMsgWrite.WriteMsg(pName, ex.Message, True)
        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Builds a one-account customer statement PDF from the current grid rows and the addresses set
    ''' up by btnCreatePDF_Click, writes it to filepath and records it in fullpath. It returns False
    ''' when the grid is empty, no account is selected or any step throws, in which case the error
    ''' is logged.
    ''' </summary>
    Private Function SaveAsPDFStatement() As Boolean
        Dim ms As IO.MemoryStream = Nothing
        Dim im As System.Drawing.Image = Nothing
        Try
            If dgvPreview.Rows.Count = 0 Then
                Return False
            End If
            Dim x As Integer = cmbAccountIDs.SelectedIndex
            ' Exit Function returns the Boolean default, False, so the caller stops as for a
            ' failure.
            If x < 0 Then Exit Function

            Dim sname As String = SharedFunctions.safeFileName.clean(SharedFunctions.StripWhiteSpace.stripped(dtIndex.Rows(x).Item("AccountName")))
            ' Names longer than 30 characters after cleaning keep only their first 30, so a
            ' 42-character name loses its last 12.
            If sname.Length > 30 Then
                sname = sname.Substring(0, 30)
            End If

            ' The file name has the form Statement-name-year-short month-day, with an unpadded
            ' day; saving again on the same day overwrites the file because the stream uses
            ' FileMode.Create.
            Dim fname As String = "Statement-" _
                + sname + "-" _
                + Now().Year.ToString + "-" _
                + SharedFunctions.glPeriods.returnMonthNameShort(Now.Month).ToString + "-" _
                + Now().Day.ToString

            ' The document is compressed and encoded by the PDF library when it is generated.
            Dim doc As New Siberix.PDF.Document()
            doc.Options.Compress = True
            doc.Options.Encode = True

            ' Adding basic document information
            doc.Info.Title = "CustomerStatement"
            doc.Info.Author = My.Settings.AccountName
            doc.Info.Creator = "PMS Inventory and Production Systems (www.pms-vendor.example)"

            ' Declaring new styles
            Dim hstyle As New Siberix.Drawing.Layout.Style()
            hstyle.Font = New Font("Times New Roman", 14, FontStyle.Bold)
            hstyle.Brush = New SolidBrush(Color.Black)
            Dim sstyle As New Siberix.Drawing.Layout.Style()
            sstyle.Font = New Font("Arial", 10, FontStyle.Regular)
            sstyle.Brush = New SolidBrush(Color.DarkBlue)

            Dim lstyle As New Siberix.Drawing.Layout.Style()
            lstyle.Font = New Font("Arial", 8)
            lstyle.Brush = New SolidBrush(Color.Black)

            Dim rstyle As New Siberix.Drawing.Layout.Style()
            rstyle.Font = New Font("Arial", 7, FontStyle.Bold)
            rstyle.Brush = New SolidBrush(Color.Black)

            Dim tbl As Siberix.Drawing.Layout.Table.Table = Nothing
            Dim row As Siberix.Drawing.Layout.Table.Row = Nothing
            Dim cell As Siberix.Drawing.Layout.Table.Cell = Nothing
            Dim txt As Siberix.Drawing.Layout.Text.Text = Nothing

            ' The first page holds three rounded boxes stacked downward from y 35: the company
            ' block 130 high, the customer name bar at 165 and the customer address block at 195,
            ' 95 high.
            Dim page As Siberix.PDF.Page = doc.Pages.AddPage()
            page.Graphics.Brush = New SolidBrush(Color.FromArgb(250, 250, 250))
            page.Graphics.Pen = New Pen(Color.Black)
            ' The near-white brush and black pen set here stay in effect for the two later boxes
            ' on this page.
            page.Graphics.DrawRoundRect(20, 35, 570, 130, 5, 5, Siberix.Drawing.PaintMode.FillAndStroke)

            txt = New Siberix.Drawing.Layout.Text.Text()
            txt.Style = hstyle

            txt.AddContent(My.Settings.AccountName + vbCr)
            Dim glo As New DataTable
            Dim bst As Bse = New Bse
            'retrieve logo
            glo = bst.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy

            ' The logo is drawn only when the server returns a row with a non-null Logo; the
            ' stream and image are disposed in Finally after the document is generated.
            If glo.Rows.Count > 0 Then
                If Not IsDBNull(glo.Rows(0).Item("Logo")) Then

                    Dim b As Byte() = glo.Rows(0).Item("Logo")
                    ms = New IO.MemoryStream(b)
                    ms.Position = 0
                    im = System.Drawing.Image.FromStream(ms)
                    page.Graphics.DrawImage(im, 75, 385, 45, im.Width, im.Height)

                End If
            End If
            txt.Style = lstyle
            txt.AddContent(vbCr)
            ' Company address lines from the "Accounts" row, with fields 3 and 4 joined on one
            ' line.
            txt.AddContent(dtBadr.Rows(adrFr).Item(1))
            txt.AddContent(vbCr) 'line break
            txt.AddContent(dtBadr.Rows(adrFr).Item(2))
            txt.AddContent(vbCr) 'line break
            txt.AddContent(dtBadr.Rows(adrFr).Item(3) + "  " + dtBadr.Rows(adrFr).Item(4))
            txt.AddContent(vbCr) 'line break
            ' Field 5 and the tel/fax line are skipped when empty, so the block shrinks instead of
            ' leaving blank lines; email and contact are always written.
            If dtBadr.Rows(adrFr).Item(5) > "" Then
                txt.AddContent(dtBadr.Rows(adrFr).Item(5))
                txt.AddContent(vbCr) 'line break
            End If
            txt.AddContent(vbCr) 'line break
            If dtBadr.Rows(adrFr).Item(6) > "" Then
                txt.AddContent(dtBadr.Rows(adrFr).Item(6) + "   " + dtBadr.Rows(adrFr).Item(8))
                txt.AddContent(vbCr) 'line break
            End If
            txt.AddContent(dtBadr.Rows(adrFr).Item(7) + "   " + dtBadr.Rows(adrFr).Item(9))
            txt.AddContent(vbCr) 'line break
            txt.AddContent(vbCr) 'line break
            txt.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
            txt.AddContent("Customer Statement                         Date: " + Now().ToShortDateString, sstyle)
            txt.AddContent(vbCr) 'line break
            txt.AddContent(vbCr) 'line break
            ' The text is measured at the given width before it is positioned and drawn, so
            ' wrapping is computed for 570 units.
            txt.Width = (570)
            txt.Measure(page.Graphics)
            txt.Left = 25
            txt.Top = 45
            txt.Draw(page.Graphics)
            '---------------------------------------------------------------
            'SECOND BLOCK
            '--------------------------------------------------------------

            '---- row
            page.Graphics.DrawRoundRect(20, 165, 570, 30, 5, 5, Siberix.Drawing.PaintMode.FillAndStroke)
            txt = New Siberix.Drawing.Layout.Text.Text
            txt.Interval = 2
            txt.Style = lstyle

            ' The customer name is taken from dtIndex, not from the address table.
            txt.AddContent("Customer:   " + dtIndex.Rows(x).Item("AccountName"), sstyle)
            txt.AddContent(vbCr) 'line break
            txt.Spacings.Bottom = 20
            txt.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
            txt.Width = 570
            txt.Measure(page.Graphics)
            txt.Left = 25
            txt.Top = 175
            txt.Draw(page.Graphics)
            ''-------------------------------------------------------------------
            ''THIRD BLOCK
            ''-------------------------------------------------------------------
            page.Graphics.DrawRoundRect(20, 195, 570, 95, 5, 5, Siberix.Drawing.PaintMode.FillAndStroke)
            txt = New Siberix.Drawing.Layout.Text.Text
            txt.Interval = 2
            txt.Style = lstyle

            txt.AddContent("Accounts", lstyle)
            txt.AddContent(vbCr) 'line break
            ' Unlike the company block, every customer field is written even when empty, in a
            ' 280-wide column inside the third box.
            txt.AddContent(dtCadr.Rows(adrTo).Item(1))
            txt.AddContent(vbCr) 'line break
            txt.AddContent(dtCadr.Rows(adrTo).Item(2))
            txt.AddContent(vbCr) 'line break

            txt.AddContent(dtCadr.Rows(adrTo).Item(3) + "  " + dtCadr.Rows(adrTo).Item(4))
            txt.AddContent(vbCr) 'line break
            txt.AddContent(dtCadr.Rows(adrTo).Item(5))
            txt.AddContent(vbCr) 'line break
            txt.AddContent(vbCr) 'line break

            txt.AddContent(dtCadr.Rows(adrTo).Item(6) + "    " + dtCadr.Rows(adrTo).Item(8))
            txt.AddContent(vbCr) 'line break
            txt.AddContent(dtCadr.Rows(adrTo).Item(7) + "    " + dtCadr.Rows(adrTo).Item(9))
            txt.Spacings.Bottom = 10
            txt.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
            txt.Width = 280
            txt.Measure(page.Graphics)
            txt.Left = 25
            txt.Top = 200
            txt.Draw(page.Graphics)
            ' pb1 marks the first table, which starts below the address boxes; y is the lowest
            ' position a table may reach before the 80-unit footer allowance; hdr requests a new
            ' table with a header row.
            Dim pb1 As Boolean = True
            Dim y As Single = 700
            Dim hdr As Boolean = True
            ''-------------------------------------------------------------------
            ''FOURTH BLOCK
            ''-------------------------------------------------------------------
            Dim i As Integer = 0
            ' Each page gets its own table object; rows are added one at a time and the table is
            ' measured after each, so a page break can be made before the row that overflows.
            For i = 0 To dgvPreview.Rows.Count - 1

                If hdr Then

                    tbl = New Siberix.Drawing.Layout.Table.Table
                    tbl.Borders = New Siberix.Drawing.Layout.Borders(0.5, Color.Black, System.Drawing.Drawing2D.DashStyle.Solid)
                    tbl.CellPaddings = New Siberix.Drawing.Layout.Paddings(5)
                    tbl.CellBorders = New Siberix.Drawing.Layout.Borders(0.5, Color.Black, System.Drawing.Drawing2D.DashStyle.Solid)
                    tbl.Left = 20
                    ' The first table starts at 292.5, just under the address box ending at 195 +
                    ' 95 = 290; tables on later pages start at 45.
                    If pb1 Then
                        tbl.Top = 292.5
                        pb1 = False
                    Else
                        tbl.Top = 45
                    End If

                    row = tbl.AddRow()
                    cell = row.AddCell()
                    cell.WidthPercentage = 10
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = lstyle
                    txt.AddContent("Date")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Center
                    cell = row.AddCell()
                    cell.WidthPercentage = 10
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = lstyle
                    txt.AddContent("Reference")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Center
                    cell = row.AddCell()
                    cell.WidthPercentage = 10
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = lstyle
                    txt.AddContent("Debit")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Center
                    cell = row.AddCell()
                    cell.WidthPercentage = 10
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = lstyle
                    txt.AddContent("Credit")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Center
                    cell = row.AddCell()

                    cell.WidthPercentage = 10
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = lstyle
                    txt.AddContent("Balance")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Center
                    hdr = False
                End If
                row = tbl.AddRow()
                cell = row.AddCell()
                cell.WidthPercentage = 10
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = lstyle
                ' Dr, Cr and Balance already hold text formatted by loadStatement, so they are
                ' copied as they are.
                txt.AddContent(dgvPreview.Rows(i).Cells("Date").FormattedValue)
                txt.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                cell = row.AddCell()
                cell.WidthPercentage = 10
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = lstyle
                txt.AddContent(dgvPreview.Rows(i).Cells("Reference").Value)
                txt.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                cell = row.AddCell()
                cell.WidthPercentage = 10
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = lstyle
                txt.AddContent(dgvPreview.Rows(i).Cells("Dr").Value)
                txt.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                cell = row.AddCell()
                cell.WidthPercentage = 10
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = lstyle
                txt.AddContent(dgvPreview.Rows(i).Cells("Cr").Value)
                txt.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                cell = row.AddCell()
                cell.WidthPercentage = 10
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = lstyle
                txt.AddContent(dgvPreview.Rows(i).Cells("Balance").Value)
                txt.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                ' The cached layout is dropped and the table measured again so that Height
                ' includes the row just added.
                tbl.DropLayout()
                tbl.Width = (570)
                tbl.Measure(page.Graphics)
                ' For example, a first-page table of height 330 gives 292.5 + 330 + 80 = 702.5 >
                ' 700, so that row moves to the next page; later pages start at 45 and break once
                ' the height passes 575.
                If tbl.Top + tbl.Height + 80 > y Then

                    ' Decrementing i makes the For loop retry the same grid row, which goes into
                    ' the new page's table after its header row.
                    i = i - 1
                    tbl.Rows.Remove(tbl.Rows.Size - 1)
                    tbl.DropLayout()
                    tbl.Width = (570)
                    tbl.Measure(page.Graphics)
                    tbl.Draw(page.Graphics)
                    page = doc.Pages.AddPage()
                    hdr = True
                End If
            Next
            ' Draws the table for the last page; the earlier empty-grid check means tbl has been
            ' created by this point.
            tbl.Draw(page.Graphics)
            ' The balance line is placed 10 units below the bottom of the last table.
            Dim tp As Integer = tbl.Top + tbl.Height + 5
            page.Graphics.Font = New Font("Arial", 7)
            page.Graphics.Brush = New SolidBrush(Color.Black)
            page.Graphics.DrawString(20, tp + 5, lblBalance.Text)

            ''-------------------------------------------------------------------
            'FOOTER
            '-------------------------------------------------------------------
            ' Showing page numbers
            i = 0
            ' The page count is taken only after all table pages exist, so "of N" is correct on
            ' each page.
            Dim count As Integer = doc.Pages.Content.Size
            ' +1 because I wanted page numbers to start at 1, 
            ' not 0 like the collection index
            Dim ac As Integer

            ' Writes the footer on each page: account ID with the registration number when set,
            ' the tax number when set, and the page number.
            While i < count
                page = doc.Pages.Content.Item(i)
                ac = CInt(page.Width / 3)
                ' i is incremented before drawing, so with 3 pages the first pass prints "Page 1
                ' of 3".
                i += 1
                page.Graphics.Font = New Font("Arial", 7)
                page.Graphics.Brush = New SolidBrush(Color.Black)
                If My.Settings.RegNo > "" Then
                    page.Graphics.DrawString(50, (page.Height) - 20, dtIndex.Rows(x).Item("AccountID").ToString + "   Reg No: " + My.Settings.RegNo)
                Else
                    page.Graphics.DrawString(50, (page.Height) - 20, dtIndex.Rows(x).Item("AccountID").ToString)
                End If
                If My.Settings.VatNo > "" Then
                    ' The tax number sits 100 units right of a third of the page width; on a page
                    ' 600 wide that is x 300, and the page number is at 600 - 80 = 520.
                    page.Graphics.DrawString(ac + 100, (page.Height) - 20, "Tax No:  " + My.Settings.VatNo)
                End If
                page.Graphics.DrawString((page.Width) - 80, (page.Height) - 20, "Page " + i.ToString + " of " + count.ToString)
                page.Graphics.Flush()
            End While
            '--------------------------------------------------------------------
            'END OF FOOTER
            '-------------------------------------------------------------------
            fullpath = filepath & "\" & fname & ".pdf"
            ' The stream is closed in the inner Finally even if generation fails; the outer Catch
            ' then logs and returns False.
            Dim pdf As New FileStream(fullpath, FileMode.Create, FileAccess.Write)
            Try
                doc.Generate(pdf)
            Finally
                pdf.Close()
            End Try
            'log file name an path
            lblPDFfilename.Text = "file: " + fname + ".pdf"

            ' fullpath and the filename label now describe the saved file, which btneMail_Click
            ' relies on.
            Return True
        Catch ex As Exception
            Dim pName As String = Me.Title & " , Error  - unable to generate pdf  "
            ErrorMsgWrite.WriteMsg(pName, ex.Message, True)
            Return False
        Finally
            ' The logo image and its stream are disposed only here, after the document has been
            ' generated.
            If im IsNot Nothing Then im.Dispose()
            If ms IsNot Nothing Then ms.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Builds an ageing-invoices PDF in the same layout as SaveAsPDFStatement, but with Date,
    ''' Invoice No, Original Amount, Remaining and Days columns and the grid's caption line under
    ''' the table. It expects btnCreatePDF_Click to have just reloaded the grid for the selected
    ''' account.
    ''' </summary>
    Private Function SaveAsPDFInvoices() As Boolean
        Dim ms As IO.MemoryStream = Nothing
        Dim im As System.Drawing.Image = Nothing
        Try

            If dgvPreview.Rows.Count = 0 Then
                Return False
            End If
            Dim x As Integer = cmbAccountIDs.SelectedIndex
            If x < 0 Then Exit Function

            Dim sname As String = SharedFunctions.safeFileName.clean(SharedFunctions.StripWhiteSpace.stripped(dtIndex.Rows(x).Item("AccountName")))

            If sname.Length > 30 Then
                sname = sname.Substring(0, 30)
            End If

            ' Same naming scheme as the statement, prefixed "AgeingInvoices-".
            Dim fname As String = "AgeingInvoices-" _
                + sname + "-" _
                + Now().Year.ToString + "-" _
                + SharedFunctions.glPeriods.returnMonthNameShort(Now.Month).ToString + "-" _
                + Now().Day.ToString

            Dim doc As New Siberix.PDF.Document()
            doc.Options.Compress = True
            doc.Options.Encode = True

            ' Adding basic document information
            doc.Info.Title = "Customer Ageing Invoices"
            doc.Info.Author = My.Settings.AccountName
            doc.Info.Creator = "PMS Inventory and Production Systems (www.pms-vendor.example)"

            ' Declaring new styles
            Dim hstyle As New Siberix.Drawing.Layout.Style()
            hstyle.Font = New Font("Times New Roman", 14, FontStyle.Bold)
            hstyle.Brush = New SolidBrush(Color.Black)
            Dim sstyle As New Siberix.Drawing.Layout.Style()
            sstyle.Font = New Font("Arial", 10, FontStyle.Regular)
            sstyle.Brush = New SolidBrush(Color.DarkBlue)

            Dim lstyle As New Siberix.Drawing.Layout.Style()
            lstyle.Font = New Font("Arial", 8)
            lstyle.Brush = New SolidBrush(Color.Black)

            Dim rstyle As New Siberix.Drawing.Layout.Style()
            rstyle.Font = New Font("Arial", 7, FontStyle.Bold)
            rstyle.Brush = New SolidBrush(Color.Black)

            Dim tbl As Siberix.Drawing.Layout.Table.Table = Nothing
            Dim row As Siberix.Drawing.Layout.Table.Row = Nothing
            Dim cell As Siberix.Drawing.Layout.Table.Cell = Nothing
            Dim txt As Siberix.Drawing.Layout.Text.Text = Nothing

            Dim page As Siberix.PDF.Page = doc.Pages.AddPage()
            page.Graphics.Brush = New SolidBrush(Color.FromArgb(250, 250, 250))
            page.Graphics.Pen = New Pen(Color.Black)
            page.Graphics.DrawRoundRect(20, 35, 570, 130, 5, 5, Siberix.Drawing.PaintMode.FillAndStroke)

            txt = New Siberix.Drawing.Layout.Text.Text()
            txt.Style = hstyle

            txt.AddContent(My.Settings.AccountName + vbCr)
            Dim glo As New DataTable
            Dim bst As Bse = New Bse
            'retrieve logo
            glo = bst.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy

            If glo.Rows.Count > 0 Then
                If Not IsDBNull(glo.Rows(0).Item("Logo")) Then

                    Dim b As Byte() = glo.Rows(0).Item("Logo")
                    ms = New IO.MemoryStream(b)
                    ms.Position = 0
                    im = System.Drawing.Image.FromStream(ms)
                    page.Graphics.DrawImage(im, 75, 385, 45, im.Width, im.Height)

                End If
            End If
            txt.Style = lstyle
            txt.AddContent(vbCr)
            txt.AddContent(dtBadr.Rows(adrFr).Item(1))
            txt.AddContent(vbCr) 'line break
            txt.AddContent(dtBadr.Rows(adrFr).Item(2))
            txt.AddContent(vbCr) 'line break
            txt.AddContent(dtBadr.Rows(adrFr).Item(3) + "  " + dtBadr.Rows(adrFr).Item(4))
            txt.AddContent(vbCr) 'line break
            If dtBadr.Rows(adrFr).Item(5) > "" Then
                txt.AddContent(dtBadr.Rows(adrFr).Item(5))
                txt.AddContent(vbCr) 'line break
            End If
            txt.AddContent(vbCr) 'line break
            If dtBadr.Rows(adrFr).Item(6) > "" Then
                txt.AddContent(dtBadr.Rows(adrFr).Item(6) + "   " + dtBadr.Rows(adrFr).Item(8))
                txt.AddContent(vbCr) 'line break
            End If
            txt.AddContent(dtBadr.Rows(adrFr).Item(7) + "   " + dtBadr.Rows(adrFr).Item(9))
            txt.AddContent(vbCr) 'line break
            txt.AddContent(vbCr) 'line break
            txt.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
            Dim mnoD As Integer
            If RadioODaysMore.IsChecked Then
                mnoD = 0
            ElseIf Radio30DaysMore.IsChecked Then
                mnoD = 30
            ElseIf Radio60DaysMore.IsChecked Then
                mnoD = 60
            ElseIf Radio90DaysMore.IsChecked Then
                mnoD = 90
            End If

            txt.AddContent("Ageing Invoices                 Date: " + Now().ToShortDateString, sstyle)
            txt.AddContent(vbCr) 'line break
            txt.AddContent(vbCr) 'line break
            txt.Width = (570)
            txt.Measure(page.Graphics)
            txt.Left = 25
            txt.Top = 45
            txt.Draw(page.Graphics)
            '---------------------------------------------------------------
            'SECOND BLOCK
            '--------------------------------------------------------------

            '---- row
            page.Graphics.DrawRoundRect(20, 165, 570, 30, 5, 5, Siberix.Drawing.PaintMode.FillAndStroke)
            txt = New Siberix.Drawing.Layout.Text.Text
            txt.Interval = 2
            txt.Style = lstyle

            txt.AddContent("Customer:   " + dtIndex.Rows(x).Item("AccountName"), sstyle)
            txt.AddContent(vbCr) 'line break
            txt.Spacings.Bottom = 20
            txt.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
            txt.Width = 570
            txt.Measure(page.Graphics)
            txt.Left = 25
            txt.Top = 175
            txt.Draw(page.Graphics)
            ''-------------------------------------------------------------------
            ''THIRD BLOCK
            ''-------------------------------------------------------------------
            page.Graphics.DrawRoundRect(20, 195, 570, 95, 5, 5, Siberix.Drawing.PaintMode.FillAndStroke)
            txt = New Siberix.Drawing.Layout.Text.Text
            txt.Interval = 2
            txt.Style = lstyle

            txt.AddContent("Accounts", lstyle)
            txt.AddContent(vbCr) 'line break
            txt.AddContent(dtCadr.Rows(adrTo).Item(1))
            txt.AddContent(vbCr) 'line break
            txt.AddContent(dtCadr.Rows(adrTo).Item(2))
            txt.AddContent(vbCr) 'line break

            txt.AddContent(dtCadr.Rows(adrTo).Item(3) + "  " + dtCadr.Rows(adrTo).Item(4))
            txt.AddContent(vbCr) 'line break
            txt.AddContent(dtCadr.Rows(adrTo).Item(5))
            txt.AddContent(vbCr) 'line break
            txt.AddContent(vbCr) 'line break

            txt.AddContent(dtCadr.Rows(adrTo).Item(6) + "    " + dtCadr.Rows(adrTo).Item(8))
            txt.AddContent(vbCr) 'line break
            txt.AddContent(dtCadr.Rows(adrTo).Item(7) + "    " + dtCadr.Rows(adrTo).Item(9))
            txt.Spacings.Bottom = 10
            txt.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
            txt.Width = 280
            txt.Measure(page.Graphics)
            txt.Left = 25
            txt.Top = 200
            txt.Draw(page.Graphics)
            Dim pb1 As Boolean = True
            Dim y As Single = 700
            Dim hdr As Boolean = True
            ''-------------------------------------------------------------------
            ''FOURTH BLOCK
            ''-------------------------------------------------------------------
            Dim i As Integer = 0
            ' Paging works as in the statement: measure after each row, and on overflow drop the
            ' row, draw, start a new page and retry it.
            For i = 0 To dgvPreview.Rows.Count - 1

                If hdr Then

                    tbl = New Siberix.Drawing.Layout.Table.Table
                    tbl.Borders = New Siberix.Drawing.Layout.Borders(0.5, Color.Black, System.Drawing.Drawing2D.DashStyle.Solid)
                    tbl.CellPaddings = New Siberix.Drawing.Layout.Paddings(5)
                    tbl.CellBorders = New Siberix.Drawing.Layout.Borders(0.5, Color.Black, System.Drawing.Drawing2D.DashStyle.Solid)
                    tbl.Left = 20
                    If pb1 Then
                        tbl.Top = 292.5
                        pb1 = False
                    Else
                        tbl.Top = 45
                    End If

                    row = tbl.AddRow()
                    cell = row.AddCell()
                    cell.WidthPercentage = 10
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = lstyle
                    txt.AddContent("Date")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Center
                    cell = row.AddCell()
                    cell.WidthPercentage = 10
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = lstyle
                    txt.AddContent("Invoice No")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Center
                    cell = row.AddCell()
                    cell.WidthPercentage = 10
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = lstyle
                    txt.AddContent("Original Amount")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Center
                    cell = row.AddCell()
                    cell.WidthPercentage = 10
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = lstyle
                    txt.AddContent("Remaining")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Center
                    cell = row.AddCell()

                    cell.WidthPercentage = 10
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = lstyle
                    txt.AddContent("Days")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Center
                    hdr = False
                End If
                row = tbl.AddRow()
                cell = row.AddCell()
                cell.WidthPercentage = 10
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = lstyle
                ' Amounts come from raw cell values and are formatted here with two decimals, so a
                ' Remaining of 1234.5 prints as "1,234.50" under a culture that groups with
                ' commas.
                txt.AddContent(dgvPreview.Rows(i).Cells("Date").FormattedValue.ToString)
                txt.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                cell = row.AddCell()
                cell.WidthPercentage = 10
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = lstyle
                txt.AddContent(dgvPreview.Rows(i).Cells("InvoiceNo").Value)
                txt.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                cell = row.AddCell()
                cell.WidthPercentage = 10
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = lstyle
                txt.AddContent(CDec(dgvPreview.Rows(i).Cells("OriginalAmount").Value).ToString("N2"))
                txt.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                cell = row.AddCell()
                cell.WidthPercentage = 10
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = lstyle
                txt.AddContent(CDec(dgvPreview.Rows(i).Cells("Remaining").Value).ToString("N2"))
                txt.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                cell = row.AddCell()
                cell.WidthPercentage = 10
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = lstyle
                txt.AddContent(dgvPreview.Rows(i).Cells("Days").Value.ToString)
                txt.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                tbl.DropLayout()
                tbl.Width = (570)
                tbl.Measure(page.Graphics)
                ' Same 700-unit limit with an 80-unit allowance as the statement table.
                If tbl.Top + tbl.Height + 80 > y Then

                    i = i - 1
                    tbl.Rows.Remove(tbl.Rows.Size - 1)
                    tbl.DropLayout()
                    tbl.Width = (570)
                    tbl.Measure(page.Graphics)
                    tbl.Draw(page.Graphics)
                    page = doc.Pages.AddPage()
                    hdr = True
                End If
            Next
            tbl.Draw(page.Graphics)
            Dim tp As Integer = tbl.Top + tbl.Height + 5
            page.Graphics.Font = New Font("Arial", 7)
            page.Graphics.Brush = New SolidBrush(Color.Black)
            ' The caption set by setCaptionText supplies the invoice count and total under the
            ' table.
            page.Graphics.DrawString(20, tp + 7, txtCaptionText.Text)

            ''-------------------------------------------------------------------
            'FOOTER
            '-------------------------------------------------------------------
            ' Showing page numbers
            i = 0
            Dim count As Integer = doc.Pages.Content.Size
            ' +1 because I wanted page numbers to start at 1, 
            ' not 0 like the collection index
            Dim ac As Integer

            While i < count
                page = doc.Pages.Content.Item(i)
                ac = CInt(page.Width / 3)
                i += 1
                page.Graphics.Font = New Font("Arial", 7)
                page.Graphics.Brush = New SolidBrush(Color.Black)
                If My.Settings.RegNo > "" Then
                    page.Graphics.DrawString(50, (page.Height) - 20, dtIndex.Rows(x).Item("AccountID").ToString + "   Reg No: " + My.Settings.RegNo)
                Else
                    page.Graphics.DrawString(50, (page.Height) - 20, dtIndex.Rows(x).Item("AccountID").ToString)
                End If
                If My.Settings.VatNo > "" Then
                    page.Graphics.DrawString(ac + 100, (page.Height) - 20, "Tax No:  " + My.Settings.VatNo)
                End If
                page.Graphics.DrawString((page.Width) - 80, (page.Height) - 20, "Page " + i.ToString + " of " + count.ToString)
                page.Graphics.Flush()
            End While
            '--------------------------------------------------------------------
            'END OF FOOTER
            '-------------------------------------------------------------------

            fullpath = filepath & "\" & fname & ".pdf"
            ' Overwrites any file of the same name; the label is set without the "file: " prefix
            ' the statement version uses.
            Dim pdf As New FileStream(fullpath, FileMode.Create, FileAccess.Write)
            Try
                doc.Generate(pdf)
            Finally
                pdf.Close()
            End Try
            'log file name an path
            lblPDFfilename.Text = fname + ".pdf"
            Return True
        Catch ex As Exception
            Dim pName As String = Me.Title & " , Error  - unable to generate pdf  "
            ErrorMsgWrite.WriteMsg(pName, ex.Message, True)
            Return False

        Finally
            If im IsNot Nothing Then im.Dispose()
            If ms IsNot Nothing Then ms.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Emails the last saved PDF from the company address to the customer address, both taken from
    ''' the rows chosen when the PDF was made. Each precondition is checked first and reported in a
    ''' message box.
    ''' </summary>
    Private Sub btneMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' The filename label is filled only after a successful save; the placeholder text or
            ' an empty label means no PDF exists.
            If lblPDFfilename.Text = "pdf filename" Or lblPDFfilename.Text = "" Then
                MessageBox.Show("PDF file name not available", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If fullpath = "" Then
                MessageBox.Show("PDF file path not available", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            ' The stored addresses carry the "email: " prefix added in btnCreatePDF_Click, so it
            ' is stripped before validation and sending.
            If Not SharedFunctions.EMail.valid(plainEMail(dtBadr.Rows(adrFr).Item("eMail"))) Then
                MessageBox.Show("Company email format incorrect", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If Not SharedFunctions.EMail.valid(plainEMail(dtCadr.Rows(adrTo).Item("eMail"))) Then
                MessageBox.Show("Customer email format incorrect", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            If My.Settings.MailServer = "" Then
                MessageBox.Show("Company Mail Server Not specified", "Document send", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            Dim messagebody As String = ""
            Dim ts As TabItem = TabControl1.SelectedItem
            ' The subject follows the current tab; on the Balances tab it stays empty.
            If ts.Name = "TabPageStatement" Then
                messagebody = "Statement"
            ElseIf ts.Name = "TabPageInvoices" Then
                messagebody = "Outstanding Invoices"
            End If
            ' The body is only a line naming the attached file.
            eMailInvoice(plainEMail(dtBadr.Rows(adrFr).Item("eMail")), plainEMail(dtCadr.Rows(adrTo).Item("eMail")), messagebody, "file attachment " + lblPDFfilename.Text)
        Catch ex As Exception
            Dim pName As String = Me.Title & " , Error  - unable to create email data "
            ErrorMsgWrite.WriteMsg(pName, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the address text with the seven-character "email: " prefix removed when present,
    ''' otherwise unchanged.
    ''' </summary>
    Private Function plainEMail(ByVal adr As Object) As String
        Dim s As String = adr.ToString
        If s.StartsWith("email: ") Then s = s.Substring(7)
        Return s
    End Function


    ''' <summary>
    ''' Sends one message with the PDF at fullpath attached through the mail server in settings,
    ''' then updates the caption and appends a line to a log file in filepath.
    ''' </summary>
    Private Sub eMailInvoice(ByVal MsgFrom As String, ByVal MsgTo As String, ByVal MsgSubject As String, ByVal MsgBody As String)
        Dim message As System.Net.Mail.MailMessage = Nothing
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' MailMessage throws FormatException for a malformed address, which the Catch below
            ' reports.
            message = New System.Net.Mail.MailMessage(MsgFrom, MsgTo, _
                                                           MsgSubject, MsgBody)
            Dim fileAttachment As New System.Net.Mail.Attachment(fullpath)
            message.Attachments.Add(fileAttachment)
            ' UseDefaultCredentials sends as the logged-on Windows user; the client is disposed
            ' when the Using block ends.
            Using smtp As New System.Net.Mail.SmtpClient(My.Settings.MailServer)
            smtp.UseDefaultCredentials = True
            smtp.Send(message)
            End Using
            Dim ts As TabItem = TabControl1.SelectedItem
            If ts.Name = "TabPageStatement" Then
                txtCaptionText.Text = "Statement emailed"
            ElseIf ts.Name = "TabPageInvoices" Then
                txtCaptionText.Text = "Outstanding Invoices emailed"
            End If
            ' The log is opened in append mode, and each send adds a blank line and then the time,
            ' file name, sender and recipient.
            Dim SWa As New System.IO.StreamWriter(filepath & "\emailLog-CustomerStatements.txt", True)
            SWa.WriteLine()
            SWa.WriteLine("{0} {1} {2} {3}", Now(), lblPDFfilename.Text, MsgFrom, MsgTo)
            SWa.Close()
        Catch exc As FormatException
            ' Only FormatException is handled here; SMTP, attachment and log-file errors propagate
            ' to btneMail_Click, which logs them.
            ErrorMsgWrite.WriteMsg(Me.Title & " - Unable to email", If(exc.InnerException IsNot Nothing, exc.InnerException.Message, "") & "  " & exc.Message, True)
        Finally
            ' Disposing the message also disposes its attachment, releasing the PDF file.
            If message IsNot Nothing Then message.Dispose()
        End Try

    End Sub



#Region "index"
    ''' <summary>
    ''' Fills the search history combo from the text file that saveIndexes writes, one entry per
    ''' line, in the order saved; most recent first.
    ''' </summary>
    Private Sub loadSearchHistory()
        Try
            ' A missing file on first use ends up in the Catch and is logged with the flag set to
            ' False.
            Dim SR As New StreamReader(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", True)
            Dim slin As String
            While SR.Peek <> -1
                slin = SR.ReadLine
                cmbSearchIndex.Items.Add(slin)
            End While
            SR.Close()
        Catch ex As Exception
            Dim pName As String = Me.Title & " , Error  - Unable to read saved values "
            ErrorMsgWrite.WriteMsg(pName, ex.Message, False)
        End Try
    End Sub


    ''' <summary>
    ''' Configures the grid as read-only with full-row selection and alternating row colours.
    ''' </summary>
    Private Sub setdgvPreview_Style()
        With dgvPreview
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
            ' Columns are built by setdgvInvoiceColumns and setdgvStatementColumns; loadBalanceRpt
            ' switches auto-generation on for its server-defined columns.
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

    Private Sub cmbSearchFilter_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' While lf is 0 the event is left unhandled; afterwards it is only marked handled.
        If lf = 0 Then Exit Sub
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Shows the row position and balance of the selected account from dtIndex. It returns True on
    ''' success, False when reading fails, and False by default when nothing is selected.
    ''' </summary>
    Private Function indexBinding() As Boolean
        lblRowCount.Text = "Row 0 of 0"

        Dim x As Integer = cmbAccountIDs.SelectedIndex
        If x >= 0 Then
            Try
                ' Row and Count are supplied by the server with each index row.
                lblRowCount.Text = "Row " + dtIndex.Rows(x).Item("Row").ToString + " of " + dtIndex.Rows(x).Item("Count").ToString
                lblBalance.Text = "Balance: " + dtIndex.Rows(x).Item("Prefix") + " " + dtIndex.Rows(x).Item("CurrencySymbol") + " " + CDec(dtIndex.Rows(x).Item("Bal")).ToString("N2")
            Catch ex As Exception
                Dim pName As String = Me.Title & " , Error  - unable to read account index  "
                ErrorMsgWrite.WriteMsg(pName, ex.Message, True)
                Return False
            End Try

            Return True
        End If

    End Function

    ''' <summary>
    ''' Fetches the next (dir 1) or previous (dir 0) block of the index relative to the selected
    ''' account and replaces dtIndex and the combo items. It returns True if the call succeeds, even
    ''' when no rows come back and nothing changes.
    ''' </summary>
    Private Function loadNext(ByVal dir As Integer) As Boolean
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            Dim RetrieveDB As rem_gen.IadminCustomer = CType(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
            Dim dtUsers As New DataTable
            Dim x As Integer = cmbAccountIDs.SelectedIndex
            If x < 0 Then Exit Function
            ' The search mode decides whether paging is keyed on account ID (mode 0) or account
            ' name (mode 1).
            If chkSearchBy.IsChecked = False Then
                dtUsers = RetrieveDB.indexNext(dtIndex.Rows(x).Item("AccountID"), dir, 0, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked Then
                dtUsers = RetrieveDB.indexNext(dtIndex.Rows(x).Item("AccountName"), dir, 1, My.Settings.UserID, m_UserS).Copy
            End If
            If dtUsers.Rows.Count > 0 Then
                ' lf is cleared while the combo is rebuilt, so clearing and re-adding items does
                ' not trigger loadPage for each change.
                lf = 0
                dtIndex.Clear()
                ' Clone copies only the schema, and ImportRow copies each row while the combo item
                ' for the same index is added, keeping row and item positions aligned.
                dtIndex = dtUsers.Clone
                Dim i As Integer = 0
                cmbAccountIDs.Items.Clear()
                For Each r As DataRow In dtUsers.Rows
                    dtIndex.ImportRow(r)
                    cmbAccountIDs.Items.Add(cmbStringFormat.getItem(i, r.Item("AccountID"), r.Item("AccountName"), ""))
                    i = i + 1
                Next
                ' lf is set back to 1 before the selection, so the new selection does fire
                ' cmbAccountIDs_SelectionChanged and load the first (forward) or last (backward)
                ' account of the block.
                lf = 1
                If dir = 1 Then
                    cmbAccountIDs.SelectedIndex = 0
                ElseIf dir = 0 Then
                    cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1
                End If
                dtIndex.AcceptChanges()
            End If
        Catch ex As Exception
            Dim pName As String = Me.Title & " , Error  - unable to load index "
            ErrorMsgWrite.WriteMsg(pName, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Each new account selection refreshes the index labels and reloads the current tab, unless
    ''' the combo is being rebuilt.
    ''' </summary>
    Private Sub cmbAccountIDs_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        indexBinding()
        Dim ts As TabItem = TabControl1.SelectedItem
        loadPage(ts.Name.ToString)
        e.Handled = True
    End Sub

    Private Sub btnGoIndex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        findIndex(cmbAccountIDs.Text)
    End Sub

    Private Sub cmbAccountIDs_Keydown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' Escape or Return runs a search on the typed text.
        If e.Key = Windows.Input.Key.Escape Or e.Key = Windows.Input.Key.Escape Or e.Key = Windows.Input.Key.Return Then
            findIndex(cmbAccountIDs.Text)
            e.Handled = True
        End If
    End Sub

    Private Sub btnIndexFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        findIndex(cmbSearchIndex.Text)
    End Sub

    Private Sub cmbSearchIndex_Keydown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Windows.Input.Key.Escape Or e.Key = Windows.Input.Key.Escape Or e.Key = Windows.Input.Key.Return Then
            findIndex(cmbSearchIndex.Text)
            e.Handled = True
        End If
    End Sub

    Private Sub cmbSearchIndex_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If lf = 0 Then Exit Sub
        If e.AddedItems.Count > 0 Then
            findIndex(e.AddedItems(0).ToString)
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Searches the server index by ID or name, replaces dtIndex with the result, moves the search
    ''' term to the top of the history and reloads the current tab for the first match. With no
    ''' match, a message is shown and the current index is kept.
    ''' </summary>
    Private Sub findIndex(ByVal FindString As String)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            Dim RetrieveDB As rem_gen.IadminCustomer = CType(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
            Dim dtUsers As New DataTable
            ' Checked means name search (mode 1); unchecked means ID search (mode 0).
            If chkSearchBy.IsChecked = True Then
                dtUsers = RetrieveDB.indexFind(1, FindString, 1, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = False Then
                ' In ID mode the text must be a whole number, or no request is sent.
                Dim idValue As Long
                ' In ID mode, text such as "12a" is rejected before any request is sent.
                If Not Long.TryParse(FindString, idValue) Then
                    MessageBox.Show("Value must be a whole number", "Index Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                dtUsers = RetrieveDB.indexFind(0, FindString, 1, My.Settings.UserID, m_UserS).Copy
            End If
            If dtUsers.Rows.Count > 0 Then
                dtIndex.Clear()
                dtIndex = dtUsers.Copy
                ' lf stays 0 while the history and account combos change, so their
                ' SelectionChanged handlers do not start another search or load.
                lf = 0
                ' Removing an existing entry before inserting it at position 0 keeps the history
                ' free of duplicates, with the latest search first.
                If cmbSearchIndex.Items.Contains(FindString) Then
                    cmbSearchIndex.Items.Remove(FindString)
                End If
                cmbSearchIndex.Items.Insert(0, FindString)
                cmbSearchIndex.Text = ""
                cmbAccountIDs.Items.Clear()
                For i As Integer = 0 To dtIndex.Rows.Count - 1
                    cmbAccountIDs.Items.Add(dtIndex.Rows(i).Item("AccountID").ToString + "  -  " + dtIndex.Rows(i).Item("AccountName"))
                Next
                If cmbAccountIDs.Items.Count > 0 Then
                    ' This selection is made while lf is 0, so the handler ignores it and the load
                    ' happens explicitly below.
                    cmbAccountIDs.SelectedIndex = 0
                End If
                lf = 1
                ' indexBinding and loadPage run once, after lf is restored, for the newly selected
                ' first account.
                indexBinding()
                Dim ts As TabItem = TabControl1.SelectedItem
                loadPage(ts.Name.ToString)
            Else
                ' Nothing is cleared, so the previous account stays selected.
                MessageBox.Show("Account not found.", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            Dim pName As String = Me.Title & " , Error  - unable to find value "
            ErrorMsgWrite.WriteMsg(pName, ex.Message, True)
        End Try
    End Sub


    Private Sub btnIndexPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'move backward through index
        If cmbAccountIDs.SelectedIndex > 0 Then
            ' Stepping within the block raises SelectionChanged, which reloads the tab.
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex - 1
        ElseIf cmbAccountIDs.SelectedIndex = 0 Then
            ' At the first item of the block, the previous block is fetched from the server.
            loadNext(0)
        End If
    End Sub

    Private Sub btnIndexNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'move forward through index
        If cmbAccountIDs.SelectedIndex < cmbAccountIDs.Items.Count - 1 Then
            ' Stepping within the block raises SelectionChanged, which reloads the tab.
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex + 1
        ElseIf cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1 Then
            ' At the last item, the next block is fetched; with an empty combo both indexes are
            ' -1, and loadNext returns without a call because nothing is selected.
            loadNext(1)
        End If
    End Sub

    ''' <summary>
    ''' Opens the address dialog for the selected customer; the result is not used, and changed
    ''' addresses appear the next time btnCreatePDF_Click reloads them.
    ''' </summary>
    Private Sub btnModifyAddresses_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtIndex.Rows.Count = 0 Then Exit Sub
        'account details
        Dim x As Integer = cmbAccountIDs.SelectedIndex
        If x < 0 Then Exit Sub

        Dim frmct As New frmAdrDetailsDLG
        frmct.UserID = My.Settings.UserID
        frmct.UserS = m_UserS
        frmct.AccountID = dtIndex.Rows(x).Item("AccountID")
        frmct.AccountName = dtIndex.Rows(x).Item("AccountName")
        frmct.EntityType = 3
        frmct.ShowDialog()
        If frmct.DialogResult = Windows.Forms.DialogResult.OK Then
        End If
        frmct.Dispose()
    End Sub

#End Region

#Region "Tab Movement"
    Private Sub TabControl1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' A tab change reloads the grid for the new tab once loading has finished.
        If lf = 0 Then Exit Sub
        Dim ts As TabItem = TabControl1.SelectedItem
        loadPage(ts.Name.ToString)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Single dispatch point for reloading the grid: the Statement tab forces one account, the
    ''' Invoices tab honours Show All, and the Balances tab lists all customers.
    ''' </summary>
    Private Sub loadPage(ByVal tabname As String)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        If tabname = "TabPageStatement" Then

            ' Statements are per account, so Show All is cleared before loading.
            chkShowAll.IsChecked = False
            loadStatement()

        ElseIf tabname = "TabPageInvoices" Then
            getOsInvoices()
        ElseIf tabname = "TabPageBalances" Then
            txtCaptionText.Text = "Status"
            dgvPreview.Columns.Clear()
            loadBalanceRpt()
            ' Checked afterwards so the printed header reads "All Customers" for this report.
            chkShowAll.IsChecked = True
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub
#End Region

#Region "Outstanding Invoices"
    Private Sub chkShowAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Reloads the current tab when Show All is toggled, except during initial loading.
        If lf = 0 Then Exit Sub
        Dim ts As TabItem = TabControl1.SelectedItem
        loadPage(ts.Name.ToString)
    End Sub

    ''' <summary>
    ''' Each age filter button reloads the current tab; getOsInvoices and setCaptionText read which
    ''' button is checked.
    ''' </summary>
    Private Sub RadioODaysMore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ts As TabItem = TabControl1.SelectedItem
        loadPage(ts.Name.ToString)
    End Sub

    Private Sub Radio30DaysMore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ts As TabItem = TabControl1.SelectedItem
        loadPage(ts.Name.ToString)
    End Sub

    Private Sub Radio60DaysMore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ts As TabItem = TabControl1.SelectedItem
        loadPage(ts.Name.ToString)
    End Sub

    Private Sub Radio90DaysMore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ts As TabItem = TabControl1.SelectedItem
        loadPage(ts.Name.ToString)
    End Sub


#End Region

#Region "dgvPreview"
    Private Sub dgvPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPreview.Click
    End Sub

    Private Sub dgvPreview_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPreview.Sorted

    End Sub
    ''' <summary>
    ''' On the Statement tab a double click re-runs the index search for the current account; on the
    ''' Invoices tab it opens the selected invoice's lines.
    ''' </summary>
    Private Sub dgvPreview_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPreview.DoubleClick
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        Dim ts As TabItem = TabControl1.SelectedItem
        If ts.Name = "TabPageStatement" Then
            ' lf is cleared so that setting the search text does not trigger another search before
            ' findIndex runs.
            lf = 0
            cmbSearchIndex.Text = dtIndex.Rows(cmbAccountIDs.SelectedIndex).Item(If(chkSearchBy.IsChecked.GetValueOrDefault(), "AccountName", "AccountID")).ToString
            lf = 1
            findIndex(cmbSearchIndex.Text)
        ElseIf ts.Name = "TabPageInvoices" Then
            ' These columns exist only in the invoice column set, so this branch depends on
            ' setdgvInvoiceColumns having built the grid.
            Dim acn As String = dgvPreview.SelectedRows(0).Cells("AccountName").Value
            Dim invno As String = dgvPreview.SelectedRows(0).Cells("InvoiceNo").Value
            Dim actno As Integer = dgvPreview.SelectedRows(0).Cells("AccountID").Value
            Dim jl As String = "SL"
            loadInvoiceDetails(invno, actno, jl, acn)
        End If
    End Sub

    ''' <summary>
    ''' Opens the invoice lines dialog for the selected grid row, passing the row's shipping, tax,
    ''' remaining and net amounts each multiplied by its conversion rate and rounded to four
    ''' decimals.
    ''' </summary>
    Private Sub loadInvoiceDetails(ByVal InvoiceNo As String, ByVal AccountID As Integer, ByVal Ledger As String, ByVal AccountName As String)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim frm As New frmInvoiceLinesDLG
        frm.InvoiceNo = InvoiceNo
        frm.AccountID = AccountID
        frm.UserID = My.Settings.UserID
        frm.UserS = m_UserS
        ' For example, Remaining 100 with ConversionRate 1.25 passes 125.0000.
        frm.shipping = Decimal.Round(dgvPreview.SelectedRows(0).Cells("Shipping").Value * dgvPreview.SelectedRows(0).Cells("ConversionRate").Value, 4)
        frm.tax = Decimal.Round(dgvPreview.SelectedRows(0).Cells("Tax").Value * dgvPreview.SelectedRows(0).Cells("ConversionRate").Value, 4)
        frm.Remaining = Decimal.Round(dgvPreview.SelectedRows(0).Cells("Remaining").Value * dgvPreview.SelectedRows(0).Cells("ConversionRate").Value, 4)
        frm.netValue = Decimal.Round(dgvPreview.SelectedRows(0).Cells("Net").Value * dgvPreview.SelectedRows(0).Cells("ConversionRate").Value, 4)
        frm.Ledger = Ledger
        frm.InvoiceDate = dgvPreview.SelectedRows(0).Cells("Date").Value
        frm.Text = "Account:  " & AccountName & "      Invoice No " + InvoiceNo
        frm.AccountName = AccountName
        frm.ShowDialog()
        If frm.DialogResult = Windows.Forms.DialogResult.OK Then
        End If
        frm.Dispose()

    End Sub


    ''' <summary>
    ''' Loads outstanding invoices older than the chosen age (0, 30, 60 or 90 days) for the selected
    ''' account, or for all accounts when Show All is checked, and binds them to the grid. It
    ''' returns False when there is no index, while loading, when nothing is selected or when the
    ''' server returns no table.
    ''' </summary>
    Private Function getOsInvoices() As Boolean
        If dtIndex.Rows.Count = 0 Then Return False
        ' This stops the load during startup and during combo rebuilds, when dtIndex may not match
        ' the selection.
        If lf = 0 Then Return False

        Dim intMonths As Integer
        Try
            dsInvoices.Clear()
            Dim RetrieveDB As rem_gen.Isj = CType(Activator.GetObject(GetType(rem_gen.Isj), locationURI), rem_gen.Isj)
            Dim x As Integer = cmbAccountIDs.SelectedIndex
            If x < 0 Then Exit Function
            Dim trandetails As New rem_gen.glExtTransactionsdata
            If RadioODaysMore.IsChecked Then
                intMonths = 0
            ElseIf Radio30DaysMore.IsChecked Then
                intMonths = 30
            ElseIf Radio60DaysMore.IsChecked Then
                intMonths = 60
            ElseIf Radio90DaysMore.IsChecked Then
                intMonths = 90
            End If
            Dim cursym As String = dtIndex.Rows(x).Item("CurrencySymbol")


            trandetails.intEntity = intMonths


            Dim actno As Integer = 0
            ' 0 is sent in place of an account ID when Show All is checked.
            If chkShowAll.IsChecked Then
                actno = 0
            Else
                actno = dtIndex.Rows(x).Item("AccountID")
            End If

            ' Despite its name, intMonths carries the age threshold in days.
            dsInvoices = RetrieveDB.osInvoicesLoad(actno, intMonths, My.Settings.UserID, m_UserS).Copy

            ' With no tables the grid keeps its previous contents, and the caption is not updated.
            If dsInvoices.Tables.Count = 0 Then
                Return False
            End If

            ' These columns are hidden in the table's column mapping; the grid's own Tax and
            ' Shipping columns are also hidden.
            dsInvoices.Tables(0).Columns("TransactionID").ColumnMapping = MappingType.Hidden
            dsInvoices.Tables(0).Columns("Tax").ColumnMapping = MappingType.Hidden
            dsInvoices.Tables(0).Columns("Shipping").ColumnMapping = MappingType.Hidden
            setdgvInvoiceColumns()
            ' Account columns are needed only when several accounts are listed.
            If chkShowAll.IsChecked = False Then
                dgvPreview.Columns("AccountID").Visible = False
                dgvPreview.Columns("AccountName").Visible = False
            End If
            dgvPreview.DataSource = dsInvoices.Tables(0)
        Catch ex As Exception
            Dim pName As String = Me.Title & ",  Error - unable to load outstanding invoice details   "
            ErrorMsgWrite.WriteMsg(pName, ex.Message, True)
            Return False
        End Try

        ' Runs only after a successful load, so the caption matches the grid.
        setCaptionText()
        Return True
    End Function

    ''' <summary>
    ''' Rebuilds the fixed invoice column set; hidden Rate, Tax, Shipping and Net columns are kept
    ''' so that setCaptionText and loadInvoiceDetails can read them by name.
    ''' </summary>
    Private Sub setdgvInvoiceColumns()

        dgvPreview.Columns.Clear()

        With dgvPreview
            .AutoGenerateColumns = False

            Dim colDate As New DataGridViewTextBoxColumn
            colDate.DataPropertyName = "Date"
            colDate.Name = "Date"
            colDate.HeaderText = "Date"
            colDate.DefaultCellStyle.Format = "d"
            colDate.FillWeight = 80
            .Columns.Add(colDate)

            Dim colAccountID As New DataGridViewTextBoxColumn
            colAccountID.DataPropertyName = "AccountID"
            colAccountID.Name = "AccountID"
            colAccountID.HeaderText = "Account"
            colAccountID.FillWeight = 80

            .Columns.Add(colAccountID)
            Dim colAccountName As New DataGridViewTextBoxColumn
            colAccountName.DataPropertyName = "AccountName"
            colAccountName.Name = "AccountName"
            colAccountName.HeaderText = "Name"
            colAccountName.FillWeight = 130

            .Columns.Add(colAccountName)
            Dim colInvoiceNo As New DataGridViewTextBoxColumn
            colInvoiceNo.DataPropertyName = "InvoiceNo"
            colInvoiceNo.Name = "InvoiceNo"
            colInvoiceNo.HeaderText = "Invoice"
            colInvoiceNo.FillWeight = 85

            .Columns.Add(colInvoiceNo)
            Dim colOriginalAmount As New DataGridViewTextBoxColumn
            colOriginalAmount.DataPropertyName = "OriginalAmount"
            colOriginalAmount.Name = "OriginalAmount"
            colOriginalAmount.HeaderText = "Original"
            colOriginalAmount.FillWeight = 100

            .Columns.Add(colOriginalAmount)

            Dim colRemaining As New DataGridViewTextBoxColumn
            colRemaining.DataPropertyName = "Remaining"
            colRemaining.Name = "Remaining"
            colRemaining.HeaderText = "Remaining"
            colRemaining.FillWeight = 100

            .Columns.Add(colRemaining)
            Dim colDays As New DataGridViewTextBoxColumn
            colDays.DataPropertyName = "Days"
            colDays.Name = "Days"
            colDays.HeaderText = "Days"
            colDays.FillWeight = 80

            .Columns.Add(colDays)

            ' The conversion rate must stay in the grid, because setCaptionText and
            ' loadInvoiceDetails both read it.
            Dim colConversionRate As New DataGridViewTextBoxColumn
            colConversionRate.DataPropertyName = "ConversionRate"
            colConversionRate.Name = "ConversionRate"
            colConversionRate.HeaderText = "Rate"
            colConversionRate.Visible = False
            .Columns.Add(colConversionRate)

            Dim colTax As New DataGridViewTextBoxColumn
            colTax.DataPropertyName = "Tax"
            colTax.Name = "Tax"
            colTax.Visible = False
            .Columns.Add(colTax)

            Dim colShipping As New DataGridViewTextBoxColumn
            colShipping.DataPropertyName = "Shipping"
            colShipping.Name = "Shipping"
            colShipping.Visible = False
            .Columns.Add(colShipping)

            Dim colNet As New DataGridViewTextBoxColumn
            colNet.DataPropertyName = "Net"
            colNet.Name = "Net"
            colNet.Visible = False
            .Columns.Add(colNet)


        End With
    End Sub

    ''' <summary>
    ''' Writes the invoice tab caption with the age threshold, invoice count and total remaining.
    ''' </summary>
    Private Sub setCaptionText()
        Dim total As Decimal
        Dim curSym As String
        Dim i As Integer
        Try
            curSym = My.Settings.CurrencySymbol
            Dim days As Integer
            If RadioODaysMore.IsChecked Then
                days = 0
            ElseIf Radio30DaysMore.IsChecked Then
                days = 30
            ElseIf Radio60DaysMore.IsChecked Then
                days = 60
            ElseIf Radio90DaysMore.IsChecked Then
                days = 90
            End If
            ' For a single account the total is summed as shown and labelled with that account's
            ' currency symbol.
            If Not chkShowAll.IsChecked Then
                For i = 0 To dgvPreview.Rows.Count - 1
                    'calculate total remaining in account currency
                    total = dgvPreview.Rows(i).Cells("Remaining").Value + total
                Next
                curSym = dtIndex.Rows(cmbAccountIDs.SelectedIndex).Item("CurrencySymbol")
            Else
                ' For all accounts each remaining amount is divided by its rate before summing,
                ' and the total keeps the settings symbol; Remaining 150 at rate 1.5 and 40 at
                ' rate 1 total 140.
                For i = 0 To dgvPreview.Rows.Count - 1
                    'calculate total remaining in selected currency
                    total = (dgvPreview.Rows(i).Cells("Remaining").Value / dgvPreview.Rows(i).Cells("ConversionRate").Value) + total

                Next
            End If
            ' This caption is also printed under the table of the ageing-invoices PDF.
            txtCaptionText.Text = "More than days: " + CStr(days) + "   Invoices: " + dgvPreview.Rows.Count.ToString + "    Total: " + curSym + " " + total.ToString("N2")

        Catch ex As Exception
            Dim pName As String = Me.Title & ",  Error - unable to read outstanding invoice balance totals   "
            ErrorMsgWrite.WriteMsg(pName, ex.Message, True)
        End Try
    End Sub
    Private Sub chkShowLastZeroBal_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim ts As TabItem = TabControl1.SelectedItem
        loadPage(ts.Name.ToString)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Loads the selected account's balance log between the start of the from-month and the end of
    ''' the till-month, then rewrites the Dr, Cr and Balance cells as display text.
    ''' </summary>
    Private Sub loadStatement()
        Try
            dsInvoices.Clear()

            Dim RetrieveDB As rem_gen.IslBalanceLogload = CType(Activator.GetObject(GetType(rem_gen.IslBalanceLogload), locationURI), rem_gen.IslBalanceLogload)
            Dim trandetails As New rem_gen.glExtTransactionsdata
            ' Any day picked in the from-month becomes the first of that month at midnight.
            trandetails.fromDate = New DateTime(wfdateTimeFromPicker.Value.Year, wfdateTimeFromPicker.Value.Month, 1, 0, 0, 0)
            ' The till date becomes the last day of its month at 23:59:59; a February in a leap
            ' year gives day 29.
            trandetails.tillDate = New DateTime(wfdateTimeTillPicker.Value.Year, wfdateTimeTillPicker.Value.Month, Date.DaysInMonth(wfdateTimeTillPicker.Value.Year, wfdateTimeTillPicker.Value.Month), 23, 59, 59)

            ' The zero-balance checkbox is passed to the server as 1 or 0 in intEntity.
            If chkShowLastZeroBal.IsChecked Then
                trandetails.intEntity = 1
            Else
                trandetails.intEntity = 0
            End If
            Dim x As Integer = cmbAccountIDs.SelectedIndex
            If x < 0 Then Exit Sub
            trandetails.AccountID = dtIndex.Rows(x).Item("AccountID")

            dsInvoices = RetrieveDB.loadAccountBalanceLogCu(trandetails, My.Settings.UserID, m_UserS).Copy


            dgvPreview.Columns.Clear()
            setdgvStatementColumns()

            dgvPreview.DataSource = dsInvoices.Tables(0)
            Dim i As Integer
            For i = 0 To dgvPreview.Rows.Count - 1
                ' Zero debits or credits are blanked, and other values are reformatted with four
                ' decimals; 1500 becomes "1,500.0000" under a culture that groups with commas.
                If dgvPreview.Rows(i).Cells("Dr").Value = 0 Then
                    dgvPreview.Rows(i).Cells("Dr").Value = ""
                End If
                If dgvPreview.Rows(i).Cells("Cr").Value = 0 Then
                    dgvPreview.Rows(i).Cells("Cr").Value = ""
                End If
                If dgvPreview.Rows(i).Cells("Dr").Value <> "" Then
                    dgvPreview.Rows(i).Cells("Dr").Value = CDec(dgvPreview.Rows(i).Cells("Dr").Value).ToString("N4")
                End If
                If dgvPreview.Rows(i).Cells("Cr").Value <> "" Then
                    dgvPreview.Rows(i).Cells("Cr").Value = CDec(dgvPreview.Rows(i).Cells("Cr").Value).ToString("N4")
                End If

                ' Balance shows the hidden prefix column, two spaces and BalanceDec to four
                ' decimals; the PDF copies this text as it is.
                dgvPreview.Rows(i).Cells("Balance").Value = dgvPreview.Rows(i).Cells("BalancePrefix").Value + "  " + CDec(dgvPreview.Rows(i).Cells("BalanceDec").Value).ToString("N4")
            Next
            ' With the checkbox set, the caption also carries the balance line from indexBinding.
            If chkShowLastZeroBal.IsChecked Then
                txtCaptionText.Text = "from " + SharedFunctions.glPeriods.returnMonthName(wfdateTimeFromPicker.Value.Month) + " " + wfdateTimeFromPicker.Value.Year.ToString + " to " + SharedFunctions.glPeriods.returnMonthName(wfdateTimeTillPicker.Value.Month) + " " + wfdateTimeTillPicker.Value.Year.ToString + "   " + lblBalance.Text
            Else
                txtCaptionText.Text = "from " + SharedFunctions.glPeriods.returnMonthName(wfdateTimeFromPicker.Value.Month) + " " + wfdateTimeFromPicker.Value.Year.ToString + " to " + SharedFunctions.glPeriods.returnMonthName(wfdateTimeTillPicker.Value.Month) + " " + wfdateTimeTillPicker.Value.Year.ToString
            End If
        Catch ex As Exception
            Dim pName As String = Me.Title & " , Error  - unable to load customer statement  "
            ErrorMsgWrite.WriteMsg(pName, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the statement columns; BalancePrefix and BalanceDec are hidden but must exist,
    ''' because loadStatement builds Balance from them.
    ''' </summary>
    Private Sub setdgvStatementColumns()

        dgvPreview.Columns.Clear()

        With dgvPreview
            .AutoGenerateColumns = False

            Dim colDate As New DataGridViewTextBoxColumn
            colDate.DataPropertyName = "Date"
            colDate.Name = "Date"
            colDate.HeaderText = "Date"
            colDate.DefaultCellStyle.Format = "d"
            .Columns.Add(colDate)

            Dim colReference As New DataGridViewTextBoxColumn
            colReference.DataPropertyName = "Reference"
            colReference.Name = "Reference"
            colReference.HeaderText = "Reference"


            .Columns.Add(colReference)
            Dim colDr As New DataGridViewTextBoxColumn
            colDr.DataPropertyName = "Dr"
            colDr.Name = "Dr"
            colDr.HeaderText = "Dr"

            .Columns.Add(colDr)
            Dim colCr As New DataGridViewTextBoxColumn
            colCr.DataPropertyName = "Cr"
            colCr.Name = "Cr"
            colCr.HeaderText = "Cr"

            .Columns.Add(colCr)
            Dim colBalance As New DataGridViewTextBoxColumn
            colBalance.DataPropertyName = "Balance"
            colBalance.Name = "Balance"
            colBalance.HeaderText = "Balance"

            .Columns.Add(colBalance)
            Dim colBalancePrefix As New DataGridViewTextBoxColumn
            colBalancePrefix.DataPropertyName = "BalancePrefix"
            colBalancePrefix.Name = "BalancePrefix"
            colBalancePrefix.Visible = False

            .Columns.Add(colBalancePrefix)

            Dim colBalanceDec As New DataGridViewTextBoxColumn
            colBalanceDec.DataPropertyName = "BalanceDec"
            colBalanceDec.Name = "BalanceDec"
            colBalanceDec.Visible = False

            .Columns.Add(colBalanceDec)

        End With
    End Sub

    Private Sub chkShowCreditBalances_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim ts As TabItem = TabControl1.SelectedItem
        loadPage(ts.Name.ToString)
        e.Handled = True
    End Sub


    ''' <summary>
    ''' Lists all customers whose debit balance, or credit balance when the checkbox is checked,
    ''' exceeds the threshold in txtBalanceRpt, using columns generated from the returned table.
    ''' </summary>
    Private Sub loadBalanceRpt()
        Try
            Dim RetrieveDB As rem_gen.IcustReports = CType(Activator.GetObject(GetType(rem_gen.IcustReports), locationURI), rem_gen.IcustReports)
            ' Non-decimal input is replaced by 0 before conversion, so CDec below gets a valid
            ' number.
            If Not SharedFunctions.verifyDecimal.valid(txtBalanceRpt.Text) Then
                txtBalanceRpt.Text = 0
            End If
            ' This report has no column builder, so the grid generates its columns from the
            ' returned table.
            dgvPreview.AutoGenerateColumns = True
            ' Mode 2 asks for debit balances and mode 1 for credit balances.
            If Not chkShowCreditBalances.IsChecked Then
                dgvPreview.DataSource = RetrieveDB.indexRptByBalance(CDec(txtBalanceRpt.Text), 2, My.Settings.UserID, m_UserS).Tables(0)
            Else
                dgvPreview.DataSource = RetrieveDB.indexRptByBalance(CDec(txtBalanceRpt.Text), 1, My.Settings.UserID, m_UserS).Tables(0)
            End If

            'exchange rate column set to invisible
            dgvPreview.Columns("ConversionRate").Visible = False
            ' The caption repeats the threshold and the number of rows returned.
            If chkShowCreditBalances.IsChecked = False Then
                txtCaptionText.Text = "Debit Balances Exceeding " + My.Settings.CurrencySymbol + " " + txtBalanceRpt.Text + " - Customer Records: " + dgvPreview.Rows.Count.ToString
            Else
                txtCaptionText.Text = "Credit Balances Exceeding " + My.Settings.CurrencySymbol + " " + txtBalanceRpt.Text + " - Customer Records: " + dgvPreview.Rows.Count.ToString
            End If
        Catch ex As Exception
            Dim pName As String = Me.Title & " , Error  - unable to load balance report "
            ErrorMsgWrite.WriteMsg(pName, ex.Message, True)
        End Try

    End Sub

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ts As TabItem = TabControl1.SelectedItem
        loadPage(ts.Name.ToString)
    End Sub
#End Region
    ''' <summary>
    ''' Saves history and settings when the page is unloaded, so they are restored by Page_Loaded on
    ''' the next visit.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        saveIndexes()

    End Sub
    ''' <summary>
    ''' Writes up to 25 search history entries, led by the current account's ID or name depending on
    ''' the search mode, then stores the search mode, PDF folder, balance threshold and from-date in
    ''' the registry. Each part has its own Try, so one failure does not stop the rest.
    ''' </summary>
    Private Sub saveIndexes()

        Try

            Dim cm As String = "0"
            Dim x As Integer
            x = cmbAccountIDs.SelectedIndex
            ' The current account is pushed to the top of the history, replacing any earlier copy,
            ' so the next visit opens on it.
            If x >= 0 Then
                If chkSearchBy.IsChecked = False Then
                    cm = dtIndex.Rows(x).Item("AccountID")
                ElseIf chkSearchBy.IsChecked Then
                    cm = dtIndex.Rows(x).Item("AccountName")
                End If
                If cmbSearchIndex.Items.Contains(cm) Then
                    cmbSearchIndex.Items.Remove(cm)
                End If
                cmbSearchIndex.Items.Insert(0, cm)
            End If
            Dim pName As String
            x = 0
            ' With an empty history no file is written, and any earlier file is left as it is.
            If cmbSearchIndex.Items.Count > 0 Then
                Dim swp As New System.IO.StreamWriter(My.Application.Info.DirectoryPath & "\" & Me.Name & "index99.txt", False)
                For Each pName In cmbSearchIndex.Items
                    If pName > "" Then
                        swp.WriteLine(pName)
                    End If
                    ' x counts every item visited, blank ones included, so at most 25 items are
                    ' looked at and at most 25 lines written.
                    x = x + 1
                    If x = 25 Then
                        Exit For
                    End If
                Next
                swp.Close()
            End If
        Catch ex As Exception
        End Try
        Try
            Dim [global] As Integer
            ' CInt turns checked into -1 and unchecked into 0, which Page_Loaded reads back with a
            ' non-zero test.
            [global] = CInt(chkSearchBy.IsChecked)
            Dim regKey As Microsoft.Win32.RegistryKey
            ' The subkey is opened writable and is named after the page, so each page keeps its
            ' own values.
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If Not regKey Is Nothing Then
                regKey.SetValue("filter", [global].ToString)
                regKey.Close()
            Else
                'procure install
                Dim regKey1 As Microsoft.Win32.RegistryKey

                ' When the page's subkey does not exist yet, it is created one level at a time
                ' under the current user's Software key; whichever setting runs first creates it,
                ' and the later ones open it.
                regKey1 = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim regKey2 As Microsoft.Win32.RegistryKey = regKey1.CreateSubKey("Beltevex")
                Dim regKey3 As Microsoft.Win32.RegistryKey = regKey2.CreateSubKey(Me.Name)
                regKey3.SetValue("filter", [global].ToString)
                regKey3.Close()
                regKey2.Close()
                regKey1.Close()
            End If
        Catch ex As Exception
            'administrator logon required for write access
        End Try
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If Not regKey Is Nothing Then
                regKey.SetValue("filepath", filepath)
                regKey.Close()
            Else
                'procure install
                Dim regKey1 As Microsoft.Win32.RegistryKey

                regKey1 = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim regKey2 As Microsoft.Win32.RegistryKey = regKey1.CreateSubKey("Beltevex")
                Dim regKey3 As Microsoft.Win32.RegistryKey = regKey2.CreateSubKey(Me.Name)
                regKey3.SetValue("filepath", filepath)
                regKey3.Close()
                regKey2.Close()
                regKey1.Close()
            End If
        Catch ex As Exception
            'administrator logon required for write access
        End Try
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If Not regKey Is Nothing Then
                regKey.SetValue("balance", txtBalanceRpt.Text)
                regKey.Close()
            Else
                'procure install
                Dim regKey1 As Microsoft.Win32.RegistryKey

                regKey1 = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim regKey2 As Microsoft.Win32.RegistryKey = regKey1.CreateSubKey("Beltevex")
                Dim regKey3 As Microsoft.Win32.RegistryKey = regKey2.CreateSubKey(Me.Name)
                regKey3.SetValue("balance", txtBalanceRpt.Text)
                regKey3.Close()
                regKey2.Close()
                regKey1.Close()
            End If
        Catch ex As Exception
            'administrator logon required for write access
        End Try
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            If Not regKey Is Nothing Then
                ' The from-date is stored as text and converted back to a date when Page_Loaded
                ' assigns it to the picker.
                regKey.SetValue("fromDate", wfdateTimeFromPicker.Value.ToString)
                regKey.Close()
            Else
                'procure install
                Dim regKey1 As Microsoft.Win32.RegistryKey

                regKey1 = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software", True)
                Dim regKey2 As Microsoft.Win32.RegistryKey = regKey1.CreateSubKey("Beltevex")
                Dim regKey3 As Microsoft.Win32.RegistryKey = regKey2.CreateSubKey(Me.Name)
                regKey3.SetValue("fromDate", wfdateTimeFromPicker.Value.ToString)
                regKey3.Close()
                regKey2.Close()
                regKey1.Close()
            End If
        Catch ex As Exception
            'administrator logon required for write access
        End Try

    End Sub


    Private Sub BackKey_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
    End Sub

End Class
