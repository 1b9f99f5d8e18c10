' Builds a purchase-order PDF for the account selected in cmbAccountIDs and writes it to disk,
' returning True on success and False on any failure. SaveAsPDF draws a fixed header, an optional
' logo and address, supplier and sales boxes on the first page. It then lays the dtPreview rows
' out as bordered tables, starting a new page and a fresh table whenever the next row would pass
' the bottom limit. Totals, tax codes and notes go under the last table, and every page gets a
' footer with page numbering. The addresses and totals come from the semail object, and the file
' name is shown in lblPDFfilename.
Imports rn = Siberix.Drawing
Imports lo = Siberix.Drawing.Layout
Imports pdf = Siberix.PDF
Imports wn = System.Windows
Imports cl = System.Windows.Controls
Imports med = System.Windows.Media
Imports med3D = System.Windows.Media.Media3D
Imports mi = Siberix.Drawing.Imaging
Imports txt = Siberix.Drawing.Layout.Text
Imports tbl = Siberix.Drawing.Layout.Table
Imports sio = System.IO
Imports sd = System.Drawing
Imports sdp = System.Drawing.Printing
Imports sdt = System.Data
Imports SharedFunctions

Partial Public Class pur_sro_print_page
    Inherits System.Windows.Controls.Page
#Region "pdf"
    ''' <summary>
    ''' Returns False when nothing is selected or when any step throws. The logo image and its
    ''' stream are declared outside the Try so that the Finally block can dispose them on both
    ''' paths.
    ''' </summary>
    Private Function SaveAsPDF() As Boolean
        ' The memory stream stays open until the Finally block because a GDI+ image loaded with
        ' Image.FromStream needs its source stream for as long as the image is in use.
        Dim mstream As sio.MemoryStream = Nothing
        Dim logo As sd.Image = Nothing
        Try

            Dim i As Integer, a As Integer
            Dim drw As sdt.DataRow
            Dim row As tbl.Row
            Dim str As String
            Dim cell As tbl.Cell
            Dim isContractNoUsed As Boolean
            Dim idx As Integer, idxa As Integer
            Dim idx_old As Integer
            Dim idxItem As Integer
            Dim pageCount As Integer
            Dim dtLogo As sdt.DataTable
            Dim accountName As String
            Dim document As pdf.Document
            Dim page As pdf.Page
            Dim txtFileName As String
            ' The combo box index is also used as a row index into dtIndex, so the combo items
            ' must stay in the same order as dtIndex rows.
            i = cmbAccountIDs.SelectedIndex
            If i < 0 Then Return False
            ' The account name is cleaned for file-name use and cut to at most 30 characters. For
            ' example, a 42-character name keeps its first 30 characters, giving
            ' "PurchaseOrder-<30 chars>-<order>".
            accountName = safeFileName.clean(StripWhiteSpace.stripped(dtIndex.Rows(i)("AccountName")))
            If accountName.Length > 30 Then accountName = accountName.Substring(0, 30)
            ' Reads row 0 of dtPreview, so at least one preview row is needed. With none, this
            ' throws and the Catch returns False.
            txtFileName = "PurchaseOrder-" + accountName + "-" + dtPreview.Rows(0)("PurchaseOrder")
            document = New pdf.Document
            document.Options.Compress = True
            document.Options.Encode = True
            document.Info.Title = "Purchase Order"
            document.Info.Author = My.Settings.AccountName
            document.Info.Creator = "PMS Inventory and Production Systems (www.rendabex-systems.example)"
            Dim styleS16B As New rn.Layout.Style
            styleS16B.Font = New sd.Font("Times New Roman", 18, sd.FontStyle.Bold)
            styleS16B.Brush = New sd.SolidBrush(sd.Color.DarkBlue)
            Dim styleA10 As New rn.Layout.Style
            styleA10.Font = New sd.Font("Arial", 10, sd.FontStyle.Regular)
            styleA10.Brush = New sd.SolidBrush(sd.Color.DarkBlue)
            Dim style9 As New rn.Layout.Style
            style9.Font = New sd.Font("Arial", 9, sd.FontStyle.Regular)
            style9.Brush = New sd.SolidBrush(sd.Color.DarkBlue)
            Dim style7 As New rn.Layout.Style
            style7.Font = New sd.Font("Arial", 7)
            style7.Brush = New sd.SolidBrush(sd.Color.Black)
            Dim style8 As New rn.Layout.Style
            style8.Font = New sd.Font("Arial", 8)
            style8.Brush = New sd.SolidBrush(sd.Color.DarkGreen)
            Dim style7B As New rn.Layout.Style
            style7B.Font = New sd.Font("Arial", 7, sd.FontStyle.Bold)
            style7B.Brush = New sd.SolidBrush(sd.Color.Black)
            Dim table As tbl.Table = Nothing
            Dim xrow As tbl.Row = Nothing
            Dim cel As tbl.Cell = Nothing
            Dim tx As txt.Text = Nothing
            ' The first page holds the header block. Its coordinates are absolute page units with
            ' y growing downward.
            page = document.Pages.AddPage
            page.Graphics.Font = New sd.Font("Times New Roman", 16, sd.FontStyle.Bold)
            page.Graphics.Brush = New sd.SolidBrush(sd.Color.Black)
            page.Graphics.DrawString(20, 40, My.Settings.AccountName)
            page.Graphics.Font = New sd.Font("Arial", 12, sd.FontStyle.Regular)
            page.Graphics.DrawString(20, 75, "Purchase Order")
            page.Graphics.DrawString(20, 95, "Reference:  " + dtPreview.Rows(0)("PurchaseOrder"))
            dtLogo = New sdt.DataTable
            Dim bseLogo As New Bse
            ' The logo query result is copied into a local table before use. The logo is drawn
            ' only when a row exists and its Logo column is not DBNull.
            dtLogo = bseLogo.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy
            If dtLogo.Rows.Count > 0 Then
                If Not IsDBNull(dtLogo.Rows(0).Item("Logo")) Then
                    Dim barrC() As Byte
                    barrC = dtLogo.Rows(0).Item("Logo")
                    mstream = New sio.MemoryStream(barrC)
                    mstream.Position = 0
                    logo = sd.Image.FromStream(mstream)
                    page.Graphics.DrawImage(logo, 75, 385, 10, logo.Width, logo.Height)

                End If
            End If
            ' Sets the near-white fill and black outline used by every rounded box drawn after
            ' this point.
            page.Graphics.Brush = New sd.SolidBrush(sd.Color.FromArgb(250, 250, 250))
            page.Graphics.Pen = New sd.Pen(sd.Color.Black)
            page.Graphics.DrawRoundRect(20, 125, 285, 85, 5, 5, rn.PaintMode.FillAndStroke)
            ' Invoice address block. Each Text object is filled, given a width, measured against
            ' the page graphics, then positioned and drawn, and this order repeats for every block
            ' below.
            tx = New txt.Text()
            tx.Style = style7
            tx.AddContent(ControlChars.Cr)
            tx.AddContent("Invoice To:")
            tx.AddContent(ControlChars.Cr)
            ' semail.cinvoice and semail.cdelivery select which dtBadr rows supply the invoice and
            ' receiving addresses. Both can point at the same row.
            idx = semail.cinvoice
            idxa = semail.cdelivery
            tx.AddContent(semail.dtBadr.Rows(idx)(1))
            tx.AddContent(ControlChars.Cr)
            tx.AddContent(semail.dtBadr.Rows(idx)(2))
            tx.AddContent(ControlChars.Cr)
            tx.AddContent(semail.dtBadr.Rows(idx)(3) + "  " + semail.dtBadr.Rows(idx)(4))
            tx.AddContent(ControlChars.Cr)
            tx.AddContent(semail.dtBadr.Rows(idx)(5))
            tx.AddContent(ControlChars.Cr)
            ' Columns 6 and 7 are optional prefixes. When non-empty they are joined to columns 8
            ' and 9 on the same line, otherwise only column 8 or 9 is printed. The string
            ' comparison with "" is true for any non-empty text.
            If semail.dtBadr.Rows(idx)(6) > "" Then
                tx.AddContent(semail.dtBadr.Rows(idx)(6) + "   " + semail.dtBadr.Rows(idx)(8))
                tx.AddContent(ControlChars.Cr)
            Else
                tx.AddContent(semail.dtBadr.Rows(idx)(8))
                tx.AddContent(ControlChars.Cr)
            End If
            If semail.dtBadr.Rows(idx)(7) > "" Then
                tx.AddContent(semail.dtBadr.Rows(idx)(7) + "   " + semail.dtBadr.Rows(idx)(9))
                tx.AddContent(ControlChars.Cr)
            Else
                tx.AddContent(semail.dtBadr.Rows(idx)(9))
                tx.AddContent(ControlChars.Cr)
            End If
            tx.Interval = 2
            tx.AddContent(ControlChars.Cr)
            tx.AddContent(semail.DateRequired, style7)
            tx.Alignment = rn.Layout.TextAlignment.Left
            tx.Width = 260
            tx.Spacings.Bottom = 10
            tx.Measure(page.Graphics)
            tx.Left = 25
            tx.Top = 125
            tx.Draw(page.Graphics)
            ' The receiving-address box sits beside the invoice box: both are 285 wide, at x 20
            ' and x 305, so together they span 20 to 590.
            page.Graphics.DrawRoundRect(305, 125, 285, 85, 5, 5, rn.PaintMode.FillAndStroke)
            tx = New txt.Text()
            tx.Interval = 2
            tx.Style = style7
            tx.AddContent(ControlChars.Cr)
            tx.AddContent("Receiving Address:")
            tx.AddContent(ControlChars.Cr)
            tx.AddContent(semail.dtBadr.Rows(idxa)(1))
            tx.AddContent(ControlChars.Cr)
            tx.AddContent(semail.dtBadr.Rows(idxa)(2))
            tx.AddContent(ControlChars.Cr)
            tx.AddContent(semail.dtBadr.Rows(idxa)(3) + "  " + semail.dtBadr.Rows(idxa)(4))
            tx.AddContent(ControlChars.Cr)
            tx.AddContent(semail.dtBadr.Rows(idxa)(5))
            tx.AddContent(ControlChars.Cr)
            If semail.dtBadr.Rows(idxa)(6) > "" Then
                tx.AddContent(semail.dtBadr.Rows(idxa)(6) + "    " + semail.dtBadr.Rows(idxa)(8))
                tx.AddContent(ControlChars.Cr)
            Else
                tx.AddContent(semail.dtBadr.Rows(idxa)(8))
                tx.AddContent(ControlChars.Cr)
            End If
            ' Unlike the invoice block, the single line break after this If/Else serves both
            ' branches.
            If semail.dtBadr.Rows(idxa)(7) > "" Then
                tx.AddContent(semail.dtBadr.Rows(idxa)(7) + "    " + semail.dtBadr.Rows(idxa)(9))
            Else
                tx.AddContent(semail.dtBadr.Rows(idxa)(9))
            End If
            tx.AddContent(ControlChars.Cr)
            tx.Spacings.Bottom = 10
            tx.Alignment = rn.Layout.TextAlignment.Left
            tx.Width = 260
            tx.Measure(page.Graphics)
            tx.Left = 312.5F
            tx.Top = 125
            tx.Draw(page.Graphics)

            ' A full-width supplier strip, 570 wide, sits directly under the two address boxes at
            ' y 210, using the supplier name from the selected dtIndex row.
            page.Graphics.DrawRoundRect(20, 210, 570, 30, 5, 5, rn.PaintMode.FillAndStroke)
            tx = New txt.Text()
            tx.Interval = 2
            tx.AddContent("Supplier:   " + dtIndex.Rows(i)("AccountName"), styleA10)
            tx.AddContent(ControlChars.Cr)
            tx.Spacings.Bottom = 20
            tx.Alignment = rn.Layout.TextAlignment.Left
            tx.Width = 570
            tx.Measure(page.Graphics)
            tx.Left = 25
            tx.Top = 216
            tx.Draw(page.Graphics)

            ' The sales contact block is taken from semail.dtSadr at row semail.ssales. Column 5
            ' is printed only when non-empty, and the 7/9 pair follows the same optional-prefix
            ' rule as the addresses.
            page.Graphics.DrawRoundRect(20, 240, 570, 95, 5, 5, rn.PaintMode.FillAndStroke)
            tx = New txt.Text()
            tx.Interval = 2
            tx.AddContent("Sales:", style7)
            tx.Style = style7
            tx.AddContent(ControlChars.Cr)
            tx.Spacings.Bottom = 10
            tx.Alignment = rn.Layout.TextAlignment.Left
            Dim ssales As Integer
            ssales = semail.ssales
            tx.AddContent(semail.dtSadr.Rows(ssales)(1))
            tx.AddContent(ControlChars.Cr)
            tx.AddContent(semail.dtSadr.Rows(ssales)(2))
            tx.AddContent(ControlChars.Cr)
            tx.AddContent(semail.dtSadr.Rows(ssales)(3) + "   " + semail.dtSadr.Rows(ssales)(4))
            tx.AddContent(ControlChars.Cr)
            If semail.dtSadr.Rows(ssales)(5) > "" Then
                tx.AddContent(semail.dtSadr.Rows(ssales)(5))
                tx.AddContent(ControlChars.Cr)
            End If
            tx.AddContent(ControlChars.Cr)
            tx.AddContent(semail.dtSadr.Rows(ssales)(6))
            tx.AddContent(ControlChars.Cr)
            If semail.dtSadr.Rows(ssales)(7) > "" Then
                tx.AddContent(semail.dtSadr.Rows(ssales)(7) + "    " + semail.dtSadr.Rows(ssales)(9))
            Else
                tx.AddContent(semail.dtSadr.Rows(ssales)(9))
            End If
            tx.AddContent(ControlChars.Cr)
            tx.Width = 280
            tx.Measure(page.Graphics)
            tx.Left = 25
            tx.Top = 248
            tx.Draw(page.Graphics)
            ' Scans every preview row once to decide whether the ContractNo column appears. The
            ' choice is fixed for all tables, so header and data rows always have the same number
            ' of cells.
            isContractNoUsed = False
            For idx = 0 To dtPreview.Rows.Count - 1
                If dtPreview.Rows(idx)("ContractNo") > "" Then
                    isContractNoUsed = True
                    Exit For
                End If
            Next
            ' Pagination state: first places the first table below the header boxes, and top is
            ' the page-space limit used with a 70-unit margin. newtable forces a header row
            ' whenever a table starts.
            Dim first As Boolean = True
            Dim top As Single = 700
            Dim newtable As Boolean = True
            idx = 0
            str = ""
            ' Each iteration appends one data row, re-measures the table and checks whether it
            ' still fits. On overflow the row is taken back and retried on a new page.
            For idx = 0 To dtPreview.Rows.Count - 1
                If newtable Then
                    table = New tbl.Table()
                    table.Borders = New lo.Borders(0.5, sd.Color.Black, sd.Drawing2D.DashStyle.Solid)
                    table.CellPaddings = New lo.Paddings(5)
                    table.CellBorders = New lo.Borders(0.5, sd.Color.Black, sd.Drawing2D.DashStyle.Solid)
                    table.Left = 20
                    If first Then
                        ' The first table starts below the sales box at 337.5. Tables on later
                        ' pages start at 45.
                        table.Top = 337.5
                        first = False
                    Else
                        table.Top = 45
                    End If
                    ' The header row repeats the column layout of the data rows below, with the
                    ' same width percentages and the optional ContractNo cell.
                    xrow = table.AddRow()
                    cel = xrow.AddCell()
                    cel.WidthPercentage = 9
                    cel.BackColor = sd.Color.FromArgb(250, 250, 250)
                    tx = cel.AddText()
                    tx.Style = style7
                    tx.AddContent("Order No")
                    cel.VerticalAlignment = lo.VerticalAlignment.Middle
                    If isContractNoUsed Then
                        cel = xrow.AddCell()
                        cel.WidthPercentage = 8
                        cel.BackColor = sd.Color.FromArgb(250, 250, 250)
                        tx = cel.AddText()
                        tx.Style = style7
                        tx.AddContent("ContractNo")
                        cel.VerticalAlignment = lo.VerticalAlignment.Middle
                    End If
                    cel = xrow.AddCell()
                    cel.WidthPercentage = 10
                    cel.BackColor = sd.Color.FromArgb(250, 250, 250)
                    tx = cel.AddText()
                    tx.Style = style7
                    tx.AddContent("ItemNumber")
                    cel.VerticalAlignment = lo.VerticalAlignment.Middle

                    cel = xrow.AddCell()
                    cel.WidthPercentage = 22
                    cel.BackColor = sd.Color.FromArgb(250, 250, 250)
                    tx = cel.AddText()
                    tx.Style = style7
                    tx.AddContent("Description")
                    cel.VerticalAlignment = lo.VerticalAlignment.Middle

                    cel = xrow.AddCell()
                    cel.WidthPercentage = 5
                    cel.BackColor = sd.Color.FromArgb(250, 250, 250)
                    tx = cel.AddText()
                    tx.Style = style7
                    tx.AddContent("Qty")
                    cel.VerticalAlignment = lo.VerticalAlignment.Middle

                    cel = xrow.AddCell()
                    cel.WidthPercentage = 8
                    cel.BackColor = sd.Color.FromArgb(250, 250, 250)
                    tx = cel.AddText()
                    tx.Style = style7
                    tx.AddContent("Unit Price")
                    cel.VerticalAlignment = lo.VerticalAlignment.Middle

                    cel = xrow.AddCell()
                    cel.WidthPercentage = 7
                    cel.BackColor = sd.Color.FromArgb(250, 250, 250)
                    tx = cel.AddText()
                    tx.Style = style7
                    tx.AddContent("Unit Qty")
                    cel.VerticalAlignment = lo.VerticalAlignment.Middle

                    cel = xrow.AddCell()
                    cel.WidthPercentage = 10
                    cel.BackColor = sd.Color.FromArgb(250, 250, 250)
                    tx = cel.AddText()
                    tx.Style = style7
                    tx.AddContent("Unit Description")
                    cel.VerticalAlignment = lo.VerticalAlignment.Middle

                    cel = xrow.AddCell()
                    cel.WidthPercentage = 8
                    cel.BackColor = sd.Color.FromArgb(250, 250, 250)
                    tx = cel.AddText()
                    tx.Style = style7
                    tx.AddContent("Line Total")
                    cel.VerticalAlignment = lo.VerticalAlignment.Middle
                    newtable = False
                End If
                ' Data row for preview row idx, with numeric columns centred or right-aligned.
                xrow = table.AddRow()
                cel = xrow.AddCell()
                cel.WidthPercentage = 9
                cel.BackColor = sd.Color.White
                tx = cel.AddText()
                tx.Style = style7
                tx.Alignment = rn.Layout.TextAlignment.Left
                tx.AddContent(dtPreview.Rows(idx)("PurchaseOrder"))
                If isContractNoUsed Then
                    cel = xrow.AddCell()
                    cel.WidthPercentage = 8
                    cel.BackColor = sd.Color.White
                    tx = cel.AddText()
                    tx.Style = style7
                    tx.Alignment = rn.Layout.TextAlignment.Left
                    tx.AddContent(dtPreview.Rows(idx)("ContractNo"))
                End If
                cel = xrow.AddCell()
                cel.WidthPercentage = 10
                cel.BackColor = sd.Color.White
                tx = cel.AddText()
                tx.Style = style7
                tx.Alignment = rn.Layout.TextAlignment.Left
                tx.AddContent(dtPreview.Rows(idx)("ItemNumber"))

                cel = xrow.AddCell()
                cel.WidthPercentage = 22
                cel.BackColor = sd.Color.White
                tx = cel.AddText()
                tx.Style = style7
                tx.Alignment = rn.Layout.TextAlignment.Left
                tx.AddContent(dtPreview.Rows(idx)("Description"))

                cel = xrow.AddCell()
                cel.WidthPercentage = 5
                cel.BackColor = sd.Color.White
                tx = cel.AddText()
                tx.Style = style7
                tx.AddContent(dtPreview.Rows(idx)("OrderQty").ToString)
                tx.Alignment = rn.Layout.TextAlignment.Center

                cel = xrow.AddCell()
                cel.WidthPercentage = 8
                cel.BackColor = sd.Color.White
                tx = cel.AddText()
                tx.Style = style7
                ' UnitPrice is converted to Decimal and shown with two decimals and group
                ' separators, for example 1234.5 becomes "1,234.50" in a culture that groups with
                ' commas.
                tx.AddContent(CDec(dtPreview.Rows(idx)("UnitPrice")).ToString("N2"))
                tx.Alignment = rn.Layout.TextAlignment.Right

                cel = xrow.AddCell()
                cel.WidthPercentage = 7
                cel.BackColor = sd.Color.White
                tx = cel.AddText()
                tx.Style = style7
                tx.AddContent(dtPreview.Rows(idx)("UnitQty").ToString)
                tx.Alignment = rn.Layout.TextAlignment.Center

                cel = xrow.AddCell()
                cel.WidthPercentage = 10
                cel.BackColor = sd.Color.White
                tx = cel.AddText()
                tx.Style = style7
                tx.AddContent(dtPreview.Rows(idx)("UnitDescription"))
                tx.Alignment = rn.Layout.TextAlignment.Center

                cel = xrow.AddCell()
                cel.WidthPercentage = 8
                cel.BackColor = sd.Color.White
                tx = cel.AddText()
                tx.Style = style7
                ' The line total is UnitPrice times OrderQty, for example 12.50 × 4 gives "50.00".
                ' It is computed per row and is not added up here. The printed net total comes
                ' from semail.GrandTotal.
                tx.AddContent(CDec(dtPreview.Rows(idx)("UnitPrice") * dtPreview.Rows(idx)("OrderQty")).ToString("N2"))
                tx.Alignment = rn.Layout.TextAlignment.Right
                ' The layout is dropped and the width reset before each Measure so that the
                ' measured height includes the row just added.
                table.DropLayout()
                table.Width = 570
                table.Measure(page.Graphics)
                ' The table must end at least 70 units above 700, so its bottom may reach at most
                ' 630. The first table, starting at 337.5, therefore has up to 292.5 units of
                ' height, and later ones, starting at 45, have up to 585.
                If table.Top + table.Height + 70 > top Then
                    ' Decrementing idx makes the For loop revisit the same preview row. The row
                    ' removed just below is then rebuilt in the new table on the next page.
                    idx = idx - 1
                    table.Rows.Remove(table.Rows.Size - 1)
                    table.DropLayout()
                    table.Width = 570
                    table.Measure(page.Graphics)
                    ' The trimmed table is measured again so it is drawn at its reduced height on
                    ' the current page, before the new page becomes the drawing target.
                    table.Draw(page.Graphics)
                    page = document.Pages.AddPage
                    newtable = True
                End If
            Next idx

            ' The final table is drawn after the loop because inside the loop tables are drawn
            ' only when a page overflows.
            table.Draw(page.Graphics)
            ' Footer lines sit relative to the last table's bottom plus 5: tax and shipping plus
            ' the net total at toppos, then notes at +10, the two settings texts at +20 and +30,
            ' and the print date at +40.
            Dim toppos As Integer = table.Top + table.Height + 5
            page.Graphics.Font = New sd.Font("Arial", 7)
            page.Graphics.Brush = New sd.SolidBrush(sd.Color.Black)
            page.Graphics.DrawString(25, toppos + 40, "Date Printed: " + Now.ToShortDateString)
            ' The net total is right-side text, 130 units from the page edge, using the currency
            ' symbol of the selected account.
            page.Graphics.DrawString(page.Width - 130, toppos, "Net Total   " + dtIndex.Rows(i)("CurrencySymbol") + " " + semail.GrandTotal.ToString("N2"))

            page.Graphics.Font = New sd.Font("Arial", 7)
            ' At most three tax rows are printed, at x 25, 125 and 200. The first is prefixed with
            ' the ship method, and rows past the third are ignored. "####.00" always shows two
            ' decimals, for example 5 becomes "5.00".
            For a = 0 To dtAddCodes.Rows.Count - 1
                If a = 0 Then
                    page.Graphics.DrawString(25, toppos, semail.ShipMethod + ";   Tax Applies: " + dtAddCodes.Rows(a)("TaxCode") + " " + Format(dtAddCodes.Rows(a)("TaxRate"), "####.00") + "%  ")
                ElseIf a = 1 Then
                    page.Graphics.DrawString(125, toppos, dtAddCodes.Rows(a)("TaxCode") + " " + Format(dtAddCodes.Rows(a)("TaxRate"), "####.00") + "%  ")
                ElseIf a = 2 Then
                    page.Graphics.DrawString(200, toppos, dtAddCodes.Rows(a)("TaxCode") + " " + Format(dtAddCodes.Rows(a)("TaxRate"), "####.00") + "%  ")
                End If
            Next a
            page.Graphics.DrawString(25, toppos + 10, txtNotes.Text)
            page.Graphics.DrawString(25, toppos + 20, My.Settings.PurchaseOrderText)
            page.Graphics.DrawString(25, toppos + 30, My.Settings.PurchaseOrderText2)
            idx = 0
            ' The page count is read after all table pages have been added, so every footer shows
            ' the final total, for example "Page 2 of 3".
            pageCount = document.Pages.Content.Size
            While idx < pageCount
                page = document.Pages.Content(idx)
                ' One third of the page width is used as the anchor for the tax number. Its
                ' assignment to an Integer rounds the value.
                Dim pos2page As Integer = page.Width / 3
                ' idx is incremented before drawing, so the loop's 0-based page index becomes the
                ' 1-based number printed in the footer.
                idx += 1
                page.Graphics.Font = New sd.Font("Arial", 7)
                page.Graphics.Brush = New sd.SolidBrush(sd.Color.Black)
                ' The registration and tax numbers are added only when their settings are
                ' non-empty. The account ID is always printed.
                If My.Settings.RegNo > "" Then
                    page.Graphics.DrawString(50, page.Height - 20, dtIndex.Rows(i)("AccountID").ToString + "   Reg No: " + My.Settings.RegNo)
                Else
                    page.Graphics.DrawString(50, page.Height - 20, dtIndex.Rows(i)("AccountID").ToString)
                End If
                If My.Settings.VatNo > "" Then
                    page.Graphics.DrawString(pos2page + 100, page.Height - 20, "Tax No:  " + My.Settings.VatNo)
                End If
                page.Graphics.DrawString(page.Width - 80, page.Height - 20, "Page " + idx.ToString + " of " + pageCount.ToString)
                page.Graphics.Flush()
            End While

            ' FileMode.Create replaces any existing file with the same name in filepath. The full
            ' path is kept in fullPath for use elsewhere in the class.
            fullPath = filepath + "\" + txtFileName + ".pdf"
            lblPDFfilename.Text = txtFileName + ".pdf"
            Dim fstream As New sio.FileStream(fullPath, sio.FileMode.Create, sio.FileAccess.Write)
            ' The inner Finally closes the file even when Generate throws. The exception still
            ' reaches the outer Catch, which reports it and returns False.
            Try
                document.Generate(fstream)
            Finally
                fstream.Close()
            End Try


        Catch ex As Exception
            ' Failures are reported through ErrorMsgWrite with the page title and the exception
            ' message, and the method returns False instead of throwing.
            Dim Msg As String = Title + " , Error  - unable to generate pdf  "
            Call ErrorMsgWrite.WriteMsg(Msg, ex.Message, True)
            Return False
        Finally
            ' Disposes the logo before its source stream, and runs on both the success and failure
            ' paths.
            If logo IsNot Nothing Then logo.Dispose()
            If mstream IsNot Nothing Then mstream.Dispose()
        End Try

        Return True

    End Function
#End Region
End Class
