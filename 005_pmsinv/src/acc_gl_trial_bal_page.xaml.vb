' Shows a trial balance, a profit and loss preview or a balance sheet in one shared grid, choosing
' the report from the selected tab. Each load asks a remote report service for a DataSet, copies
' its first table into dtPreview, turns Dr and Cr into N4 text and binds the grid to that table.
' Printing, the three PDF builders, the Excel copy and the account drill-down all read that same
' table or grid. Closing stock edits recompute the derived rows in place, and the post button
' sends closing entries to the general ledger. The PDF folder is read from the per-user registry
' on load and written back on unload.
Imports Microsoft.Win32
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Windows.Threading
Imports Manco
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Drawing
Imports rem_gen
Imports TabItem = System.Windows.Controls.TabItem
Imports System.Windows.Navigation

Public Class acc_gl_trial_bal_page
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Set only through the write-only UserS property. It is passed unchanged as the last argument
    ''' to every server call and to each GeneralLedgerWindow opened from here; nothing on this page
    ''' reads or checks its value.
    ''' </summary>
    Private m_UserS As String
    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property
    ''' <summary>
    ''' The one table behind the grid. Each load method replaces it with a copy of the server's
    ''' first table. The print handler, the PDF builders, the closing stock edits and postToPL all
    ''' work on whatever the last load left here, so switching tabs changes what every one of them
    ''' acts on.
    ''' </summary>
    Dim dtPreview As DataTable = New DataTable
    ''' <summary>
    ''' Stays 0 until Page_Loaded has styled the grid and is about to load the first tab.
    ''' TabControl1_SelectionChanged and loadTrialBalance return at once while it is 0, so selection
    ''' events raised before that point load nothing.
    ''' </summary>
    Dim lf As Integer = 0
    ''' <summary>
    ''' Row cursor for printing. It is reset to 0 before each print job and advanced by
    ''' dgvPreview_Print, so each PrintPage call resumes at the first row the previous page did not
    ''' print.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Page counter for printing. It is reset together with lp and raised once per printed page for
    ''' the footer.
    ''' </summary>
    Dim pc As Integer

    ''' <summary>
    ''' Folder for generated PDFs. It is read from the registry in Page_Loaded, changed by
    ''' btnFilePath_Click and written back in saveIndex. The three PDF builders refuse to run unless
    ''' it names an existing directory.
    ''' </summary>
    Dim filepath As String = ""    'used for both profit loss and balance sheet
    ''' <summary>
    ''' Full path of the last PDF written: folder, file name and .pdf. It stays empty until a PDF
    ''' builder reaches its save step, and btnPDFOpen_Click relies on that to tell whether there is
    ''' anything to open.
    ''' </summary>
    Dim fullpath As String = ""
    ''' <summary>
    ''' GL default account IDs, filled in by getProfitLoss and getClosingStock during a post. A
    ''' value of 0 means not found, which btnProfitLossPost_Click checks before posting. They are
    ''' never cleared between posts.
    ''' </summary>
    Dim ProfitLossID, CloseStockID, TradingID As Integer
    ''' <summary>
    ''' Order matters here. The folder is read and the grid styled before lf is set to 1, and only
    ''' then is the selected tab loaded, because loadTrialBalance does nothing while lf is 0. A
    ''' failure in the outer steps is reported once and leaves the grid empty.
    ''' </summary>
    Private Sub Page_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            statBarSettings()
            Try
                Dim regKey As Microsoft.Win32.RegistryKey
                ' The key is opened read-only under the current user, at a path ending in this
                ' page's Name; saveIndex writes the same path. A missing key or value leaves
                ' filepath empty, and any registry error also resets it to empty rather than
                ' stopping the load.
                regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, False)
                If Not regKey Is Nothing Then
                    filepath = regKey.GetValue("filepath", "")
                    regKey.Close()
                End If
            Catch ex As Exception
                filepath = ""
            End Try

            ' The label and tooltip show the folder as read, even when it is empty or no longer
            ' exists on disk.
            lblpdfFilepath.Text = "filepath: " & filepath
            btnFilePath.ToolTip = "filepath: " & filepath
            ' Both closing stock labels get the currency symbol from settings appended.
            lblClosingStockValue.Text = "Closing Stock Value   " & My.Settings.CurrencySymbol
            lblClosingStockValueBalsh.Text = "Closing Stock Value   " & My.Settings.CurrencySymbol
            setdgvPreview_Style()
            lf = 1
            ' SelectedItem is taken as a TabItem, and its Name, not its header, picks the report
            ' in loadPage.
            Dim mt As TabItem = TabControl1.SelectedItem
            loadPage(mt.Name)

        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to load "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub
    Private Sub statBarSettings()
        Try
        Catch ex As Exception
            Dim strError As String = Me.Title & "  Error - unable to apply settngs  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the admin form modally and disposes it once it closes, whichever button closed it.
    ''' </summary>
    Private Sub mnuConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frmax As New frmAdmin
        If frmax.ShowDialog() = Windows.Forms.DialogResult.OK Then

        End If
        frmax.Dispose()
    End Sub
    ''' <summary>
    ''' Goes back in the page's navigation history when there is any. Otherwise, as when this is the
    ''' first page in its frame, it navigates to HomePage.xaml by a relative URI; btnOK_Click does
    ''' the same.
    ''' </summary>
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack = True Then
                Me.NavigationService.GoBack()
            Else
                Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to close", ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Shuts down the whole WPF application, not just this page.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub mnuAdminHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getHelpFile()
    End Sub
    Private Sub mnuAdminAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim fr As New frmAbout
        fr.Show()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    ''' <summary>
    ''' Navigates this page's host to the absolute manualURL from settings; the third argument asks
    ''' for external content to be sandboxed. A bad or empty URL raises an exception, which is
    ''' reported here rather than passed on.
    ''' </summary>
    Private Sub getHelpFile()
        Try
            Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
            ns.Navigate(New Uri(My.Settings.manualURL), UriKind.Absolute, True)
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to load help file url "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack = True Then
                Me.NavigationService.GoBack()
            Else
                Dim ns As NavigationService = NavigationService.GetNavigationService(Me)
                ns.Navigate(New Uri("HomePage.xaml", UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to close "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' The browser opens at the current folder only when that folder still exists. A chosen folder
    ''' updates filepath and the labels at once, but it reaches the registry only when the page
    ''' unloads. Any error is swallowed and leaves filepath as it was.
    ''' </summary>
    Private Sub btnFilePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim fbd As New System.Windows.Forms.FolderBrowserDialog
        Try
            If My.Computer.FileSystem.DirectoryExists(filepath) = True Then
                fbd.SelectedPath = filepath
            End If
            If fbd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                filepath = fbd.SelectedPath
                lblpdfFilepath.Text = "filepath: " & filepath
                btnFilePath.ToolTip = "filepath: " & filepath
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Opens the last PDF written with the program associated with PDF files. Failures are reported.
    ''' </summary>
    Private Sub btnPDFOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' fullpath stays empty until a PDF builder sets it, so nothing can be opened before a PDF
        ' has been made in this page instance.
        If fullpath = "" Then
            MessageBox.Show("Save as PDF file before opening", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Try
            ' A ProcessStartInfo built from a file path starts, through the shell, the program
            ' registered for that file type. Disposing the Process object frees only this handle;
            ' the viewer keeps running.
            Dim p As New Process()
            Dim start As ProcessStartInfo = New ProcessStartInfo(fullpath)
            p.StartInfo = start
            p.Start()
            p.Dispose()
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to open file "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub

    Private Sub setdgvPreview_Style()    'this is a view for viewing the datatable
        With dgvPreview
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .AutoGenerateColumns = True        '  columns are created with datatable
            .AutoSizeColumnsMode = Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill    ' columns fill the display area
            .ReadOnly = True

            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
        End With
    End Sub

    Private Sub btnPrintDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Checks for at least one installed printer before any dialog is shown.
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count <= 0 Then
            MsgBox("No installed printers found", vbOKOnly, Me.Title)
            Exit Sub
        End If
        stdprint()
    End Sub
    Private Sub stdprint()
        setdgvPreview_Print()
    End Sub
    Private Sub setdgvPreview_Print()   ' for printing datable in grid view /trial balance ledger transactions.......
        ' Builds a portrait PrintDocument named after the page title and wires dgvPreview_Print to
        ' its PrintPage event. lp and pc are reset only when the user confirms the dialog, just
        ' before Print, so each job starts at the first grid row and at page 1. Print calls
        ' dgvPreview_Print once per page until it reports no more pages.
        Dim pd As New Printing.PrintDocument
        pd.DefaultPageSettings.Landscape = False
        pd.DocumentName = Me.Title

        'Standard print dialog
        AddHandler pd.PrintPage, AddressOf dgvPreview_Print
        Dim pdi As New PrintDialog
        pdi.Document = pd
        Dim res As DialogResult = pdi.ShowDialog

        If res = Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            pd.Print()
        End If
    End Sub

    ''' <summary>
    ''' Draws one page: the account name, the selected tab's header and the caption, then a rule,
    ''' the column headers and as many grid rows as fit, starting at lp. Only visible columns are
    ''' printed, so columns hidden through ColumnMapping never appear. Each page ends with a footer
    ''' rule, the page number, the print time and the user name.
    ''' </summary>
    Private Sub dgvPreview_Print(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim prtfont As New Drawing.Font("Times New Roman", 14, FontStyle.Bold)      'set font for drawing text
            Dim regfont As New Drawing.Font("Arial", 10)      'set font for drawing text
            Dim prtFontSmall As New Drawing.Font("Arial", 7)
            Dim colCount, colWidth, lpp, c As Integer
            Dim xpos As Single = e.MarginBounds.Left
            Dim ypos As Single = e.MarginBounds.Top
            ' rowheight comes from the 7-point font and sets both cell height and row spacing.
            ' rowtext comes from the 10-point font and spaces the heading lines.
            Dim rowheight As Single = prtFontSmall.GetHeight(e.Graphics)        'row height controls how far apart each row is
            Dim rowtext As Single = regfont.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, prtfont, System.Drawing.Brushes.Black, xpos, ypos)
            ypos += rowtext
            ypos += rowtext
            Dim mt As TabItem = TabControl1.SelectedItem
            e.Graphics.DrawString(mt.Header, regfont, System.Drawing.Brushes.Black, xpos, ypos)
            ypos += rowtext
            ypos += rowtext
            e.Graphics.DrawString(txtCaptionText.Text, prtFontSmall, System.Drawing.Brushes.Black, xpos, ypos)
            ypos += rowtext
            Dim p1 As New Point(e.MarginBounds.Left, ypos)
            Dim p2 As New Point(e.MarginBounds.Right, ypos)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)
            ypos += rowheight
            ' Counts the visible columns so the printable width can be shared equally among them.
            For c = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(c).Visible = True Then
                    colCount += 1
                End If
            Next
            colWidth = e.MarginBounds.Right - e.MarginBounds.Left        'width of the printable part of the page
            ' The quotient is rounded when it is stored as an Integer. For example, a 650-wide
            ' margin area over 4 visible columns gives 162.5, which is stored as 162. With no
            ' visible columns the division gives infinity, the conversion throws and the catch
            ' reports a print error.
            colWidth = colWidth / colCount        'this is width of each column
            Dim stringCell As New System.Drawing.StringFormat
            ' Ellipsis trimming cuts long header text at the column's right edge instead of
            ' letting it run into the next column.
            stringCell.Trimming = StringTrimming.EllipsisCharacter
            For c = 0 To dgvPreview.Columns.Count - 1
                If dgvPreview.Columns(c).Visible = True Then
                    Dim rec As New RectangleF(xpos, ypos, colWidth, rowheight)
                    e.Graphics.DrawString(dgvPreview.Columns(c).HeaderText.ToString, prtFontSmall, System.Drawing.Brushes.Black, rec, stringCell)
                    xpos += colWidth
                End If
            Next
            ypos += rowtext
            xpos = e.MarginBounds.Left
            ' Each printed row takes two rowheights, one for the text and one for the gap, so the
            ' space left above a 25-unit bottom reserve is divided by 2 × rowheight. For example,
            ' with a bottom of 1000, ypos of 200 and rowheight 11, (1000 − 25 − 200) / 22 is about
            ' 35.2, so 35 rows fit on the page.
            lpp = (e.MarginBounds.Bottom - 25 - ypos) / (rowheight + rowheight)     'number of lines that will fit on the page
            Dim r As Integer = 0
            Do While r < lpp
                ' lp carries over between PrintPage calls, so this ends the page early once the
                ' last grid row has printed.
                If lp = dgvPreview.Rows.Count Then Exit Do
                For c = 0 To dgvPreview.Columns.Count - 1

                    If dgvPreview.Columns(c).Visible = True Then
                        Dim rect As New RectangleF(xpos, ypos, colWidth, rowheight)
                        ' The grid's last column, not the last visible one, is drawn without
                        ' trimming; every other column gets the ellipsis.
                        If c < dgvPreview.Columns.Count - 1 Then
                            stringCell.Trimming = StringTrimming.EllipsisCharacter
                        Else
                            stringCell.Trimming = StringTrimming.None
                        End If
                        ' Cells typed as DateTime with a non-empty formatted value are parsed
                        ' again and printed as short dates, which drops any time part. Other cells
                        ' print their formatted value as the grid shows it, so Dr and Cr appear in
                        ' the N4 form the loaders gave them.
                        If dgvPreview.Rows(lp).Cells(c).ValueType.ToString = "System.DateTime" AndAlso Convert.ToString(dgvPreview.Rows(lp).Cells(c).FormattedValue) <> "" Then
                            e.Graphics.DrawString(Date.Parse(dgvPreview.Rows(lp).Cells(c).FormattedValue.ToString).ToShortDateString, prtFontSmall, System.Drawing.Brushes.Black, rect, stringCell)
                        Else
                            e.Graphics.DrawString(dgvPreview.Rows(lp).Cells(c).FormattedValue.ToString, prtFontSmall, System.Drawing.Brushes.Black, rect, stringCell)
                        End If
                        xpos += rect.Width
                    End If
                Next
                ypos += rowheight    'should the skip a line between rows this is where.....
                ypos += rowheight
                xpos = e.MarginBounds.Left
                r += 1
                lp += 1
            Loop
            ' HasMorePages makes the print system raise PrintPage again; it is True while rows
            ' after lp remain unprinted.
            If lp < dgvPreview.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            p1 = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            p2 = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(System.Drawing.Pens.Black, p1, p2)
            ' pc counts pages across PrintPage calls, so the footers number a job's pages 1, 2, 3
            ' and so on.
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, prtFontSmall, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, prtFontSmall, System.Drawing.Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' The fonts and the string format are created for every page and disposed here. An
            ' exception before this point skips the disposal and ends the job with an error
            ' message.
            prtfont.Dispose()
            regfont.Dispose()
            prtFontSmall.Dispose()
            stringCell.Dispose()

        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub

    Private Sub btnCreatePDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Dispatches to the PDF builder for the selected tab by Name; a tab with any other name
        ' makes no PDF. Each builder reads dtPreview, so the PDF reflects the last load plus any
        ' closing stock edits made on that tab.
        Dim mt As TabItem = TabControl1.SelectedItem
        If mt.Name = "TabPageTrialBalance" Then
            Call trialBalPDF()
            Exit Sub
        End If
        If mt.Name = "TabPageProfitLoss" Then
            Call ProfitLossPreviewPDF()
            Exit Sub
        End If
        If mt.Name = "TabPageBalanceSheet" Then
            Call BalshPDF()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Builds and saves the trial balance PDF from dtPreview and returns True on success. It
    ''' returns False with no message from the builder if the folder check fails or dtPreview is
    ''' empty, and False after reporting any other failure. Rows go into a five-column table that is
    ''' measured after every row and split onto a new page when it would cross the limit. Page
    ''' footers are drawn only once all pages exist, because they need the total page count.
    ''' </summary>
    Private Function trialBalPDF() As Boolean
        If My.Computer.FileSystem.DirectoryExists(filepath) = False Then
            MessageBox.Show("The file path where PDF documents are saved must be specified.", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        End If
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim objMemStream As System.IO.MemoryStream = Nothing
        Dim img As System.Drawing.Image = Nothing
        Try
            ' Exit Function inside the Try still runs the Finally block. With no rows, no file is
            ' written and fullpath keeps its previous value.
            If dtPreview.Rows.Count = 0 Then Exit Function
            Dim fs As FileStream

            ' The account name, stripped of white space and cut to its first 30 characters, goes
            ' into the file name.
            Dim sTitle As String = SharedFunctions.StripWhiteSpace.stripped(My.Settings.AccountName)
            If sTitle.Length > 30 Then
                sTitle = sTitle.Substring(0, 30)
            End If
            ' The name joins the report type, the trimmed account name, the year, the short month
            ' name from returnMonthNameShort and the day, and then safeFileName.clean is applied.
            ' Two runs on the same day give the same name, and FileMode.Create below overwrites
            ' the earlier file.
            Dim fname As String = "TrialBalance-" & sTitle & "-" & Now.Year.ToString & "-" & SharedFunctions.glPeriods.returnMonthNameShort(Now.Month).ToString & "-" & Now.Day.ToString
            fname = SharedFunctions.safeFileName.clean(fname)

            Dim pdf As Siberix.PDF.Document
            pdf = New Siberix.PDF.Document()
            pdf.Options.Compress = True              'optimize to save space
            pdf.Options.Encode = True               'embed fonts when possible
            pdf.Info.Title = "Trial Balance"
            pdf.Info.Author = My.Settings.AccountName
            pdf.Info.Creator = "PMS Inventory and Production Systems (www.inventory-systems.example)"
            ' textHeaderStyle is used for the account name, txtStyle for the title line,
            ' heading1Style for column headings and regStyle for body cells.
            Dim regStyle, heading1Style, textHeaderStyle, smalltextstyle As Siberix.Drawing.Layout.Style     'create style to be applied throughout  the document

            Dim txtStyle As Siberix.Drawing.Layout.Style

            textHeaderStyle = New Siberix.Drawing.Layout.Style
            textHeaderStyle.Font = New System.Drawing.Font("Times New Roman", 16, FontStyle.Bold)
            textHeaderStyle.Brush = New SolidBrush(System.Drawing.Color.Black)
            txtStyle = New Siberix.Drawing.Layout.Style      'this defines the font from which all other font are based on
            txtStyle.Font = New System.Drawing.Font("Arial", 10, FontStyle.Regular)
            txtStyle.Brush = New SolidBrush(System.Drawing.Color.DarkBlue)
            regStyle = New Siberix.Drawing.Layout.Style
            regStyle.Font = New System.Drawing.Font("Arial", 8)
            regStyle.Brush = New SolidBrush(System.Drawing.Color.Black)
            heading1Style = New Siberix.Drawing.Layout.Style
            heading1Style.Font = New System.Drawing.Font("Arial", 8, FontStyle.Bold)
            heading1Style.Brush = New SolidBrush(System.Drawing.Color.Black)
            smalltextstyle = New Siberix.Drawing.Layout.Style
            smalltextstyle.Font = New System.Drawing.Font("Arial", 7, FontStyle.Bold)
            smalltextstyle.Brush = New SolidBrush(System.Drawing.Color.Black)

            Dim rptTable As Siberix.Drawing.Layout.Table.Table = Nothing     'define an instance of datatable. used for main body of bs.
            Dim row As Siberix.Drawing.Layout.Table.Row = Nothing
            Dim cell As Siberix.Drawing.Layout.Table.Cell = Nothing
            Dim text As Siberix.Drawing.Layout.Text.Text = Nothing       'do objects that are in a cell

            Dim p1 As Siberix.PDF.Page       'create object of page
            p1 = pdf.Pages.AddPage()
            ' A white filled rounded box is painted behind the heading area before any text is
            ' drawn; the pen is then set back to black.
            p1.Graphics.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.White)        'this is the border line of the box
            p1.Graphics.Pen = New System.Drawing.Pen(System.Drawing.Color.White)
            p1.Graphics.DrawRoundRect(20, 35, 570, 125, 5, 5, Siberix.Drawing.PaintMode.Fill)     'x,y,width,height,cornera,cornerb
            p1.Graphics.Pen = New System.Drawing.Pen(System.Drawing.Color.Black)
            ' The heading is one centered Text block: the account name, a blank line, then the
            ' title and the long date in txtStyle.
            text = New Siberix.Drawing.Layout.Text.Text
            text.Style = textHeaderStyle
            text.Alignment = Siberix.Drawing.Layout.TextAlignment.Center
            text.AddContent(My.Settings.AccountName & vbCr)
            text.AddContent(vbCr)
            text.AddContent("Trial Balance at " & Now.ToLongDateString, txtStyle)
            text.AddContent(vbCr)
            text.AddContent(vbCr)

            Dim dt As New DataTable
            Dim ap As New Bse
            ' Only the first row of the copied logo table is looked at, and a DBNull Logo means no
            ' image is drawn.
            dt = ap.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy     'if a logo then will exist in datetable
            If dt.Rows.Count > 0 Then
                If IsDBNull(dt.Rows(0).Item("Logo")) = False Then
                    Dim pictureData As Byte() = CType(dt.Rows(0).Item("Logo"), Byte())
                    ' The image is built from a memory stream over the stored bytes. GDI+ needs
                    ' that stream open for as long as the image is in use, so both are disposed
                    ' only in Finally, after the PDF has been generated.
                    objMemStream = New System.IO.MemoryStream(pictureData)
                    objMemStream.Position = 0
                    img = System.Drawing.Image.FromStream(objMemStream)
                    p1.Graphics.DrawImage(img, 75, 440, 20, img.Width, img.Height)
                End If
            End If

            ' regStyle is set before the last line break. The block is then measured at 560 wide
            ' and drawn at left 25, top 45.
            text.Style = regStyle
            text.AddContent(vbCr)
            text.Width = 560
            text.Measure(p1.Graphics)
            text.Left = 25
            text.Top = 45
            text.Draw(p1.Graphics)

            ' blnfirstpg picks the table top: 145.5 on the first page, below the heading box, and
            ' 65 on later pages. convertedY is the lowest point a table may reach. blnNewHead asks
            ' for a new table with its own header row at the start of each page.
            Dim blnfirstpg As Boolean = True
            Dim convertedY As Single = 700
            Dim blnNewHead As Boolean = True
            Dim r As Integer = 0

            ' colCode holds the category of the last row added, so a category is printed only on
            ' the first row of each run of equal categories. prevColCode lets an overflowing row
            ' be undone.
            Dim colCode As String = ""

            For r = 0 To dtPreview.Rows.Count - 1
                Dim prevColCode As String = colCode
                If blnNewHead = True Then
                    ' Each page gets its own table object with white borders and a 5-unit cell
                    ' padding, so no grid lines show.
                    rptTable = New Siberix.Drawing.Layout.Table.Table()
                    rptTable.Borders = New Siberix.Drawing.Layout.Borders(0.5, System.Drawing.Color.White, Drawing2D.DashStyle.Solid)
                    rptTable.CellPaddings = New Siberix.Drawing.Layout.Paddings(5)      ' add space from the margin of the cell
                    rptTable.CellBorders = New Siberix.Drawing.Layout.Borders(0.5, System.Drawing.Color.White, Drawing2D.DashStyle.Solid)
                    rptTable.Left = 25
                    If blnfirstpg = True Then
                        rptTable.Top = 145.5
                        blnfirstpg = False
                    Else
                        rptTable.Top = 65
                    End If
                    ' The header row labels Category and Account, leaves the name column blank and
                    ' puts the currency symbol over the Dr and Cr columns. The width percentages
                    ' 25, 8, 22, 22 and 23 add up to 100 and must match the data rows below.
                    row = rptTable.AddRow()
                    cell = row.AddCell()
                    cell.WidthPercentage = 25     'set width of cell in % terms
                    cell.BackColor = System.Drawing.Color.White
                    text = cell.AddText
                    text.Style = heading1Style
                    text.AddContent("Category")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    cell = row.AddCell()
                    cell.WidthPercentage = 8     'set width of cell
                    cell.BackColor = System.Drawing.Color.White
                    text = cell.AddText
                    text.Style = heading1Style
                    text.AddContent("Account")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    cell = row.AddCell()
                    cell.WidthPercentage = 22     'set width of cell
                    cell.BackColor = System.Drawing.Color.White
                    text = cell.AddText
                    text.Style = regStyle
                    text.AddContent("  ")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    cell = row.AddCell()
                    cell.WidthPercentage = 22     'set width of cell
                    cell.BackColor = System.Drawing.Color.White
                    text = cell.AddText
                    text.Style = heading1Style
                    text.AddContent(My.Settings.CurrencySymbol)
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    text.Alignment = Siberix.Drawing.Layout.TextAlignment.Right

                    cell = row.AddCell()
                    cell.WidthPercentage = 23     'set width of cell
                    cell.BackColor = System.Drawing.Color.White
                    text = cell.AddText
                    text.Style = heading1Style
                    text.AddContent(My.Settings.CurrencySymbol)
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    text.Alignment = Siberix.Drawing.Layout.TextAlignment.Right

                    blnNewHead = False

                End If


                row = rptTable.AddRow()
                cell = row.AddCell()
                cell.WidthPercentage = 25     'set width of cell
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = regStyle
                ' Example: categories A, A, B, A are printed as A, blank, B, A.
                If dtPreview.Rows(r)("Category") <> colCode Then
                    text.AddContent(dtPreview.Rows(r)("Category"))
                    text.Alignment = Siberix.Drawing.Layout.TextAlignment.Left    ' need after since text.addcontent(cell)
                    colCode = dtPreview.Rows(r)("Category")
                Else
                    text.AddContent("")
                    text.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                    colCode = dtPreview.Rows(r)("Category")
                End If

                cell = row.AddCell()
                cell.WidthPercentage = 8     'set width of cell
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = regStyle
                text.AddContent(dtPreview.Rows(r)("AccountID").ToString)
                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Left     ' set alignment of text in cell

                cell = row.AddCell()
                cell.WidthPercentage = 22     'set width of cell
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = regStyle
                text.AddContent(dtPreview.Rows(r)("Account").ToString)
                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Left

                cell = row.AddCell()
                cell.WidthPercentage = 22     'set width of cell
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = regStyle
                ' Dr and Cr hold the N4 text made by loadTrialBalance, and the closing Totals row
                ' is laid out like any other row.
                text.AddContent(dtPreview.Rows(r)("Dr"))
                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Right

                cell = row.AddCell()
                cell.WidthPercentage = 23     'set width of cell
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = regStyle
                text.AddContent(dtPreview.Rows(r)("Cr"))
                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Right

                ' The layout is dropped and measured again after every row, so Height reflects the
                ' table as it now stands.
                rptTable.DropLayout()
                rptTable.Width = 560
                rptTable.Measure(p1.Graphics)
                ' Overflow test: on the first page, with a top of 145.5, a table 540 high ends at
                ' 685.5, and 685.5 + 20 is over 700, so the row just added goes to the next page.
                ' Only that one row is taken off. r is stepped back so the For loop adds the same
                ' row again, to a new table with a new header on the new page. colCode is restored
                ' so the row's category label is decided against the same predecessor as before.
                If rptTable.Top + rptTable.Height + 20 > convertedY Then
                    r -= 1
                    colCode = prevColCode
                    rptTable.Rows.Remove(rptTable.Rows.Size - 1)
                    rptTable.DropLayout()
                    rptTable.Width = 560
                    rptTable.Measure(p1.Graphics)
                    rptTable.Draw(p1.Graphics)
                    p1 = pdf.Pages.AddPage()
                    blnNewHead = True

                End If

            Next

            ' The last table, on whatever page it belongs, is drawn only here, after the loop.
            rptTable.Draw(p1.Graphics)

            ' These local pg and pc hide the class's print counter; this loop numbers PDF pages
            ' only.
            Dim pg, pc As Integer
            pc = pdf.Pages.Content.Size
            Do While pg < pc       'need to identify the current page, which is index + 1
                p1 = pdf.Pages.Content.Item(pg)
                ' pdth is a third of the page width. The registration number starts at 50, the tax
                ' number 100 units past pdth and the page number 80 units from the right edge, all
                ' 20 units above the bottom.
                Dim pdth As Integer = p1.Width / 3
                pg += 1
                p1.Graphics.Font = New System.Drawing.Font("Arial", 7)
                p1.Graphics.Brush = New SolidBrush(System.Drawing.Color.Black)
                ' A non-empty setting compares greater than the empty string, so each line is
                ' drawn only when its setting has text.
                If My.Settings.RegNo > "" Then
                    p1.Graphics.DrawString(50, p1.Height - 20, "Reg No: " & My.Settings.RegNo)
                End If
                If My.Settings.VatNo > "" Then
                    p1.Graphics.DrawString(pdth + 100, p1.Height - 20, "Tax No:  " & My.Settings.VatNo)
                End If
                p1.Graphics.DrawString(p1.Width - 80, p1.Height - 20, "Page " & pg.ToString & " of " & pc.ToString)
                p1.Graphics.Flush()            'you need this to draw to page look up what flush does
            Loop
            ' Save PDF
            fullpath = filepath & "\" & fname & ".pdf"
            ' FileMode.Create makes a new file or truncates an existing file of the same name. The
            ' stream is closed in Finally even if Generate throws.
            fs = New System.IO.FileStream(fullpath, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            Try
                pdf.Generate(fs)           'create the file from the pdf object. file not created to this point.
            Finally
                fs.Close()
            End Try
            ' The label shows the file name with white space stripped, without the folder.
            lblPDFfilename.Text = "file: " & SharedFunctions.StripWhiteSpace.stripped(fname) & ".pdf"

        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to generate pdf  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        Finally
            ' Disposing here covers success, the early exits and failures alike.
            If img IsNot Nothing Then img.Dispose()
            If objMemStream IsNot Nothing Then objMemStream.Dispose()
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Builds the profit and loss PDF the same way as trialBalPDF, but with a three-column table of
    ''' Category, Dr and Cr that is 540 wide. Unlike the trial balance, an overflow moves whole
    ''' sections: the rows from the nearest H1 or NP row down to the overflowing row start the next
    ''' page together. H1 and GP rows are set in bold.
    ''' </summary>
    Private Function ProfitLossPreviewPDF() As Boolean
        If My.Computer.FileSystem.DirectoryExists(filepath) = False Then
            MessageBox.Show("The file path where PDF documents are saved must be specified.", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        End If
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim objMemStream As System.IO.MemoryStream = Nothing
        Dim img As System.Drawing.Image = Nothing
        Try
            If dtPreview.Rows.Count = 0 Then Exit Function
            Dim fs As FileStream

            Dim sTitle As String = SharedFunctions.StripWhiteSpace.stripped(My.Settings.AccountName)
            If sTitle.Length > 30 Then
                sTitle = sTitle.Substring(0, 30)
            End If
            Dim fname As String = "ProfitLoss-" & sTitle & "-" & Now.Year.ToString & "-" & SharedFunctions.glPeriods.returnMonthNameShort(Now.Month).ToString & "-" & Now.Day.ToString
            fname = SharedFunctions.safeFileName.clean(fname)

            Dim pdf As Siberix.PDF.Document
            pdf = New Siberix.PDF.Document()
            pdf.Options.Compress = True              'optimize to save space
            pdf.Options.Encode = True               'embed fonts when possible
            pdf.Info.Title = "Profit and Loss Statement"
            pdf.Info.Author = My.Settings.AccountName
            pdf.Info.Creator = "PMS Inventory and Production Systems (www.inventory-systems.example)"
            Dim regStyle, heading1Style, textHeaderStyle, smalltextstyle As Siberix.Drawing.Layout.Style     'create style to be applied throughout  the document

            Dim txtStyle As Siberix.Drawing.Layout.Style

            textHeaderStyle = New Siberix.Drawing.Layout.Style
            textHeaderStyle.Font = New System.Drawing.Font("Times New Roman", 16, FontStyle.Bold)
            textHeaderStyle.Brush = New SolidBrush(System.Drawing.Color.Black)
            txtStyle = New Siberix.Drawing.Layout.Style      'this defines the font from which all other font are based on
            txtStyle.Font = New System.Drawing.Font("Arial", 10, FontStyle.Regular)
            txtStyle.Brush = New SolidBrush(System.Drawing.Color.DarkBlue)
            regStyle = New Siberix.Drawing.Layout.Style
            regStyle.Font = New System.Drawing.Font("Arial", 8)
            regStyle.Brush = New SolidBrush(System.Drawing.Color.Black)
            heading1Style = New Siberix.Drawing.Layout.Style
            heading1Style.Font = New System.Drawing.Font("Arial", 8, FontStyle.Bold)
            heading1Style.Brush = New SolidBrush(System.Drawing.Color.Black)
            smalltextstyle = New Siberix.Drawing.Layout.Style
            smalltextstyle.Font = New System.Drawing.Font("Arial", 7, FontStyle.Bold)
            smalltextstyle.Brush = New SolidBrush(System.Drawing.Color.Black)

            Dim rptTable As Siberix.Drawing.Layout.Table.Table = Nothing     'define an instance of datatable. used for main body of bs.
            Dim row As Siberix.Drawing.Layout.Table.Row = Nothing
            Dim cell As Siberix.Drawing.Layout.Table.Cell = Nothing
            Dim text As Siberix.Drawing.Layout.Text.Text = Nothing       'do objects that are in a cell

            Dim p1 As Siberix.PDF.Page       'create object of page
            p1 = pdf.Pages.AddPage()
            p1.Graphics.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.White)        'this is the border line of the box
            p1.Graphics.Pen = New System.Drawing.Pen(System.Drawing.Color.White)
            p1.Graphics.DrawRoundRect(20, 35, 570, 100, 5, 5, Siberix.Drawing.PaintMode.Fill)     'x,y,width,height,cornera,cornerb
            p1.Graphics.Pen = New System.Drawing.Pen(System.Drawing.Color.Black)
            text = New Siberix.Drawing.Layout.Text.Text

            text.Style = textHeaderStyle
            text.Alignment = Siberix.Drawing.Layout.TextAlignment.Center
            text.AddContent(My.Settings.AccountName & vbCr)
            text.AddContent(vbCr)
            text.AddContent("Profit and Loss Statement", txtStyle)
            text.AddContent(vbCr)
            ' The period line shows today's long date.
            text.AddContent("For the Year Ended " & Now.ToLongDateString, txtStyle)
            Dim dt As New DataTable
            Dim ap As New Bse
            dt = ap.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy     'if a logo then will exist in datetable
            If dt.Rows.Count > 0 Then
                If IsDBNull(dt.Rows(0).Item("Logo")) = False Then
                    Dim pictureData As Byte() = CType(dt.Rows(0).Item("Logo"), Byte())
                    objMemStream = New System.IO.MemoryStream(pictureData)
                    objMemStream.Position = 0
                    img = System.Drawing.Image.FromStream(objMemStream)
                    p1.Graphics.DrawImage(img, 75, 440, 20, img.Width, img.Height)
                End If
            End If

            text.Style = regStyle
            text.AddContent(vbCr)
            text.Width = 540
            text.Measure(p1.Graphics)
            text.Left = 25
            text.Top = 45
            text.Draw(p1.Graphics)

            Dim blnfirstpg As Boolean = True
            Dim convertedY As Single = 700
            Dim blnNewHead As Boolean = True
            Dim r As Integer = 0
            Dim pldesc As String = ""
            Dim glCat As String = ""

            For r = 0 To dtPreview.Rows.Count - 1
                ' The header row leaves the description column blank and puts the currency symbol
                ' over Dr and Cr. Its widths of 50, 25 and 25 match the data rows.
                If blnNewHead = True Then
                    rptTable = New Siberix.Drawing.Layout.Table.Table()
                    rptTable.Borders = New Siberix.Drawing.Layout.Borders(0.5, System.Drawing.Color.White, Drawing2D.DashStyle.Solid)
                    rptTable.CellPaddings = New Siberix.Drawing.Layout.Paddings(5)      ' add space from the margin of the cell
                    rptTable.CellBorders = New Siberix.Drawing.Layout.Borders(0.5, System.Drawing.Color.White, Drawing2D.DashStyle.Solid)
                    rptTable.Left = 25
                    If blnfirstpg = True Then
                        ' The heading box here is 100 high, so the first table starts at 142.5;
                        ' later pages start at 65.
                        rptTable.Top = 142.5
                        blnfirstpg = False
                    Else
                        rptTable.Top = 65
                    End If
                    row = rptTable.AddRow()
                    cell = row.AddCell()
                    cell.WidthPercentage = 50    'set width of cell in %
                    cell.BackColor = System.Drawing.Color.White
                    text = cell.AddText
                    text.Style = regStyle
                    text.AddContent("  ")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    cell = row.AddCell()
                    cell.WidthPercentage = 25     'set width of cell
                    cell.BackColor = System.Drawing.Color.White
                    text = cell.AddText
                    text.Style = regStyle
                    text.AddContent(My.Settings.CurrencySymbol)
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    text.Alignment = Siberix.Drawing.Layout.TextAlignment.Right

                    cell = row.AddCell()
                    cell.WidthPercentage = 25     'set width of cell
                    cell.BackColor = System.Drawing.Color.White
                    text = cell.AddText
                    text.Style = regStyle
                    text.AddContent(My.Settings.CurrencySymbol)
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    text.Alignment = Siberix.Drawing.Layout.TextAlignment.Right

                    blnNewHead = False

                End If


                row = rptTable.AddRow()
                cell = row.AddCell()
                cell.WidthPercentage = 50     'set width of cell
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                ' Tag picks the description style: H1 and GP are bold, and NP and every other tag
                ' are regular. Tag is hidden in the grid but is still a column of dtPreview.
                If dtPreview.Rows(r)("Tag") = "H1" Then
                    text.Style = heading1Style
                ElseIf dtPreview.Rows(r)("Tag") = "GP" Then
                    text.Style = heading1Style
                ElseIf dtPreview.Rows(r)("Tag") = "NP" Then
                    text.Style = regStyle
                Else
                    text.Style = regStyle
                End If

                text.AddContent(dtPreview.Rows(r)("Category"))
                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                cell = row.AddCell()
                cell.WidthPercentage = 25     'set width of cell
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = regStyle
                text.AddContent(dtPreview.Rows(r)("Dr"))
                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Right

                cell = row.AddCell()
                cell.WidthPercentage = 25     'set width of cell
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = regStyle
                text.AddContent(dtPreview.Rows(r)("Cr"))
                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Right

                rptTable.DropLayout()
                rptTable.Width = 540
                rptTable.Measure(p1.Graphics)
                ' If the table with the new row would end below 680 (the 700 limit less a 20-point
                ' gap), rows are taken back off, up to and including the nearest H1 or NP row
                ' above. r is set just before that row, so the section starts whole on the next
                ' page. Example: with an H1 at row 10 and an overflow at row 13, rows 13, 12, 11
                ' and 10 are removed, r becomes 9, and the For loop resumes at row 10 on the new
                ' page. The search stops at the row after this page's first row (table row 0 is
                ' the currency row); with no H1 or NP there, as in a section longer than a page,
                ' only row r is removed and moves to the next page.
                If rptTable.Top + rptTable.Height + 20 > convertedY Then
                    Dim hx As Integer = r
                    For ix = r To r - rptTable.Rows.Size + 3 Step -1
                        If dtPreview.Rows(ix)("Tag") = "H1" Then
                            hx = ix
                            Exit For
                        ElseIf dtPreview.Rows(ix)("Tag") = "NP" Then
                            hx = ix
                            Exit For
                        End If
                    Next
                    ' One table row is removed for each data row from r back to hx.
                    For ix = r To hx Step -1
                        rptTable.Rows.Remove(rptTable.Rows.Size - 1)
                    Next
                    r = hx - 1
                    rptTable.DropLayout()

                    rptTable.Width = 540
                    rptTable.Measure(p1.Graphics)
                    rptTable.Draw(p1.Graphics)
                    ' The next page's table is built on the next pass of the loop, with a new
                    ' header row, at top 65.
                    p1 = pdf.Pages.AddPage()
                    blnNewHead = True

                End If

            Next

            ' The final table is drawn here; each page closed inside the loop already holds its
            ' own table.
            rptTable.Draw(p1.Graphics)

            Dim pg, pc As Integer
            pc = pdf.Pages.Content.Size
            Do While pg < pc       'need to identify the current page, which is index + 1
                p1 = pdf.Pages.Content.Item(pg)
                Dim pdth As Integer = p1.Width / 3
                pg += 1
                p1.Graphics.Font = New System.Drawing.Font("Arial", 7)
                p1.Graphics.Brush = New SolidBrush(System.Drawing.Color.Black)
                If My.Settings.RegNo > "" Then
                    p1.Graphics.DrawString(50, p1.Height - 20, "Reg No: " & My.Settings.RegNo)
                End If
                If My.Settings.VatNo > "" Then
                    p1.Graphics.DrawString(pdth + 100, p1.Height - 20, "Tax No:  " & My.Settings.VatNo)
                End If
                p1.Graphics.DrawString(p1.Width - 80, p1.Height - 20, "Page " & pg.ToString & " of " & pc.ToString)
                p1.Graphics.Flush()            'you need this to draw to page look up what flush does
            Loop
            ' Save PDF
            fullpath = filepath & "\" & fname & ".pdf"
            fs = New System.IO.FileStream(fullpath, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            Try
                pdf.Generate(fs)           'create the file from the pdf object. file not created to this point.
            Finally
                fs.Close()
            End Try
            lblPDFfilename.Text = "file: " & SharedFunctions.StripWhiteSpace.stripped(fname) & ".pdf"

        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to generate pdf  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        Finally
            If img IsNot Nothing Then img.Dispose()
            If objMemStream IsNot Nothing Then objMemStream.Dispose()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Builds the balance sheet PDF like ProfitLossPreviewPDF, with a 120-high heading box, a
    ''' first-page table top of 142.5 and a top of 55 on later pages. Rows tagged H1, NETASSETS or
    ''' WORKINGCAPITAL are bold, and those same tags mark where an overflowing section can start, so
    ''' that section moves whole to the next page.
    ''' </summary>
    Private Function BalshPDF() As Boolean
        If My.Computer.FileSystem.DirectoryExists(filepath) = False Then
            MessageBox.Show("The file path where PDF documents are saved must be specified.", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        End If
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim objMemStream As System.IO.MemoryStream = Nothing
        Dim img As System.Drawing.Image = Nothing
        Try
            If dtPreview.Rows.Count = 0 Then Exit Function
            Dim fs As FileStream

            Dim sTitle As String = SharedFunctions.StripWhiteSpace.stripped(My.Settings.AccountName)
            If sTitle.Length > 30 Then
                sTitle = sTitle.Substring(0, 30)
            End If
            Dim fname As String = "BalanceSheet-" & sTitle & "-" & Now.Year.ToString & "-" & SharedFunctions.glPeriods.returnMonthNameShort(Now.Month).ToString & "-" & Now.Day.ToString
            fname = SharedFunctions.safeFileName.clean(fname)

            Dim pdf As Siberix.PDF.Document
            pdf = New Siberix.PDF.Document()
            pdf.Options.Compress = True              'optimize to save space
            pdf.Options.Encode = True               'embed fonts when possible
            pdf.Info.Title = "Balance Sheet"
            pdf.Info.Author = My.Settings.AccountName
            pdf.Info.Creator = "PMS Inventory and Production Systems (www.inventory-systems.example)"
            Dim regStyle, heading1Style, textHeaderStyle, smalltextstyle As Siberix.Drawing.Layout.Style     'create style to be applied throughout  the document

            Dim txtStyle As Siberix.Drawing.Layout.Style

            textHeaderStyle = New Siberix.Drawing.Layout.Style
            textHeaderStyle.Font = New System.Drawing.Font("Times New Roman", 16, FontStyle.Bold)
            textHeaderStyle.Brush = New SolidBrush(System.Drawing.Color.Black)
            txtStyle = New Siberix.Drawing.Layout.Style      'this defines the font from which all other font are based on
            txtStyle.Font = New System.Drawing.Font("Arial", 10, FontStyle.Regular)
            txtStyle.Brush = New SolidBrush(System.Drawing.Color.DarkBlue)
            regStyle = New Siberix.Drawing.Layout.Style
            regStyle.Font = New System.Drawing.Font("Arial", 8)
            regStyle.Brush = New SolidBrush(System.Drawing.Color.Black)
            heading1Style = New Siberix.Drawing.Layout.Style
            heading1Style.Font = New System.Drawing.Font("Arial", 8, FontStyle.Bold)
            heading1Style.Brush = New SolidBrush(System.Drawing.Color.Black)
            smalltextstyle = New Siberix.Drawing.Layout.Style
            smalltextstyle.Font = New System.Drawing.Font("Arial", 7, FontStyle.Bold)
            smalltextstyle.Brush = New SolidBrush(System.Drawing.Color.Black)

            Dim rptTable As Siberix.Drawing.Layout.Table.Table = Nothing     'define an instance of datatable. used for main body of bs.
            Dim row As Siberix.Drawing.Layout.Table.Row = Nothing
            Dim cell As Siberix.Drawing.Layout.Table.Cell = Nothing
            Dim text As Siberix.Drawing.Layout.Text.Text = Nothing       'do objects that are in a cell

            Dim p1 As Siberix.PDF.Page       'create object of page
            p1 = pdf.Pages.AddPage()
            p1.Graphics.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.White)        'this is the border line of the box
            p1.Graphics.Pen = New System.Drawing.Pen(System.Drawing.Color.White)
            p1.Graphics.DrawRoundRect(20, 35, 570, 120, 5, 5, Siberix.Drawing.PaintMode.Fill)     'x,y,width,height,cornera,cornerb
            p1.Graphics.Pen = New System.Drawing.Pen(System.Drawing.Color.Black)
            text = New Siberix.Drawing.Layout.Text.Text
            text.Style = textHeaderStyle
            text.Alignment = Siberix.Drawing.Layout.TextAlignment.Center
            text.AddContent(My.Settings.AccountName & vbCr)
            text.AddContent(vbCr)
            text.AddContent("Balance Sheet as at " & Now.ToLongDateString, txtStyle)
            Dim dt As New DataTable
            Dim ap As New Bse
            dt = ap.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy     'if a logo then will exist in datetable
            If dt.Rows.Count > 0 Then
                If IsDBNull(dt.Rows(0).Item("Logo")) = False Then
                    Dim pictureData As Byte() = CType(dt.Rows(0).Item("Logo"), Byte())
                    objMemStream = New System.IO.MemoryStream(pictureData)
                    objMemStream.Position = 0
                    img = System.Drawing.Image.FromStream(objMemStream)
                    p1.Graphics.DrawImage(img, 75, 440, 20, img.Width, img.Height)
                End If
            End If

            text.Style = regStyle
            text.AddContent(vbCr)
            text.Width = 540
            text.Measure(p1.Graphics)
            text.Left = 25
            text.Top = 45
            text.Draw(p1.Graphics)

            Dim blnfirstpg As Boolean = True
            Dim convertedY As Single = 700
            Dim blnNewHead As Boolean = True
            Dim r As Integer = 0
            Dim pldesc As String = ""
            Dim glCat As String = ""

            For r = 0 To dtPreview.Rows.Count - 1
                If blnNewHead = True Then
                    rptTable = New Siberix.Drawing.Layout.Table.Table()
                    rptTable.Borders = New Siberix.Drawing.Layout.Borders(0.5, System.Drawing.Color.White, Drawing2D.DashStyle.Solid)
                    rptTable.CellPaddings = New Siberix.Drawing.Layout.Paddings(5)      ' add space from the margin of the cell
                    rptTable.CellBorders = New Siberix.Drawing.Layout.Borders(0.5, System.Drawing.Color.White, Drawing2D.DashStyle.Solid)
                    rptTable.Left = 25
                    If blnfirstpg = True Then
                        rptTable.Top = 142.5
                        blnfirstpg = False
                    Else
                        rptTable.Top = 55
                    End If
                    row = rptTable.AddRow()
                    cell = row.AddCell()
                    cell.WidthPercentage = 50    'set width of cell in %
                    cell.BackColor = System.Drawing.Color.White
                    text = cell.AddText
                    text.Style = regStyle
                    text.AddContent("  ")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    cell = row.AddCell()
                    cell.WidthPercentage = 25     'set width of cell
                    cell.BackColor = System.Drawing.Color.White
                    text = cell.AddText
                    text.Style = regStyle
                    text.AddContent(My.Settings.CurrencySymbol)
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    text.Alignment = Siberix.Drawing.Layout.TextAlignment.Right

                    cell = row.AddCell()
                    cell.WidthPercentage = 25     'set width of cell
                    cell.BackColor = System.Drawing.Color.White
                    text = cell.AddText
                    text.Style = regStyle
                    text.AddContent(My.Settings.CurrencySymbol)
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    text.Alignment = Siberix.Drawing.Layout.TextAlignment.Right

                    blnNewHead = False

                End If


                row = rptTable.AddRow()
                cell = row.AddCell()
                cell.WidthPercentage = 50     'set width of cell
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                If dtPreview.Rows(r)("Tag") = "H1" Then
                    text.Style = heading1Style
                ElseIf dtPreview.Rows(r)("Tag") = "NETASSETS" Then
                    text.Style = heading1Style
                ElseIf dtPreview.Rows(r)("Tag") = "WORKINGCAPITAL" Then
                    text.Style = heading1Style
                Else
                    text.Style = regStyle
                End If

                text.AddContent(dtPreview.Rows(r)("Category"))
                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                cell = row.AddCell()
                cell.WidthPercentage = 25     'set width of cell
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = regStyle
                text.AddContent(dtPreview.Rows(r)("Dr"))
                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Right

                cell = row.AddCell()
                cell.WidthPercentage = 25     'set width of cell
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = regStyle
                text.AddContent(dtPreview.Rows(r)("Cr"))
                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Right

                rptTable.DropLayout()
                rptTable.Width = 540
                rptTable.Measure(p1.Graphics)
                If rptTable.Top + rptTable.Height + 20 > convertedY Then
                    ' The search stops at the row after this page's first row; with no section
                    ' start there, only row r moves to the next page.
                    Dim hx As Integer = r
                    For ix = r To r - rptTable.Rows.Size + 3 Step -1
                        If dtPreview.Rows(ix)("Tag") = "H1" Then
                            hx = ix
                            Exit For
                        ElseIf dtPreview.Rows(ix)("Tag") = "NETASSETS" Then
                            hx = ix
                            Exit For
                        ElseIf dtPreview.Rows(ix)("Tag") = "WORKINGCAPITAL" Then
                            hx = ix
                            Exit For
                        End If
                    Next
                    ' One table row is removed for each data row from r back to hx.
                    For ix = r To hx Step -1
                        rptTable.Rows.Remove(rptTable.Rows.Size - 1)
                    Next
                    ' Example: with a WORKINGCAPITAL row at 20 and an overflow at row 22, the
                    ' table rows for 22, 21 and 20 are removed and r becomes 19. The For loop then
                    ' resumes at row 20 on the new page.
                    r = hx - 1
                    rptTable.DropLayout()

                    rptTable.Width = 540
                    rptTable.Measure(p1.Graphics)
                    rptTable.Draw(p1.Graphics)
                    p1 = pdf.Pages.AddPage()
                    blnNewHead = True

                End If

            Next

            ' The final table is drawn here; each page closed inside the loop already holds its
            ' own table.
            rptTable.Draw(p1.Graphics)

            Dim pg, pc As Integer
            pc = pdf.Pages.Content.Size
            Do While pg < pc       'need to identify the current page, which is index + 1
                p1 = pdf.Pages.Content.Item(pg)
                Dim pdth As Integer = p1.Width / 3
                pg += 1
                p1.Graphics.Font = New System.Drawing.Font("Arial", 7)
                p1.Graphics.Brush = New SolidBrush(System.Drawing.Color.Black)
                If My.Settings.RegNo > "" Then
                    p1.Graphics.DrawString(50, p1.Height - 20, "Reg No: " & My.Settings.RegNo)
                End If
                If My.Settings.VatNo > "" Then
                    p1.Graphics.DrawString(pdth + 100, p1.Height - 20, "Tax No:  " & My.Settings.VatNo)
                End If
                p1.Graphics.DrawString(p1.Width - 80, p1.Height - 20, "Page " & pg.ToString & " of " & pc.ToString)

                p1.Graphics.Flush()            'you need this to draw to page look up what flush does

            Loop
            ' Save PDF
            fullpath = filepath & "\" & fname & ".pdf"
            fs = New System.IO.FileStream(fullpath, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            Try
                pdf.Generate(fs)           'create the file from the pdf object. file not created to this point.
            Finally
                fs.Close()
            End Try
            lblPDFfilename.Text = "file: " & SharedFunctions.StripWhiteSpace.stripped(fname) & ".pdf"
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to generate pdf  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        Finally
            If img IsNot Nothing Then img.Dispose()
            If objMemStream IsNot Nothing Then objMemStream.Dispose()
        End Try
        Return True
    End Function
    Private Sub btnExcelDatatable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Hands the grid's DataSource, which is the current dtPreview, to
        ' ExcelPrintData.CopyToExcel with an empty second argument, so the export reflects the
        ' last load plus any closing stock edits.
        Dim xls As New pmsPrintFunctions.ExcelPrintData
        xls.CopyToExcel(dgvPreview.DataSource, "")
    End Sub


    ''' <summary>
    ''' Reloads the report for the newly selected tab. Marking the routed event as handled stops it
    ''' from reaching handlers higher in the tree.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        Dim tm As TabItem = TabControl1.SelectedItem
        loadPage(tm.Name)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' The three tab buttons and a grid double-click all go through viewAccountTrans, which
    ''' branches on the selected tab itself.
    ''' </summary>
    Private Sub btnViewAccountsPL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        viewAccountTrans()
    End Sub
    Private Sub btnViewAccountsBalsh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        viewAccountTrans()
    End Sub

    Private Sub btnViewAccountsTrialBal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        viewAccountTrans()
    End Sub

    ''' <summary>
    ''' Maps the tab Name to its loader; each loader replaces dtPreview and binds the grid again. An
    ''' unknown name leaves the grid as it is.
    ''' </summary>
    Private Sub loadPage(ByVal tabname As String)
        If tabname = "TabPageTrialBalance" Then
            loadTrialBalance()
        ElseIf tabname = "TabPageProfitLoss" Then
            loadProfitLoss()
        ElseIf tabname = "TabPageBalanceSheet" Then
            loadBalanceSheet()
        End If

    End Sub
    Private Sub dgvPreview_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPreview.DoubleClick
        viewAccountTrans()
    End Sub
    ''' <summary>
    ''' Opens the transactions window for the selected row's AccountID and Account. The profit and
    ''' loss and balance sheet tabs hide those columns, so the grid has no cells for them there and
    ''' they are read from the bound row. Any failure, such as having no selected row, is swallowed
    ''' and no window opens.
    ''' </summary>
    Private Sub viewAccountTrans()
        ' An empty table has no row to open. On the trial balance tab AccountID and Account are
        ' visible grid columns, so they are read straight from the cells.
        If dtPreview.Rows.Count = 0 Then Exit Sub
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            Dim acctShow As GeneralLedgerWindow
            Dim mt As TabItem = TabControl1.SelectedItem
            If mt.Name = "TabPageTrialBalance" Then
                acctShow = New GeneralLedgerWindow
                acctShow.UserS = m_UserS
                acctShow.m_AccountID = dgvPreview.SelectedRows(0).Cells("AccountID").Value
                acctShow.m_AccountName = dgvPreview.SelectedRows(0).Cells("Account").Value
                ' ShowDialog blocks until the ledger window closes. The page is not reloaded
                ' afterwards, so the balances shown here stay as they were.
                acctShow.ShowDialog()
                If acctShow.DialogResult = True Then
                    Exit Sub
                End If
            ElseIf mt.Name = "TabPageProfitLoss" Then
                acctShow = New GeneralLedgerWindow
                acctShow.UserS = m_UserS
                acctShow.m_AccountID = CType(dgvPreview.SelectedRows(0).DataBoundItem, DataRowView).Row.Item("AccountID")
                acctShow.m_AccountName = CType(dgvPreview.SelectedRows(0).DataBoundItem, DataRowView).Row.Item("Account")
                acctShow.ShowDialog()
                If acctShow.DialogResult = True Then
                    Exit Sub
                End If
            ElseIf mt.Name = "TabPageBalanceSheet" Then
                acctShow = New GeneralLedgerWindow
                acctShow.UserS = m_UserS
                acctShow.m_AccountID = CType(dgvPreview.SelectedRows(0).DataBoundItem, DataRowView).Row.Item("AccountID")
                acctShow.m_AccountName = CType(dgvPreview.SelectedRows(0).DataBoundItem, DataRowView).Row.Item("Account")
                acctShow.ShowDialog()
                If acctShow.DialogResult = True Then
                    Exit Sub
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Reloads the trial balance into the shared grid.
    ''' </summary>
    Private Sub btnRefreshTrialBalance_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        loadTrialBalance()
    End Sub
    ''' <summary>
    ''' Loads the trial balance from the remote report service. Table 0 holds the account rows and
    ''' table 1 a single row with SumDr and SumCr. ClosingBalance and BalancePrefix are hidden from
    ''' the grid but kept in dtPreview. Non-empty Dr and Cr strings are turned into N4 text, and a
    ''' Totals row built from the sums is added at the end, so the print and PDF output end with it
    ''' too.
    ''' </summary>
    Private Sub loadTrialBalance()
        If lf = 0 Then Exit Sub
        Try
            ' Activator.GetObject only makes a remoting proxy; the server is first contacted by
            ' trialBalSheet, and a failure there is caught and reported below.
            Dim ap As Iaccounts_rpt = CType(Activator.GetObject(GetType(Iaccounts_rpt), locationURI), Iaccounts_rpt)
            Dim ds As New DataSet
            ' The old table is emptied before the call, so the grid, which is still bound to it,
            ' shows nothing if the call then fails.
            dtPreview.Clear()
            dtPreview.Columns.Clear()
            ds = ap.trialBalSheet(My.Settings.UserID, m_UserS)
            ' A copy is taken so the edits below do not touch the DataSet that the call returned.
            dtPreview = ds.Tables(0).Copy
            dtPreview.Columns("ClosingBalance").ColumnMapping = MappingType.Hidden
            dtPreview.Columns("BalancePrefix").ColumnMapping = MappingType.Hidden
            Dim r As Integer
            For r = 0 To dtPreview.Rows.Count - 1
                ' Dr and Cr are compared with the empty string because they arrive as text. Under
                ' a culture with comma grouping, a value such as 1234.5 becomes 1,234.5000, and
                ' empty cells stay empty.
                If dtPreview.Rows(r).Item("Dr") <> "" Then
                    dtPreview.Rows(r)("Dr") = CDec(dtPreview.Rows(r)("Dr")).ToString("N4")
                End If
                If dtPreview.Rows(r).Item("Cr") <> "" Then
                    dtPreview.Rows(r)("Cr") = CDec(dtPreview.Rows(r)("Cr")).ToString("N4")
                End If
            Next
            Dim myrow As DataRow = dtPreview.NewRow()
            myrow("AccountID") = ""
            myrow("Category") = ""
            myrow("Account") = "Totals:"
            myrow("Dr") = CDec(ds.Tables(1).Rows(0).Item("SumDr")).ToString("N4")
            myrow("Cr") = CDec(ds.Tables(1).Rows(0).Item("SumCr")).ToString("N4")
            dtPreview.Rows.Add(myrow)
            ' AcceptChanges marks the edited and added rows as unchanged before the table is
            ' bound.
            dtPreview.AcceptChanges()

            ' Clearing the grid columns before binding lets auto-generation build them from the
            ' new table alone, so columns from another tab's table do not remain.
            dgvPreview.Columns.Clear()

            dgvPreview.DataSource = dtPreview
            ' The caption, which also appears on printed pages, repeats both sums in N4 form with
            ' the currency symbol.
            txtCaptionText.Text = "Trial Balance Sheet at " & Now.ToLongDateString & _
            "      Sum Debit  " & My.Settings.CurrencySymbol & " " & CDec(ds.Tables(1).Rows(0).Item("SumDr")).ToString("N4") & _
            "   Sum Credit  " & My.Settings.CurrencySymbol & " " & CDec(ds.Tables(1).Rows(0).Item("SumCr")).ToString("N4")


        Catch ex As Exception
            Dim strError As String = Me.Title & " ,  Error - unable to create trial balance sheet details. "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the profit and loss preview. Table 0 holds the statement rows and table 1 a row with
    ''' ClosingStockValue. AccountID, Account, ClosingBalance, BalancePrefix and Tag are hidden in
    ''' the grid but stay in dtPreview for the drill-down, the PDF, the closing stock recalculation
    ''' and posting. No lf check is made here, and only numeric Dr and Cr cells are turned into N4
    ''' text; other cells are left as they came.
    ''' </summary>
    Private Sub loadProfitLoss()
        Try
            dtPreview.Clear()
            dtPreview.Columns.Clear()
            Dim ap As Iaccounts_rpt = CType(Activator.GetObject(GetType(Iaccounts_rpt), locationURI), Iaccounts_rpt)
            Dim r As Integer = 0
            Dim ds As New DataSet
            ds = ap.prlPreviewload(My.Settings.UserID, m_UserS).Copy
            dtPreview = ds.Tables(0).Copy
            dtPreview.Columns("AccountID").ColumnMapping = MappingType.Hidden        'used to hide column
            dtPreview.Columns("ClosingBalance").ColumnMapping = MappingType.Hidden        'used to hide column
            dtPreview.Columns("BalancePrefix").ColumnMapping = MappingType.Hidden        'used to hide column
            dtPreview.Columns("Tag").ColumnMapping = MappingType.Hidden        'used to hide column
            dtPreview.Columns("Account").ColumnMapping = MappingType.Hidden        'used to hide column
            For r = 0 To dtPreview.Rows.Count - 1
                If IsNumeric(dtPreview.Rows(r).Item("Dr")) = True Then
                    dtPreview.Rows(r)("Dr") = CDec(dtPreview.Rows(r)("Dr")).ToString("N4")
                End If
                If IsNumeric(dtPreview.Rows(r).Item("Cr")) = True Then
                    dtPreview.Rows(r)("Cr") = CDec(dtPreview.Rows(r)("Cr")).ToString("N4")
                End If
            Next
            dgvPreview.Columns.Clear()
            dgvPreview.DataSource = dtPreview
            Call pLcaptionText()
            ' Format with no pattern gives the closing stock value in its default string form.
            ' btnProfitLossPost_Click and the recalculation read it back from this text box.
            txtClosingStockValue.Text = Format(ds.Tables(1).Rows(0).Item("ClosingStockValue"))
        Catch ex As Exception
            Dim strError As String = Me.Title & " Error - unable to load trading profit loss account   "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Called by loadProfitLoss and after a closing stock edit; either call replaces the Balances
    ''' Transferred caption that btnProfitLossPost_Click checks.
    ''' </summary>
    Private Sub pLcaptionText()
        txtCaptionText.Text = "Profit and Loss Preview Statement for the Year Ended " & Now.ToLongDateString
    End Sub

    ''' <summary>
    ''' Sums ClosingBalance over every row according to BalancePrefix. It writes credits minus
    ''' debits, as N4 text, into the Cr cell of the first NP row and returns the same figure.
    ''' Example: Cr rows of 1,000 and 200 and a Dr row of 700 give 500. Rows with any other prefix
    ''' are left out.
    ''' </summary>
    Private Function netProfit() As Decimal
        Dim r As Integer
        Dim cr As Decimal
        Dim dr As Decimal
        For r = 0 To dtPreview.Rows.Count - 1
            If dtPreview.Rows(r).Item("BalancePrefix") = "Cr" Then
                cr = dtPreview.Rows(r)("ClosingBalance") + cr
            ElseIf dtPreview.Rows(r).Item("BalancePrefix") = "Dr" Then
                dr = dtPreview.Rows(r)("ClosingBalance") + dr
            End If
        Next
        For r = 0 To dtPreview.Rows.Count - 1
            If dtPreview.Rows(r).Item("Tag") = "NP" Then
                dtPreview.Rows(r).Item("Cr") = (cr - dr).ToString("N4")
                Exit For
            End If
        Next
        dtPreview.AcceptChanges()
        Return cr - dr
    End Function

    ''' <summary>
    ''' Sums ClosingBalance by prefix over the rows above the first GP row and writes credits minus
    ''' debits into that row's Cr cell. It returns 0 in every case.
    ''' </summary>
    Private Function grossProfitUpdate() As Decimal
        Dim r As Integer
        Dim cr As Decimal
        Dim dr As Decimal
        Try
            For r = 0 To dtPreview.Rows.Count - 1
                If dtPreview.Rows(r).Item("Tag") = "GP" Then
                    Exit For
                ElseIf dtPreview.Rows(r).Item("BalancePrefix") = "Cr" Then
                    cr = dtPreview.Rows(r)("ClosingBalance") + cr
                ElseIf dtPreview.Rows(r).Item("BalancePrefix") = "Dr" Then
                    dr = dtPreview.Rows(r)("ClosingBalance") + dr
                End If
            Next
            ' When there is no GP row the loop ends with r equal to the row count, so nothing is
            ' written.
            If r < dtPreview.Rows.Count Then
                dtPreview.Rows(r).Item("Cr") = (cr - dr).ToString("N4")
            End If
            dtPreview.AcceptChanges()
        Catch ex As Exception
            Dim strError As String = Me.Title & " Error - unable to update Gross Profit   "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Sums the ClosingBalance of rows tagged DP by prefix. It then sets the first COS row's
    ''' ClosingBalance and Dr to the closing stock plus those debits minus those credits. Example: a
    ''' closing stock of 200, DP debits of 500 and DP credits of 50 give 650. It returns 0 in every
    ''' case.
    ''' </summary>
    Private Function costOfSalesUpdate() As Decimal
        Dim r As Integer
        Dim cr As Decimal
        Dim dr As Decimal
        Try
            For r = 0 To dtPreview.Rows.Count - 1
                If dtPreview.Rows(r).Item("Tag") = "DP" Then
                    If dtPreview.Rows(r).Item("BalancePrefix") = "Cr" Then
                        cr = dtPreview.Rows(r)("ClosingBalance") + cr
                    ElseIf dtPreview.Rows(r).Item("BalancePrefix") = "Dr" Then
                        dr = dtPreview.Rows(r)("ClosingBalance") + dr
                    End If
                End If
            Next
            For r = 0 To dtPreview.Rows.Count - 1
                If dtPreview.Rows(r).Item("Tag") = "COS" Then
                    ' Closing stock text that is not numeric makes CDec throw, and the error is
                    ' reported below.
                    dtPreview.Rows(r).Item("ClosingBalance") = (CDec(txtClosingStockValue.Text) + dr - cr)
                    dtPreview.Rows(r).Item("Dr") = (CDec(txtClosingStockValue.Text) + dr - cr).ToString("N4")
                    Exit For
                End If
            Next
            dtPreview.AcceptChanges()
        Catch ex As Exception
            Dim strError As String = Me.Title & " Error - unable to update cost of sales  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Nothing happens when there are no rows or when the caption says the transfer has been done.
    ''' An empty closing stock becomes 0 and text that is not numeric is refused. After
    ''' confirmation, verifyGL fills ProfitLossID and CloseStockID, and only then are they checked.
    ''' </summary>
    Private Sub btnProfitLossPost_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtPreview.Rows.Count = 0 Then Exit Sub
        If txtCaptionText.Text = "Balances Transferred to Profit and Loss" Then Exit Sub
        If txtClosingStockValue.Text = "" Then
            txtClosingStockValue.Text = "0"
        End If
        If IsNumeric(txtClosingStockValue.Text) = False Then
            MessageBox.Show("Value must be in a ##.00 format", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim wbOk As String = MessageBox. _
          Show("Transfer Balances to Profit and Loss?", Me.Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If wbOk = DialogResult.OK Then
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            If verifyGL() = False Then Exit Sub
            If ProfitLossID = 0 Then
                MessageBox.Show("Profit and Loss default account not found", "Gl Defaults", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            ElseIf CDec(txtClosingStockValue.Text) > 0 And CloseStockID = 0 Then
                MessageBox.Show("Closing Stock default account not found", "Gl Defaults", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            If postToPL() = False Then Exit Sub
            Dim tm As TabItem = TabControl1.SelectedItem
            loadPage(tm.Name)
            ' Reloading the profit and loss tab resets the caption, so it is set again here; that
            ' keeps a second post blocked until another load or closing stock edit.
            txtCaptionText.Text = "Balances Transferred to Profit and Loss"

        End If
    End Sub
    ''' <summary>
    ''' Returns False as soon as a lookup fails. The closing stock account is looked up only for a
    ''' positive closing stock value, so with 0 CloseStockID keeps whatever it held before.
    ''' </summary>
    Private Function verifyGL() As Boolean
        If getProfitLoss() = False Then Return False
        If CDec(txtClosingStockValue.Text) > 0 Then
            If getClosingStock() = False Then Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Asks glDefault to verify the profit and loss default; on success its AccountID becomes
    ''' ProfitLossID. A False answer returns False with no message from this page, while an
    ''' exception returns False after being reported.
    ''' </summary>
    Private Function getProfitLoss() As Boolean
        Try
            Dim g As New glDefault
            Dim blnOk As Boolean
            blnOk = g.verifyProfitLoss(CStr(My.Settings.UserID), m_UserS)
            If blnOk = False Then Return False
            ProfitLossID = g.AccountID
        Catch ex As Exception
            Dim strError As String = Me.Title & ",  Error - unable to get profit loss default account "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Does the same for the closing stock default, filling CloseStockID.
    ''' </summary>
    Private Function getClosingStock() As Boolean
        Try
            Dim g As New glDefault
            Dim blnOk As Boolean
            blnOk = g.verifyClosingStock(CStr(My.Settings.UserID), m_UserS)
            If blnOk = False Then Return False
            CloseStockID = g.AccountID
        Catch ex As Exception
            Dim strError As String = Me.Title & ",  Error - unable to get closing default account "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Posts the year-end closing entries. A journal number is taken first and a general journal
    ''' transaction ID second, and if either fails nothing is posted and False is returned. Each
    ''' qualifying account is closed against ProfitLossID in two ways: by addLedgerPostGL rows staged
    ''' in lgpg, and by a pair of rows in dt. Both are sent at the end, in the one general journal
    ''' call, under "GL" plus the journal number.
    ''' </summary>
    Private Function postToPL() As Boolean
        Dim jNo As New getJournalNo
        Dim gP As New glTransactions
        If jNo.fetch(My.Settings.UserID, m_UserS) = False Then Return False   ' gets new journal number
        Try
            ' A transaction ID of 0 counts as failure; getTrnID returns 0 after reporting an
            ' error.
            Dim rowTrnid As Integer = getTrnID(0)
            If rowTrnid = 0 Then Return False
            Dim jnlNo As String = jNo.JournalNo
            Dim lgpg As New glTransactions
            Dim dt As New DataTable
            ' Clone copies dtPreview's columns without its rows, so dt keeps AccountID, Dr, Cr and
            ' the rest, and the five added columns carry the journal fields.
            dt = dtPreview.Clone
            dt.Columns.Add("DebitCredit", GetType(String))
            dt.Columns.Add("Ledger", GetType(String))
            dt.Columns.Add("JournalNo", GetType(String))
            dt.Columns.Add("Reference", GetType(String))
            dt.Columns.Add("Description", GetType(String))
            Dim r As Integer
            For r = 0 To dtPreview.Rows.Count - 1
                ' Rows with an AccountID of 0 or less, and rows whose ClosingBalance is not above
                ' 0, are skipped. Example: a Cr account closing at 500 is debited 500 and
                ' ProfitLossID credited 500. The account's name goes with the profit and loss
                ' entry and Profit Loss with the account's entry.
                If dtPreview.Rows(r).Item("BalancePrefix") = "Cr" And dtPreview.Rows(r).Item("AccountID") > 0 Then
                    If dtPreview.Rows(r).Item("ClosingBalance") > 0 Then
                        ' The ledger rows are staged as each row is read and sent with the journal
                        ' at the end. If an exception occurs part way, nothing has been posted and the
                        ' function returns False.
                        lgpg.addLedgerPostGL(ProfitLossID, dtPreview.Rows(r).Item("ClosingBalance"), "", "Credit", "GL" & jnlNo, dtPreview.Rows(r).Item("Account"), My.Settings.UserID, m_UserS)
                        lgpg.addLedgerPostGL(dtPreview.Rows(r).Item("AccountID"), dtPreview.Rows(r).Item("ClosingBalance"), "", "Debit", "GL" & jnlNo, "Profit Loss", My.Settings.UserID, m_UserS)
                        Dim myrow As DataRow = dt.NewRow()
                        myrow("AccountID") = dtPreview.Rows(r).Item("AccountID")
                        myrow("DebitCredit") = "Debit"
                        myrow("Dr") = dtPreview.Rows(r).Item("ClosingBalance")
                        myrow("Cr") = 0
                        myrow("JournalNo") = "GL" & jnlNo
                        myrow("Reference") = ""
                        myrow("Description") = "P & L Close"
                        myrow("Ledger") = "GL"
                        dt.Rows.Add(myrow)
                        Dim myrowCr As DataRow = dt.NewRow()
                        myrowCr("AccountID") = ProfitLossID
                        myrowCr("DebitCredit") = "Credit"
                        myrowCr("Dr") = 0
                        myrowCr("Cr") = dtPreview.Rows(r).Item("ClosingBalance")
                        myrowCr("JournalNo") = "GL" & jnlNo
                        myrowCr("Reference") = ""
                        myrowCr("Description") = "P & L Close"
                        myrowCr("Ledger") = "GL"
                        dt.Rows.Add(myrowCr)
                    End If
                ElseIf dtPreview.Rows(r).Item("BalancePrefix") = "Dr" And dtPreview.Rows(r).Item("AccountID") > 0 Then
                    If dtPreview.Rows(r).Item("ClosingBalance") > 0 Then
                        lgpg.addLedgerPostGL(ProfitLossID, dtPreview.Rows(r).Item("ClosingBalance"), "", "Debit", "GL" & jnlNo, dtPreview.Rows(r).Item("Account"), My.Settings.UserID, m_UserS)
                        lgpg.addLedgerPostGL(dtPreview.Rows(r).Item("AccountID"), dtPreview.Rows(r).Item("ClosingBalance"), "", "Credit", "GL" & jnlNo, "Profit Loss", My.Settings.UserID, m_UserS)
                        Dim myrow As DataRow = dt.NewRow()
                        myrow("AccountID") = dtPreview.Rows(r).Item("AccountID")
                        myrow("DebitCredit") = "Credit"
                        myrow("Cr") = dtPreview.Rows(r).Item("ClosingBalance")
                        myrow("Dr") = 0
                        myrow("JournalNo") = "GL" & jnlNo
                        myrow("Reference") = ""
                        myrow("Description") = "P & L Close"
                        myrow("Ledger") = "GL"
                        dt.Rows.Add(myrow)
                        Dim myrowdr As DataRow = dt.NewRow()
                        myrowdr("AccountID") = ProfitLossID
                        myrowdr("DebitCredit") = "Debit"
                        myrowdr("Dr") = dtPreview.Rows(r).Item("ClosingBalance")
                        myrowdr("Cr") = 0
                        myrowdr("JournalNo") = "GL" & jnlNo
                        myrowdr("Reference") = ""
                        myrowdr("Description") = "P & L Close"
                        myrowdr("Ledger") = "GL"
                        dt.Rows.Add(myrowdr)
                    End If
                End If
            Next
            dt.AcceptChanges()
            ' A positive closing stock adds one more balanced pair, debiting CloseStockID and
            ' crediting ProfitLossID with that value and giving Closing Stock as the dt reference.
            ' Example: a closing stock of 200 gives a 200 debit and a 200 credit.
            If CDec(txtClosingStockValue.Text) > 0 Then
                lgpg.addLedgerPostGL(CloseStockID, CDec(txtClosingStockValue.Text), "", "Debit", "GL" & jnlNo, "Proft Loss", My.Settings.UserID, m_UserS)
                Dim myrow As DataRow = dt.NewRow()
                myrow("AccountID") = CloseStockID
                myrow("DebitCredit") = "Debit"
                myrow("Dr") = CDec(txtClosingStockValue.Text)
                myrow("Cr") = 0
                myrow("JournalNo") = "GL" & jnlNo
                myrow("Reference") = "Closing Stock"
                myrow("Description") = "P & L Close"
                myrow("Ledger") = "GL"
                dt.Rows.Add(myrow)
                dt.AcceptChanges()
                Dim myrowD As DataRow = dt.NewRow()
                myrowD("AccountID") = ProfitLossID
                myrowD("DebitCredit") = "Credit"
                myrowD("Cr") = CDec(txtClosingStockValue.Text)
                myrowD("Dr") = 0
                myrowD("JournalNo") = "GL" & jnlNo
                myrowD("Reference") = "Closing Stock"
                myrowD("Description") = "P & L Close"
                myrowD("Ledger") = "GL"
                dt.Rows.Add(myrowD)
                dt.AcceptChanges()
                lgpg.addLedgerPostGL(ProfitLossID, CDec(txtClosingStockValue.Text), "", "Credit", "GL" & jnlNo, "Closing Stock", My.Settings.UserID, m_UserS)
            End If
            dt.AcceptChanges()
            ' Everything goes in this one call under rowTrnid. A False result returns False and
            ' leaves the caption unchanged.
            If lgpg.postToGeneralJournal(rowTrnid, dt, "pl", "Closing Accounts", My.Settings.UserID, m_UserS) = False Then Return False
            txtCaptionText.Text = "Balances Transferred to Profit and Loss"
        Catch ex As Exception
            Dim strError As String = Me.Title & ",  Error - unable to close accounts to profit and loss "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Asks the remote journal service for a new general journal transaction ID for the given
    ''' template; postToPL passes 0. Any failure is reported and returns 0, which callers treat as
    ''' no ID.
    ''' </summary>
    Private Function getTrnID(ByVal Template As Integer) As Integer
        Try
            Dim gj As IcJgJ = CType(Activator.GetObject(GetType(IcJgJ), locationURI), IcJgJ)
            Return gj.GJTrnID(Template, My.Settings.UserID, m_UserS)
        Catch ex As Exception
            Dim strError As String = Me.Title & " Unable to get transaction ID."
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' When the user confirms, every CS row's ClosingBalance and Cr are set to the entered closing
    ''' stock. Cost of sales, gross profit and net profit are then recomputed in that order, so any
    ''' ClosingBalance changed by an earlier step is counted by the later ones.
    ''' </summary>
    Private Sub btnModifyClosingStockValue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim wbOk As String = MessageBox. _
          Show("Modify Closing Stock Valuation", Me.Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If SharedFunctions.verifyDecimal.valid(txtClosingStockValue.Text) = False Then
            MessageBox.Show("Value must be in a ##.00 format", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If wbOk = DialogResult.OK Then
            Dim r As Integer
            For r = 0 To dtPreview.Rows.Count - 1
                If dtPreview.Rows(r).Item("Tag") = "CS" Then
                    dtPreview.Rows(r).Item("ClosingBalance") = CDec(txtClosingStockValue.Text)
                    dtPreview.Rows(r).Item("Cr") = CDec(txtClosingStockValue.Text)
                End If
            Next
        End If
        Call pLcaptionText()
        costOfSalesUpdate()
        grossProfitUpdate()
        netProfit()

    End Sub
    ''' <summary>
    ''' Loads the balance sheet. Table 0 holds the statement rows, and table 1 a row whose
    ''' ClosingStockValue fills the balance sheet's closing stock box. AccountID, Account and Tag
    ''' are hidden in the grid but kept for the drill-down, the PDF styles and resetBalancesheet.
    ''' Only numeric Dr and Cr cells are turned into N4 text.
    ''' </summary>
    Private Sub loadBalanceSheet()
        Try
            dtPreview.Clear()
            dtPreview.Columns.Clear()
            ' The caption is set before the server call, so it is shown even when loading fails.
            txtCaptionText.Text = "Balance Sheet as at " & Now.ToLongDateString
            Dim ap As Iaccounts_rpt = CType(Activator.GetObject(GetType(Iaccounts_rpt), locationURI), Iaccounts_rpt)
            Dim r As Integer = 0
            Dim ds As New DataSet
            ds = ap.loadBalSheet(My.Settings.UserID, m_UserS).Copy
            dtPreview = ds.Tables(0).Copy
            dtPreview.Columns("AccountID").ColumnMapping = MappingType.Hidden        'used to hide column
            dtPreview.Columns("Account").ColumnMapping = MappingType.Hidden        'used to hide column
            dtPreview.Columns("Tag").ColumnMapping = MappingType.Hidden        'used to hide column
            For r = 0 To dtPreview.Rows.Count - 1
                If IsNumeric(dtPreview.Rows(r).Item("Dr")) = True Then
                    dtPreview.Rows(r)("Dr") = CDec(dtPreview.Rows(r)("Dr")).ToString("N4")
                End If
                If IsNumeric(dtPreview.Rows(r).Item("Cr")) = True Then
                    dtPreview.Rows(r)("Cr") = CDec(dtPreview.Rows(r)("Cr")).ToString("N4")
                End If
            Next
            dgvPreview.Columns.Clear()
            dgvPreview.DataSource = dtPreview
            txtClosingStockValueBalsh.Text = Format(ds.Tables(1).Rows(0).Item("ClosingStockValue"))
        Catch ex As Exception
            Dim strError As String = Me.Title & " Error - unable to load balance sheet   "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Adds up the cells of the named column that are not empty strings, converting each to Decimal
    ''' as it is added; an empty table gives 0.
    ''' </summary>
    Private Function sumBal(ByVal col As String) As Decimal
        Dim r As Integer = 0
        Dim dr As Decimal
        For r = 0 To dtPreview.Rows.Count - 1
            If dtPreview.Rows(r).Item(col) <> "" Then
                dr = dtPreview.Rows(r)(col) + dr
            End If
        Next
        Return dr
    End Function

    ''' <summary>
    ''' When the user confirms, the difference between the entered value and the CS row's current Dr
    ''' is found. The CS row's Dr is replaced by the new value in N4 form, and resetBalancesheet
    ''' adds the difference to the total rows. Example: a Dr of 1,000.0000 and a new value of 1,250
    ''' give a difference of 250. With several CS rows the difference from the last one is used;
    ''' with none it stays 0 and nothing else changes.
    ''' </summary>
    Private Sub btnModifyClosingStockValueBalsh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim wbOk As String = MessageBox. _
          Show("Modify Closing Stock Valuation", Me.Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If SharedFunctions.verifyDecimal.valid(txtClosingStockValueBalsh.Text) = False Then
            MessageBox.Show("Value must be in a ##.00 format", Me.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim dr As Decimal = 0
        Try
            If wbOk = DialogResult.OK Then
                Dim r As Integer
                For r = 0 To dtPreview.Rows.Count - 1
                    If dtPreview.Rows(r).Item("Tag") = "CS" Then
                        ' The old Dr is N4 text, so it is converted from string when it is
                        ' subtracted.
                        dr = CDec(txtClosingStockValueBalsh.Text) - dtPreview.Rows(r).Item("Dr")
                        dtPreview.Rows(r).Item("Dr") = CDec(txtClosingStockValueBalsh.Text).ToString("N4")
                    End If
                Next
                resetBalancesheet(dr)
            End If
            dtPreview.AcceptChanges()
        Catch ex As Exception
            Dim strError As String = Me.Title & " , Error  - unable to modify balance sheet stock closing balance  "
            ErrorMsgWrite.WriteMsg(strError, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Adds diff to the Dr of every row tagged CATOTAL, WORKINGCAPITAL, WORKINGCAPITAL2 or
    ''' NETASSETS and writes it back as N4 text. Example: a NETASSETS Dr of 5,000.0000 with a diff
    ''' of 250 becomes 5,250.0000, and a negative diff lowers it. Rows with other tags, and every Cr
    ''' cell, are left alone.
    ''' </summary>
    Private Sub resetBalancesheet(ByVal diff As Decimal)
        Dim r As Integer = 0
        For r = 0 To dtPreview.Rows.Count - 1
            If dtPreview.Rows(r).Item("Tag") = "CATOTAL" Then
                dtPreview.Rows(r).Item("Dr") = (diff + CDec(dtPreview.Rows(r).Item("Dr"))).ToString("N4")
            End If
            If dtPreview.Rows(r).Item("Tag") = "WORKINGCAPITAL" Then
                dtPreview.Rows(r).Item("Dr") = (diff + CDec(dtPreview.Rows(r).Item("Dr"))).ToString("N4")
            End If
            If dtPreview.Rows(r).Item("Tag") = "WORKINGCAPITAL2" Then
                dtPreview.Rows(r).Item("Dr") = (diff + CDec(dtPreview.Rows(r).Item("Dr"))).ToString("N4")
            End If
            If dtPreview.Rows(r).Item("Tag") = "NETASSETS" Then
                dtPreview.Rows(r).Item("Dr") = (diff + CDec(dtPreview.Rows(r).Item("Dr"))).ToString("N4")
            End If
        Next
    End Sub


    Private Sub BackKey_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)

    End Sub
    ''' <summary>
    ''' Saving on unload means a folder chosen in btnFilePath_Click is kept only when the page
    ''' unloads.
    ''' </summary>
    Private Sub Page_UnLoaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        saveIndex()
    End Sub
    ''' <summary>
    ''' Writes filepath to the same per-user key that Page_Loaded reads. Any registry error is
    ''' swallowed, so the folder is simply not saved.
    ''' </summary>
    Private Sub saveIndex()
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            ' When the key already exists it is opened writable and updated, and nothing else is
            ' done.
            regKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Name, True)
            If Not regKey Is Nothing Then
                regKey.SetValue("filepath", filepath)
                regKey.Close()
                Exit Sub
            End If

            ' Otherwise the parent subkey under Software and then this page's subkey are created;
            ' CreateSubKey opens either one if it already exists.
            Dim ParentKey As Microsoft.Win32.RegistryKey
            ParentKey = Registry.CurrentUser.OpenSubKey("Software", True)
            Dim regSubKey As Microsoft.Win32.RegistryKey = ParentKey.CreateSubKey("Beltevex")
            regKey = regSubKey.CreateSubKey(Name)
            regKey.SetValue("filepath", filepath)
            regKey.Close()
            regSubKey.Close()
            ParentKey.Close()
        Catch ex As Exception
        End Try
    End Sub
End Class
