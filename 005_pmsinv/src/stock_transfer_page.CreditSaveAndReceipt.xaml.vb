' Handles the credit side of the stock transfer page: removing or clearing rows of dtCredits,
' validating and saving them, and producing a printed receipt, a PDF receipt, or both.
' btnImportSave_Click drives the flow. It checks the rows and the import reference, then picks the
' output from cmbPrintAcrobatCredit: index 0 prints, 1 writes a PDF and 2 does both. A copy of
' dtCredits goes to the remote inventory object only after the chosen output succeeds, and a
' document log entry follows. printReceipt attaches Receipt_PrintPage to a PrintDocument, which
' pages through dtCredits using a row position that persists between page events. pdfReceipt lays
' out the same five columns with the PDF layout library and writes the file under filepath.
' txtCaptionText also acts as state: the value Transfer_saved stops the rows from being sent again
' until a row is removed or the import is cleared.
Imports System.Data
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports rem_gen
Imports Siberix.Drawing.Layout
Imports System.Activator
Imports ags = SharedFunctions.gridSelect
Imports sga = SharedFunctions.getSetting
Partial Public Class stock_transfer_page
    Inherits System.Windows.Controls.Page

#Region "Credit Code"

    ''' <summary>
    ''' Removing a row resets the caption to New Transaction, which allows the edited set to be
    ''' saved again. When there are no credit rows at all, the whole import form is cleared instead.
    ''' </summary>
    Private Sub btnRemoveCredit_Click(ByVal sender As Object, ByVal e As EventArgs)
        If dtCredits.Rows.Count = 0 Then cmdImportClear() : Exit Sub
        If dgvCredit.SelectedRows.Count = 0 Then Exit Sub
        ' Only the first selected grid row is removed; if several are selected, the others stay.
        dgvCredit.Rows.RemoveAt(dgvCredit.SelectedRows(0).Index)
        ' Commits pending row changes in dtCredits so that later validation, copying and printing
        ' see only the current rows.
        dtCredits.AcceptChanges()
        setTextPositionImport()
        txtCaptionText.Text = "New Transaction"
    End Sub
    ''' <summary>
    ''' Returns the import to an empty state: rows, reference, PDF filename label and caption are
    ''' all reset, so the next save is treated as a new transaction.
    ''' </summary>
    Private Sub cmdImportClear()
        dtCredits.Clear()
        txtImportReference.Text = ""
        lblPDFfilename.Text = "pdf filename"
        txtCaptionText.Text = "New Transaction"
        setTextPositionImport()
    End Sub
    ''' <summary>
    ''' Marks the routed event handled so it stops here. The selected index is read later, when the
    ''' receipt is saved.
    ''' </summary>
    Private Sub cmbPrintAcrobatCredit_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Stops the routed event here. The save path below never reads this control, and printReceipt
    ''' always sets one copy.
    ''' </summary>
    Private Sub NumericPrintCopiesImport_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Saves the credit rows in a fixed order. It confirms with the user, validates, checks the
    ''' output prerequisites, produces the receipt, sends the rows to the inventory service and
    ''' finally logs the document. Any failed step exits before the rows are sent.
    ''' </summary>
    Private Sub btnImportSave_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Clears the yellow highlight from a previous failed attempt, so only a problem found on
        ' this pass stays marked.
        txtImportReference.Background = System.Windows.Media.Brushes.White : txtImportReference.ToolTip = ""
        Dim strResult As String
        Dim blnSaveOK As Boolean = True
        ' With no rows there is nothing to save or print, so the method returns silently.
        If dtCredits.Rows.Count = 0 Then
            Exit Sub
        End If
        strResult = MsgBox("Save stock receipt preview", MsgBoxStyle.OkCancel, Title)
        If strResult <> MsgBoxResult.Ok Then Exit Sub
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Dim stringValue As String
        ' Pending edits are committed before validation so the checks see the final values.
        dtCredits.AcceptChanges()
        ' Two checks must both pass: validateCredits must return True and no row in dtCredits may
        ' carry an error. Either failure stops the save before any output is produced.
        If Not validateCredits() Then Exit Sub
        If dtCredits.HasErrors Then
            MessageBox.Show("Import errors must be cleared before saving", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        dtCredits.AcceptChanges()

        ' Modes 0 and 2 print, so they need at least one installed printer. The failure is only
        ' recorded in blnSaveOK, so the reference check below still runs and both problems are
        ' reported in one pass.
        If cmbPrintAcrobatCredit.SelectedIndex = 0 Or cmbPrintAcrobatCredit.SelectedIndex = 2 Then
            If PrinterSettings.InstalledPrinters.Count <= 0 Then MessageBox.Show("No installed printers found", Title, MessageBoxButtons.OK, MessageBoxIcon.Error) : blnSaveOK = False
        End If
        ' An empty import reference is highlighted in yellow with a tooltip. The reference appears
        ' in the receipt title, the PDF filename and the saved data.
        If txtImportReference.Text = "" Then txtImportReference.ToolTip = "Import Reference must be supplied" : txtImportReference.Background = System.Windows.Media.Brushes.Yellow : MessageBox.Show("Import Reference must be supplied", Title, MessageBoxButtons.OK, MessageBoxIcon.Information) : blnSaveOK = False
        If Not blnSaveOK Then Exit Sub
        Dim documentfilepath As String = ""
        Dim documentFilename As String = ""
        Dim strPathType As String = ""
        stringValue = ""

        ' Each branch exits if its print or PDF step fails, so stock data is never sent for a
        ' receipt that was not produced. Mode 2 prints first and then writes the PDF.
        If cmbPrintAcrobatCredit.SelectedIndex = 0 Then



            If Not printReceipt() Then Exit Sub
            documentFilename = "Ref " & txtImportReference.Text
            stringValue = "Printed"
            strPathType = "print"
        ElseIf cmbPrintAcrobatCredit.SelectedIndex = 1 Then
            ' pdfReceipt writes into filepath, so the folder must already exist before any work
            ' starts.
            If Not My.Computer.FileSystem.DirectoryExists(filepath) Then MessageBox.Show("The file path where PDF documents are saved must be specified.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information) : Exit Sub
            If Not pdfReceipt() Then Exit Sub
            ' lblPDFfilename now holds the name pdfReceipt just wrote, so the log records that
            ' file together with its folder.
            documentFilename = lblPDFfilename.Text
            stringValue = filepath
            strPathType = "pdf"
        ElseIf cmbPrintAcrobatCredit.SelectedIndex = 2 Then
            If Not My.Computer.FileSystem.DirectoryExists(filepath) Then MessageBox.Show("The file path where PDF documents are saved must be specified.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information) : Exit Sub

            If Not printReceipt() Then Exit Sub
            If Not pdfReceipt() Then Exit Sub
            documentFilename = lblPDFfilename.Text
            stringValue = filepath
            strPathType = "pdf"
        End If

        Try

            ' A caption of Transfer_saved means this set was already sent. Output can still be
            ' repeated, but the rows are not stored twice; removing a row or clearing resets the
            ' caption.
            If txtCaptionText.Text = "Transfer_saved" Then Exit Sub

            Dim MyInvObject As IInventoryForm
            ' Activator.GetObject returns a proxy to the remote object at locationURI, so
            ' StockTrnDatatable runs on the service side.
            MyInvObject = CType(GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)
            Dim dsParams As New dtDSParameters
            ' The service receives a copy of the table, not the table the grid and print handler
            ' keep using.
            dsParams.GeneralPurpose = dtCredits.Copy
            dsParams.strEntity = "Credit"
            dsParams.intEntity = 5
            dsParams.strEntity2 = txtImportReference.Text
            dsParams.intEntity2 = 1
            MyInvObject.StockTrnDatatable(dsParams, My.Settings.UserID, m_UserS)
            ' The caption is set only after StockTrnDatatable returns without throwing, so a
            ' failed save can be retried.
            txtCaptionText.Text = "Transfer_saved"
            ' The log entry has its own handler. A logging failure is reported, but the stock save
            ' has already happened and the caption stays Transfer_saved.
            Try

                Dim localObject As IBse = CType(GetObject(GetType(IBse), locationURI), IBse)
                localObject.documentLogInsert(documentFilename, stringValue, "stock_dc", My.Settings.UserID, My.Computer.Name, strPathType)

            Catch ex As Exception
                Dim errorMessage As String = Title & " , Error  - unable to save document log entry "
                ErrorMsgWrite.WriteMsg(errorMessage, ex.Message, True)
            End Try

        Catch ex As Exception
            ' Reached when the remote save throws. The caption is unchanged, so pressing Save
            ' again prints or writes the PDF again before retrying the save.
            Dim errorMessage As String = Title & " , Error  - unable to save incoming stock details "
            ErrorMsgWrite.WriteMsg(errorMessage, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the receipt PDF page by page and writes it into filepath. On success it sets
    ''' lblPDFfilename to the file name and fullPath to the full path. Any exception is logged and
    ''' the function returns False.
    ''' </summary>
    Private Function pdfReceipt() As Boolean
        Dim ms As MemoryStream = Nothing
        Dim orImg As Image = Nothing
        Try
            ' The name takes the form Stock_Receipt_<stripped reference>_<year>_<short month
            ' name>_<day>, so the same reference saved twice on one day gives the same name.
            Dim docName As String = "Stock_Receipt_" & SharedFunctions.StripWhiteSpace.stripped(txtImportReference.Text) & "_" & Now.Year.ToString & "_" & SharedFunctions.glPeriods.returnMonthNameShort((Now.Month)).ToString() & "_" & Now.Day.ToString()

            Dim document As New Siberix.PDF.Document()
            document.Options.Compress = True
            document.Options.Encode = True
            document.Info.Title = "Import Receipt"
            document.Info.Author = My.Settings.AccountName
            document.Info.Creator = "PMS Inventory and Production Systems (www.rendabex-systems.example)"

            'Default styles for text elements
            Dim styleHeader As New Siberix.Drawing.Layout.Style
            styleHeader.Font = New Font("Times New Roman", 14, FontStyle.Bold)
            styleHeader.Brush = New SolidBrush(Color.Black)

            Dim styleDetail As New Siberix.Drawing.Layout.Style
            styleDetail.Font = New Font("Arial", 10, FontStyle.Regular)
            styleDetail.Brush = New SolidBrush(Color.DarkBlue)

            Dim styleTableHeader As New Siberix.Drawing.Layout.Style
            styleTableHeader.Font = New Font("Arial", 8)
            styleTableHeader.Brush = New SolidBrush(Color.Black)

            Dim styleTableFooter As New Siberix.Drawing.Layout.Style
            styleTableFooter.Font = New Font("Arial", 7, FontStyle.Bold)
            styleTableFooter.Brush = New SolidBrush(Color.Black)

            Dim master_table As Siberix.Drawing.Layout.Table.Table = Nothing
            Dim table_row As Siberix.Drawing.Layout.Table.Row = Nothing
            Dim table_cell As Siberix.Drawing.Layout.Table.Cell = Nothing
            Dim master_cell As Siberix.Drawing.Layout.Table.Cell
            Dim i, t As Integer
            Dim text_element As Siberix.Drawing.Layout.Text.Text = Nothing

            Dim AdditionalLineH As Integer
            Dim page_item_height As Single
            Dim myNewPage As Boolean
            ' The first page gets a 570 by 150 header box drawn from 20,35, which ends at 185.
            ' That is why the first table starts at 183, just inside its lower edge.
            Dim _holdingPage As Siberix.PDF.Page = document.Pages.AddPage
            'Header 1
            _holdingPage.Graphics.Brush = New SolidBrush(Color.FromArgb(250, 250, 250)) 'light grey
            _holdingPage.Graphics.Pen = New Pen(Color.Black)
            _holdingPage.Graphics.DrawRoundRect(20, 35, 570, 150, 5, 5, Siberix.Drawing.PaintMode.FillStroke)
            text_element = New Siberix.Drawing.Layout.Text.Text()

            text_element.Style = styleHeader
            text_element.AddContent(My.Settings.AccountName & Chr(13))



            Dim dT As New DataTable
            Dim oBse As New Bse
            ' The account logo is optional; if no row exists or the value is DBNull, the header
            ' has text only. The stream and image are disposed in the outer Finally, after
            ' Generate has run.
            dT = oBse.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy
            If dT.Rows.Count > 0 Then
                If Not IsDBNull(dT.Rows(0).Item("Logo")) Then
                    Dim mybytearray As Byte() = CType(dT.Rows(0).Item("Logo"), Byte())

                    ms = New MemoryStream(mybytearray)
                    ms.Position = 0

                    orImg = System.Drawing.Image.FromStream(ms)
                    _holdingPage.Graphics.DrawImage(orImg, 75, 400, 45, orImg.Width, orImg.Height)
                End If
            End If

            text_element.Alignment = TextAlignment.Left
            text_element.AddContent(Chr(13))
            text_element.AddContent("Stock Receipt - Ref: " & txtImportReference.Text, styleDetail)
            text_element.AddContent(Chr(13))
            text_element.AddContent("Date: " & Now.ToShortDateString, styleDetail)
            text_element.AddContent(Chr(13))
            ' The header text is measured at the table's width of 570 and placed at 25,45, inside
            ' the grey box.
            text_element.Width = 570
            text_element.Measure(_holdingPage.Graphics)
            text_element.Left = 25
            text_element.Top = 45
            text_element.Draw(_holdingPage.Graphics)

            Dim _firstPage As Boolean = True
            ' Page_item_height is the lowest y a table may reach. A further 60 points are kept
            ' free above it for the footer.
            page_item_height = 700

            myNewPage = True
            Dim ctr As Integer = 0
            Dim strOldCode As String = ""
            For ctr = 0 To dtCredits.Rows.Count - 1


                ' Each new page gets a fresh table with its own header row. The first table starts
                ' below the header box at 183; tables on later pages start at 45.
                If myNewPage = True Then
                    master_table = New Siberix.Drawing.Layout.Table.Table
                    master_table.Borders = New Siberix.Drawing.Layout.Borders(0.5, Color.Black, System.Drawing.Drawing2D.DashStyle.Solid)
                    master_table.CellPaddings = New Siberix.Drawing.Layout.Paddings(5)
                    master_table.CellBorders = New Siberix.Drawing.Layout.Borders(0.5, Color.Black, System.Drawing.Drawing2D.DashStyle.Solid)
                    master_table.Left = 20
                    If _firstPage Then
                        master_table.Top = 183
                        _firstPage = False
                    Else
                        master_table.Top = 45
                    End If

                    table_row = master_table.AddRow
                    master_cell = table_row.AddCell
                    master_cell.WidthPercentage = 10
                    master_cell.BackColor = Color.FromArgb(250, 250, 250) 'light grey
                    text_element = master_cell.AddText
                    text_element.Style = styleTableHeader
                    text_element.AddContent("ItemNumber")
                    master_cell.VerticalAlignment = VerticalAlignment.Center
                    master_cell = table_row.AddCell
                    master_cell.WidthPercentage = 10
                    master_cell.BackColor = Color.FromArgb(250, 250, 250) 'light grey
                    text_element = master_cell.AddText
                    text_element.Style = styleTableHeader
                    text_element.AddContent("Description")
                    master_cell.VerticalAlignment = VerticalAlignment.Center

                    master_cell = table_row.AddCell
                    master_cell.WidthPercentage = 5
                    master_cell.BackColor = Color.FromArgb(250, 250, 250) 'light grey
                    text_element = master_cell.AddText
                    text_element.Style = styleTableHeader
                    text_element.AddContent("Qty")
                    master_cell.VerticalAlignment = VerticalAlignment.Center
                    master_cell = table_row.AddCell
                    master_cell.WidthPercentage = 9
                    master_cell.BackColor = Color.FromArgb(250, 250, 250) 'light grey
                    text_element = master_cell.AddText
                    text_element.Style = styleTableHeader
                    text_element.AddContent("Warehouse")
                    master_cell.VerticalAlignment = VerticalAlignment.Center
                    master_cell = table_row.AddCell
                    master_cell.WidthPercentage = 9
                    master_cell.BackColor = Color.FromArgb(250, 250, 250) 'light grey
                    text_element = master_cell.AddText
                    text_element.Style = styleTableHeader
                    text_element.AddContent("Location")
                    master_cell.VerticalAlignment = VerticalAlignment.Center
                    myNewPage = False
                End If
                table_row = master_table.AddRow
                table_cell = table_row.AddCell
                table_cell.WidthPercentage = 10
                table_cell.BackColor = Color.White
                text_element = table_cell.AddText
                text_element.Style = styleTableHeader
                text_element.AddContent(dtCredits.Rows(ctr).Item("ItemNumber"))
                text_element.Alignment = TextAlignment.Left
                table_cell = table_row.AddCell
                table_cell.WidthPercentage = 10
                table_cell.BackColor = Color.White
                text_element = table_cell.AddText
                text_element.Style = styleTableHeader
                text_element.AddContent(dtCredits.Rows(ctr).Item("Description"))
                text_element.Alignment = TextAlignment.Left
                table_cell = table_row.AddCell
                table_cell.WidthPercentage = 5
                table_cell.BackColor = Color.White
                text_element = table_cell.AddText
                text_element.Style = styleTableHeader
                text_element.AddContent(CStr(dtCredits.Rows(ctr).Item("Qty")))
                text_element.Alignment = TextAlignment.Left
                table_cell = table_row.AddCell
                table_cell.WidthPercentage = 9
                table_cell.BackColor = Color.White
                text_element = table_cell.AddText
                text_element.Style = styleTableHeader
                text_element.AddContent(CStr(dtCredits.Rows(ctr).Item("Warehouse")))
                text_element.Alignment = TextAlignment.Left
                table_cell = table_row.AddCell
                table_cell.WidthPercentage = 9
                table_cell.BackColor = Color.White
                text_element = table_cell.AddText
                text_element.Style = styleTableHeader
                text_element.AddContent(CStr(dtCredits.Rows(ctr).Item("Location")))
                text_element.Alignment = TextAlignment.Left

                ' DropLayout discards the earlier measurement so the table is measured again with
                ' the new row included, and the fit test below uses the real height.
                master_table.DropLayout()
                master_table.Width = 570
                master_table.Measure(_holdingPage.Graphics)
                ' On the first page the table fits while 183 + height + 60 <= 700, which allows a
                ' height up to 457. On later pages 45 + height + 60 <= 700 allows up to 595.
                If master_table.Top + master_table.Height + 60 > page_item_height Then

                    ' The overflowing row is removed and ctr is stepped back, so Next returns to
                    ' the same row. It then becomes the first data row of the table on the new
                    ' page.
                    ctr -= 1
                    master_table.Rows.Remove(master_table.Rows.Size - 1)
                    master_table.DropLayout()
                    master_table.Width = 570


                    master_table.Measure(_holdingPage.Graphics)
                    ' The table is remeasured without the removed row and drawn on the current
                    ' page before a new page is added.
                    master_table.Draw(_holdingPage.Graphics)


                    _holdingPage = document.Pages.AddPage
                    myNewPage = True
                End If

            Next
            ' The last table is drawn here, because inside the loop a table is drawn only when it
            ' overflows. btnImportSave_Click calls this only with at least one row, so
            ' master_table is set by now.
            master_table.Draw(_holdingPage.Graphics)
            Dim m_item_y As Integer = master_table.Top + master_table.Height + 5

            _holdingPage.Graphics.Font = New Font("Arial", 7)
            _holdingPage.Graphics.Brush = New SolidBrush(Color.Black)
            i = 0

            ' Footers are drawn in a second pass, once all pages exist, so each page can show the
            ' total. For example, the second of three pages reads Page 2 of 3.
            t = document.Pages.Content.Size
            While i < t
                _holdingPage = document.Pages.Content.Item(i)
                ' The tax number sits one third of the page width plus 100 in from the left. For a
                ' width of 600, that is x = 300.
                AdditionalLineH = _holdingPage.Width / 3
                i += 1
                _holdingPage.Graphics.Font = New Font("Arial", 7)
                _holdingPage.Graphics.Brush = New SolidBrush(Color.Black)
                ' The registration and tax numbers are printed only when their settings hold text.
                ' The page number is always printed.
                If My.Settings.RegNo > "" Then
                    _holdingPage.Graphics.DrawString(50, _holdingPage.Height - 20, "Reg No: " & My.Settings.RegNo)
                End If
                If My.Settings.VatNo > "" Then
                    _holdingPage.Graphics.DrawString(AdditionalLineH + 100, _holdingPage.Height - 20, "Tax No:  " & My.Settings.VatNo)
                End If
                _holdingPage.Graphics.DrawString(_holdingPage.Width - 80, _holdingPage.Height - 20, "Page " & i.ToString & " of " & t.ToString)
                _holdingPage.Graphics.Flush()
            End While
            ' FileMode.Create replaces an existing file, so a second save for the same reference
            ' on the same day overwrites the earlier PDF.
            fullPath = filepath & "\" & docName & ".pdf"
            Dim fs As New FileStream(fullPath, FileMode.Create, System.IO.FileAccess.Write)
            ' The inner Finally closes the file even if Generate throws. The outer Catch then logs
            ' the error and returns False, so the label is not updated.
            Try
                document.Generate(fs)
                lblPDFfilename.Text = docName & ".pdf"
            Finally
                fs.Close()
            End Try
        Catch ex As Exception
            Dim errorMessage As String = Title & " , Error  - unable to generate pdf  "
            ErrorMsgWrite.WriteMsg(errorMessage, ex.Message, True)

            Return False
        Finally
            If orImg IsNot Nothing Then orImg.Dispose()
            If ms IsNot Nothing Then ms.Dispose()
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Shows a print dialog and prints the credit rows through Receipt_PrintPage. It returns False
    ''' only when no printer is installed or an exception occurs.
    ''' </summary>
    Private Function printReceipt() As Boolean
        Try
            If PrinterSettings.InstalledPrinters.Count <= 0 Then MsgBox("No installed printers found", , Title) : Return False
            Dim doc As New Printing.PrintDocument
            Dim pd As System.Windows.Forms.PrintDialog
            Dim res As DialogResult
            AddHandler doc.PrintPage, AddressOf Receipt_PrintPage
            doc.DocumentName = "Credit Stock Receipt"

            pd = New PrintDialog
            pd.AllowSomePages = True
            ' One copy in landscape is set on the document before the dialog opens. The user can
            ' still change both in the dialog.
            doc.PrinterSettings.Copies = 1
            doc.DefaultPageSettings.Landscape = True
            pd.Document = doc
            res = pd.ShowDialog
            ' lp and pc are zeroed before each job. Receipt_PrintPage draws rows starting at lp
            ' and numbers pages from pc, so without the reset a second print would continue from
            ' where the previous one ended.
            If res = System.Windows.Forms.DialogResult.OK Then
                lp = 0
                pc = 0
                doc.Print()

            End If
            ' Cancelling the dialog also returns True, so the save carries on without a printed
            ' copy.
            Return True

        Catch ex As Exception
            Dim errorMessage As String = Title & " , Error  - unable to print receipt"
            ErrorMsgWrite.WriteMsg(errorMessage, ex.Message, True)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' PrintDocument raises this once per page. Each page repeats the title, reference, date and
    ''' column headings, then draws as many rows as fit, continuing from the row position left by
    ''' the previous page.
    ''' </summary>
    Private Sub Receipt_PrintPage(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs)
        Dim printFontHead As New Font("Times New Roman", 14, FontStyle.Bold)
        Dim printFont As New Font("Arial", 10)
        Dim printFontSmall As New Font("Arial", 7)
        Dim printFontHeading As New Font("Arial", 7)
        Dim tabStops As Integer
        Dim lineHeight As Single
        Dim lineHeightSmall As Single

        Dim leftMargin As Single = e.MarginBounds.Left
        Dim topMargin As Single = e.MarginBounds.Top
        lineHeightSmall = printFontSmall.GetHeight(e.Graphics)
        lineHeight = printFont.GetHeight(e.Graphics)
        e.Graphics.DrawString(My.Settings.AccountName, printFontHead, Brushes.Black, leftMargin, topMargin)
        topMargin += lineHeight
        topMargin += lineHeightSmall
        topMargin += lineHeightSmall
        ' The date is placed at half the margin width plus 115. This is measured from x = 0, not
        ' from the left margin.
        Dim linewidth As Single = ((e.MarginBounds.Right - e.MarginBounds.Left) / 2)
        linewidth += 65
        e.Graphics.DrawString("Stock Credit Ref: " & txtImportReference.Text, printFont, Brushes.Black, leftMargin, topMargin)
        e.Graphics.DrawString("Date:  " & Now.ToShortDateString, printFont, Brushes.Black, linewidth + 50, topMargin)
        topMargin += lineHeight
        topMargin += lineHeightSmall
        Dim startPoint As New Point(e.MarginBounds.Left, topMargin)
        Dim endPoint As New Point(e.MarginBounds.Right, topMargin)
        Dim pn As New Pen(Brushes.Black, 1)
        e.Graphics.DrawLine(pn, startPoint, endPoint)
        topMargin += lineHeightSmall
        topMargin += lineHeightSmall

        ' Columns are spaced from one fifth of the margin width. With a margin width of 900,
        ' tabStops is 180, so the columns start at left, left + 180, left + 390, left + 450 and
        ' left + 640.
        tabStops = e.MarginBounds.Right - e.MarginBounds.Left
        tabStops = tabStops / 5
        'draw column headings
        e.Graphics.DrawString("ItemNumber", printFontSmall, Brushes.Black, leftMargin, topMargin)
        leftMargin = leftMargin + tabStops
        e.Graphics.DrawString("Description", printFontSmall, Brushes.Black, leftMargin, topMargin)
        leftMargin = leftMargin + tabStops + 30
        e.Graphics.DrawString("Qty", printFontSmall, Brushes.Black, leftMargin, topMargin)
        leftMargin = leftMargin + 60
        e.Graphics.DrawString("Warehouse", printFontSmall, Brushes.Black, leftMargin, topMargin)
        leftMargin = leftMargin + tabStops + 10
        e.Graphics.DrawString("Location", printFontSmall, Brushes.Black, leftMargin, topMargin)
        topMargin += lineHeight

        'draw row
        leftMargin = e.MarginBounds.Left

        ' The number of rows that fit above a 75-point footer band. For example, with bottom 800,
        ' top 200 and line height 15, (800 - 75 - 200) / 15 = 35 rows.
        Dim count As Single = CInt((e.MarginBounds.Bottom - 75 - topMargin) / lineHeight)
        Dim i As Integer = 0

        Do While i < count
            ' Stops early when every row has been drawn, which ends the job on a partly filled
            ' page.
            If lp = dtCredits.Rows.Count Then Exit Do
            e.Graphics.DrawString(dtCredits.Rows(lp).Item("ItemNumber"), printFontSmall, Brushes.Black, leftMargin, topMargin)
            leftMargin = leftMargin + tabStops
            e.Graphics.DrawString(dtCredits.Rows(lp).Item("Description"), printFontSmall, Brushes.Black, leftMargin, topMargin)
            leftMargin = leftMargin + tabStops + 30
            e.Graphics.DrawString(dtCredits.Rows(lp).Item("Qty"), printFontSmall, Brushes.Black, leftMargin, topMargin)
            leftMargin = leftMargin + 60
            e.Graphics.DrawString(dtCredits.Rows(lp).Item("Warehouse"), printFontSmall, Brushes.Black, leftMargin, topMargin)
            leftMargin = leftMargin + tabStops + 10
            e.Graphics.DrawString(dtCredits.Rows(lp).Item("Location"), printFontSmall, Brushes.Black, leftMargin, topMargin)
            topMargin += lineHeight
            leftMargin = e.MarginBounds.Left
            i += 1
            lp += 1
        Loop
        ' HasMorePages asks PrintDocument for another PrintPage call whenever rows remain after
        ' this page.
        If lp < dtCredits.Rows.Count Then
            e.HasMorePages = True
        Else
            e.HasMorePages = False
        End If
        leftMargin = e.MarginBounds.Left
        topMargin += lineHeightSmall
        topMargin += lineHeightSmall

        ' The footer rule is drawn 15 points above the bottom margin. The page number, print time
        ' and user are written at the margin bound itself.
        Dim lineStart As New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
        Dim lineEnd As New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)

        e.Graphics.DrawLine(Pens.Black, lineStart, lineEnd)
        pc += 1
        e.Graphics.DrawString("Page: " & pc.ToString, printFontSmall, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
        e.Graphics.DrawString("Date Printed: " & Now & "  Printed by: " & My.Settings.UserName, printFontSmall, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
        ' Fonts and the pen are created on every page, so they are disposed before the handler
        ' returns.
        pn.Dispose()
        printFontHead.Dispose()
        printFont.Dispose()
        printFontSmall.Dispose()
        printFontHeading.Dispose()

    End Sub
    ''' <summary>
    ''' Looks up the item typed in cmbItemNoDebits. Only the item number is passed; the three other
    ''' text arguments are empty and the flag is False.
    ''' </summary>
    Private Sub btnGoDebits_Click(ByVal sender As Object, ByVal e As EventArgs)
        getItem(cmbItemNoDebits.Text, "", "", "", False)
    End Sub
#End Region

End Class
