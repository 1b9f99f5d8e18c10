' Builds a consignment stock status report as a PDF and writes it to disk when the status button
' is clicked. The handler first checks `addressData`. It then draws three stacked boxes at the top
' of the first page: a company heading with an optional logo, the customer name, and the consignee
' address. Next it pours the rows of `dtStatus` into a five-column table that breaks across pages,
' and then stamps every page with a footer. It reads page-level state filled in elsewhere
' (`dtIndex`, `cmbSearchIndex`, `dtcmpAdr`, `cmpSales`, `dtCadr`, `cmbAddressType`, `dtStatus`,
' `filePath`), so those must be loaded before the click.
Imports System.IO
Imports pms_inv.SharedFunctions
Imports System.Data
Imports pms_inv.pmsPrintFunctions
Imports pms_inv.landetor
Imports Siberix
Imports Siberix.PDF
Imports Siberix.Reports
Imports Siberix.Drawing
Imports Siberix.Drawing.Layout
Imports Siberix.Drawing.Layout.Text
Imports System.Drawing.Printing
Imports pms_inv.rem_gen
Partial Public Class inv_consignment_stock_page
    Inherits System.Windows.Controls.Page

#Region " Print and PDF Intialize "
    ''''''''''''''''''''''''''''''''''''''
    ' Print and PDF Intialize
    ''''''''''''''''''''''''''''''''''''''

    Private Sub btnPDFStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'This routine generates the status as a pdf
        If addressData() = False Then
            ' The PDF is built only when `addressData` returns True; otherwise nothing is drawn
            ' and no file is written.
            Exit Sub
        End If
        ' the pdf doc
        Dim doc As SIBERIX.PDF.Document
        Dim pg As SIBERIX.PDF.Page
        Dim row As Table.Row
        Dim f As FileStream
        Dim t As Table.Table
        Dim cell As Table.Cell
        Dim idx As Integer
        Dim cnt As Integer
        Dim text As Siberix.Drawing.Layout.Text.Text
        Dim tblWidth As Integer
        Dim cont As String
        Dim emailSt As String
        Dim faxSt As String
        Dim newPageReq As Boolean
        Dim firstLine As Boolean
        Dim initY As Integer
        Dim lineNo As Integer
        Dim hdrStyle As Style
        Dim boxY As Single
        Dim cadIdx As Integer
        Dim tbl As Data.DataTable
        Dim Bse As Bse
        Dim custNm As String
        Dim reportTmSt As String
        Dim accSt As String
        Dim img As System.Drawing.Image
        Dim myBytes As Byte()
        Dim myStream As MemoryStream
        Dim ctr1 As Integer


        ' Any exception raised while building or saving goes to the Catch at the end, which
        ' reports it through `ErrorMsgWrite` with the page title.
        Try
            ' Both the customer name and the warehouse name come from the `dtIndex` row picked in
            ' `cmbSearchIndex`, so the search selection decides whose report is produced.
            custNm = getAttributes(dtIndex.Rows(cmbSearchIndex.SelectedIndex).Item("ConsignmentCustomer")).Rows(0)("AccountName")
            accSt = SharedFunctions.StripWhiteSpace.stripped(custNm)
            ' The name is whitespace-stripped and capped at 25 characters so the file name stays
            ' short. A longer name keeps only its first 25 characters.
            If accSt.Length > 25 Then
                accSt = accSt.Substring(0, 25)
            End If
            ' The file name takes the form ConsignmentStatus-<name>-<year>-<short month
            ' name>-<day>, with the day not zero-padded. A second run on the same day for the same
            ' customer therefore produces the same name.
            reportTmSt = "ConsignmentStatus-" & accSt & "-" & Now.Year.ToString & "-" & SharedFunctions.glPeriods.returnMonthNameShort(Now.Month).ToString & "-" & Now.Day.ToString
            ' Create a new Document.
            doc = New SIBERIX.PDF.Document()

            ' Set common options.
            doc.Options.Compress = True
            ' Compression and encoding are set once on the document and apply to everything
            ' generated from it.
            doc.Options.Encode = True

            ' Set document information.
            doc.Info.Title = "Consignment Status"
            doc.Info.Author = My.Settings.AccountName
            doc.Info.Creator = "PMS Inventory and Production Systems (www.rendabex-systems.example)"

            ' Define standard styles
            hdrStyle = New Style()
            hdrStyle.Font = New System.Drawing.Font("Times New Roman", 14.0F, System.Drawing.FontStyle.Bold)
            hdrStyle.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

            Dim s10b As New Style()
            s10b.Font = New System.Drawing.Font("Arial", 10.0F, System.Drawing.FontStyle.Regular)
            s10b.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.DarkBlue)

            Dim s8 As New Style()
            s8.Font = New System.Drawing.Font("Arial", 8.0F)
            s8.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

            Dim s7b As New Style()
            s7b.Font = New System.Drawing.Font("Arial", 7.0F, System.Drawing.FontStyle.Bold)
            s7b.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

            t = Nothing
            row = Nothing
            cell = Nothing
            text = Nothing

            ' Add a page.
            pg = doc.Pages.AddPage()
            ' The fill and stroke set here are used by all three rounded boxes on the first page.
            pg.Graphics.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(250, 250, 250))
            pg.Graphics.Pen = New System.Drawing.Pen(System.Drawing.Color.Black)
            ' The heading box runs from y 35 to 175. The customer box starts at 175 and the
            ' address box at 205, so the boxes stack without gaps.
            pg.Graphics.DrawRoundRect(20, 35, 570, 140, 5, 5, PaintMode.StrokeAndFill)

            '  draw the heading box
            text = New SIBERIX.Drawing.Layout.Text.Text
            text.Style = hdrStyle
            ' The account name is written in the 14-point header style. Later content uses `s8`
            ' unless a style is passed explicitly.
            text.AddContent(My.Settings.AccountName & vbCr)

            tbl = New Data.DataTable
            Bse = New Bse
            ' The logo table is copied from whatever `loadLogo` returns. The logo is drawn only
            ' when a row exists and its Logo column is not DBNull.
            tbl = Bse.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy
            If tbl.Rows.Count > 0 Then
                If Not IsDBNull(tbl.Rows(0).Item("Logo")) Then
                    myBytes = DirectCast(tbl.Rows(0).Item("Logo"), Byte())
                    myStream = New MemoryStream(myBytes)
                    ' The stream is rewound to the start before `Image.FromStream` decodes the
                    ' stored bytes.
                    myStream.Position = 0
                    img = System.Drawing.Image.FromStream(myStream)
                    pg.Graphics.DrawImage(img, 75, 400, 40, img.Width, img.Height)

                End If
            End If

            text.Style = s8
            text.AddContent(vbCr)
            ' The company address comes from row `cmpSales` of `dtcmpAdr`, read by column
            ' position.
            text.AddContent(dtcmpAdr.Rows(cmpSales).Item(1))
            text.AddContent(vbCr)
            text.AddContent(dtcmpAdr.Rows(cmpSales).Item(2))
            text.AddContent(vbCr)
            text.AddContent(dtcmpAdr.Rows(cmpSales).Item(3) & "  " & dtcmpAdr.Rows(cmpSales).Item(4))
            text.AddContent(vbCr)
            ' Comparing a value with "" by > is True only for a non-empty string, so blank
            ' optional columns add no line and no line break.
            If dtcmpAdr.Rows(cmpSales).Item(5) > "" Then
                text.AddContent(dtcmpAdr.Rows(cmpSales).Item(5))
                text.AddContent(vbCr)
            End If
            text.AddContent(vbCr)
            If dtcmpAdr.Rows(cmpSales).Item(6) > "" Then
                text.AddContent(dtcmpAdr.Rows(cmpSales).Item(6) & "   " & dtcmpAdr.Rows(cmpSales).Item(8))
                text.AddContent(vbCr)
            End If
            ' When column 7 is empty, only column 9 is printed, without the leading spacing.
            If dtcmpAdr.Rows(cmpSales).Item(7) > "" Then
                text.AddContent(dtcmpAdr.Rows(cmpSales).Item(7) & "     " & dtcmpAdr.Rows(cmpSales).Item(9))
            Else
                text.AddContent(dtcmpAdr.Rows(cmpSales).Item(9))
            End If
            text.AddContent(vbCr)
            text.AddContent(vbCr)

            text.Alignment = 0
            ' The title line uses `s10b` for itself alone; the date line below switches back to
            ' `s8`.
            text.AddContent("Consignment Stock Status  -   Warehouse: " & dtIndex.Rows(cmbSearchIndex.SelectedIndex).Item("PlantName"), s10b)
            text.AddContent(vbCr)
            text.AddContent(vbCr)
            text.AddContent("Date: " & Now.ToShortDateString, s8)

            text.Width = 570
            ' The text must be measured against the page graphics before drawing so that wrapping
            ' within the 570 width is worked out.
            text.Measure(pg.Graphics)
            text.Left = 25
            ' Top 45 puts the text 10 points inside the heading box, which starts at 35.
            text.Top = 45
            text.Draw(pg.Graphics)

            '  add the selected adr
            pg.Graphics.DrawRoundRect(20, 175, 570, 30, 5, 5, PaintMode.StrokeAndFill)
            text = New Siberix.Drawing.Layout.Text.Text
            text.Interval = 2.0!
            text.Style = s8
            text.AddContent("Customer:   " & custNm, s10b)
            text.AddContent(vbCr)

            text.Spacings.Bottom = 20
            text.Alignment = 0
            text.Width = 570
            text.Measure(pg.Graphics)
            text.Left = 25
            ' Top 185 is 10 points below the customer box's top edge at 175.
            text.Top = 185

            text.Draw(pg.Graphics)

            '  add the cnsignee address
            pg.Graphics.DrawRoundRect(20, 205, 570, 100, 5, 5, PaintMode.StrokeAndFill)
            text = New Siberix.Drawing.Layout.Text.Text
            text.Interval = 2.0!
            text.Style = s8
            text.AddContent("", s8)
            text.AddContent(vbCr)
            ' The consignee address row is the one chosen in `cmbAddressType`, used as a row index
            ' into `dtCadr`.
            cadIdx = cmbAddressType.SelectedIndex

            text.AddContent(dtCadr.Rows(cadIdx).Item(1))
            text.AddContent(vbCr)
            text.AddContent(dtCadr.Rows(cadIdx).Item(2))
            text.AddContent(vbCr)
            text.AddContent(dtCadr.Rows(cadIdx).Item(3) & "  " & dtCadr.Rows(cadIdx).Item(4))
            text.AddContent(vbCr)
            text.AddContent(dtCadr.Rows(cadIdx).Item(5))
            text.AddContent(vbCr)
            text.AddContent(vbCr)
            faxSt = ""
            ' By the labels it builds, columns 6, 7, 8 and 9 of the address row hold the
            ' telephone, email, fax and contact values. The fax is printed only on the tel line,
            ' so a fax with no telephone is not shown.
            If dtCadr.Rows(cadIdx).Item(8) > "" Then
                faxSt = "fax:  " & dtCadr.Rows(cadIdx).Item(8)
            End If
            If dtCadr.Rows(cadIdx).Item(6) > "" Then
                text.AddContent("tel: " & dtCadr.Rows(cadIdx).Item(6) & "    " & faxSt)
                text.AddContent(vbCr)
            End If
            cont = ""
            If dtCadr.Rows(cadIdx).Item(9) > "" Then
                cont = "contact: " & dtCadr.Rows(cadIdx).Item(9)
            End If

            emailSt = ""
            If dtCadr.Rows(cadIdx).Item(7) > "" Then
                emailSt = "email: " & dtCadr.Rows(cadIdx).Item(7)
            End If
            ' This line is always added, even when both email and contact are empty, in which case
            ' it holds only the spacer.
            text.AddContent(emailSt & "    " & cont)
            text.AddContent(vbCr)

            text.Spacings.Bottom = 10
            text.Alignment = 0
            ' The address text is kept to 280 wide, about half the 570-wide box.
            text.Width = 280
            text.Measure(pg.Graphics)
            text.Left = 25
            text.Top = 215
            text.Draw(pg.Graphics)

            '  the stock
            newPageReq = True
            ' `boxY` is the lowest y the table may reach on any page, and `newPageReq` marks that
            ' the first table still has to sit below the address box.
            boxY = 700
            firstLine = True

            '  loop through the status rows and create a new page when the table reaches the bottom of the page
            lineNo = 0
            For ctr1 = 0 To dtStatus.Rows.Count - 1
                If firstLine Then
                    '  draw the table for the first group header and add the header t the first page
                    t = New Table.Table
                    t.Borders = New Drawing.Layout.Borders(0.5F, System.Drawing.Color.Black, System.Drawing.Drawing2D.DashStyle.Solid)
                    t.CellPaddings = New Paddings(5)
                    t.CellBorders = New Drawing.Layout.Borders(0.5F, System.Drawing.Color.Black, System.Drawing.Drawing2D.DashStyle.Solid)
                    t.Left = 20
                    If newPageReq = True Then
                        ' 307.5 places the first table just under the address box, which ends at
                        ' 305. Tables on later pages start at 45.
                        t.Top = 307.5
                        newPageReq = False
                    Else
                        t.Top = 45
                    End If

                    ' table header
                    row = t.AddRow
                    '  Item Number column
                    cell = row.AddCell
                    cell.WidthPercentage = 10
                    cell.BackColor = System.Drawing.Color.FromArgb(250, 250, 250)
                    text = cell.AddText
                    text.Style = s8
                    text.AddContent("ItemNumber")
                    cell.VerticalAlignment = 1

                    '  Description column
                    cell = row.AddCell
                    cell.WidthPercentage = 10
                    cell.BackColor = System.Drawing.Color.FromArgb(250, 250, 250)
                    text = cell.AddText
                    text.Style = s8
                    text.AddContent("Description")
                    cell.VerticalAlignment = 1

                    '  location column
                    cell = row.AddCell
                    cell.WidthPercentage = 10
                    cell.BackColor = System.Drawing.Color.FromArgb(250, 250, 250)
                    text = cell.AddText
                    text.Style = s8
                    text.AddContent("Location")
                    cell.VerticalAlignment = 1


                    '  Qty column
                    cell = row.AddCell
                    cell.WidthPercentage = 5
                    cell.BackColor = System.Drawing.Color.FromArgb(250, 250, 250)
                    text = cell.AddText
                    text.Style = s8
                    text.AddContent("Qty")
                    cell.VerticalAlignment = 1

                    '  Lot Ref column
                    cell = row.AddCell
                    cell.WidthPercentage = 10
                    cell.BackColor = System.Drawing.Color.FromArgb(250, 250, 250)
                    text = cell.AddText
                    text.Style = s8
                    text.AddContent("Lot Reference")
                    cell.VerticalAlignment = 1

                    ' Clearing `firstLine` makes the following status rows go into this same table
                    ' until a page break sets the flag again.
                    firstLine = False
                End If

                '  draw each row
                row = t.AddRow

                '  Item Number
                cell = row.AddCell
                cell.WidthPercentage = 10
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = s8
                text.AddContent(dtStatus.Rows(ctr1)("ItemNumber"))
                text.Alignment = 0

                '  Description
                cell = row.AddCell
                cell.WidthPercentage = 10
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = s8
                text.AddContent(dtStatus.Rows(ctr1)("Description"))
                text.Alignment = 0


                '  Location
                cell = row.AddCell
                cell.WidthPercentage = 10
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = s8
                text.AddContent(dtStatus.Rows(ctr1)("Location"))
                text.Alignment = 0

                '  Qty
                cell = row.AddCell
                cell.WidthPercentage = 5
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = s8
                ' Qty is converted with ToString and LotReference with CStr; the other columns are
                ' passed as they are.
                text.AddContent(dtStatus.Rows(ctr1)("Qty").ToString)
                text.Alignment = 1

                '  Lot References
                cell = row.AddCell
                cell.WidthPercentage = 10
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = s8
                text.AddContent(CStr(dtStatus.Rows(ctr1)("LotReference")))
                text.Alignment = 1

                '  draw the row just added and if the bottom of the row is within 60 of the bottom end of page add a new page
                t.DropLayout()
                t.Width = 570
                t.Measure(pg.Graphics)
                ' The row just added would end within 60 points of the 700 limit, and the table
                ' already holds other status rows or starts below the first page's address.
                ' Stepping the counter back makes the loop revisit the same status row, so it starts
                ' the next page under a fresh header instead of being lost.
                If t.Top + t.Height + 60 > boxY AndAlso (t.Rows.Size > 2 OrElse t.Top > 45) Then
                    ctr1 = ctr1 - 1
                    ' The overflowing row is removed before drawing, so the current page shows
                    ' only the rows that fit. The revisited row then goes into the new table.
                    t.Rows.Remove(t.Rows.Size - 1)
                    t.DropLayout()
                    t.Width = 570
                    t.Measure(pg.Graphics)
                    t.Draw(pg.Graphics)
                    pg = doc.Pages.AddPage
                    firstLine = True
                End If

            Next
            ' The last table is drawn here, since the loop draws a table only when it breaks the
            ' page. This relies on at least one status row having created `t`; with none, the
            ' exception goes to the Catch.
            t.Draw(pg.Graphics)
            initY = t.Top + t.Height + 5

            ' next, setup the header/footer records
            pg.Graphics.Font = New System.Drawing.Font("Arial", 7)
            pg.Graphics.Brush = (New System.Drawing.SolidBrush(System.Drawing.Color.Black))
            cnt = 0
            ' Footers are added only after every page exists, so the "Page n of m" total is final.
            ' For example, the second of three pages reads "Page 2 of 3".
            For idx = 0 To doc.Pages.Content.Size - 1
                pg = doc.Pages.Content(idx)
                '  add the header and footer text
                tblWidth = CInt(pg.Width / 3)


                pg.Graphics.Font = New System.Drawing.Font("Arial", 7)
                pg.Graphics.Brush = (New System.Drawing.SolidBrush(System.Drawing.Color.Black))

                If My.Settings.RegNo > "" Then
                    ' The footer is drawn 20 points above each page's bottom edge. It shows the
                    ' `ConsignmentCustomer` value and adds the registration number only when that
                    ' setting is non-empty.
                    pg.Graphics.DrawString(50, pg.Height - 20, dtIndex.Rows(cmbSearchIndex.SelectedIndex).Item("ConsignmentCustomer").ToString & "   Reg No: " & My.Settings.RegNo)
                Else
                    pg.Graphics.DrawString(50, pg.Height - 20, dtIndex.Rows(cmbSearchIndex.SelectedIndex).Item("ConsignmentCustomer").ToString)
                End If
                If My.Settings.VatNo > "" Then
                    pg.Graphics.DrawString(tblWidth + 100, pg.Height - 20, "Tax No:  " & My.Settings.VatNo)
                End If
                pg.Graphics.DrawString(pg.Width - 80, pg.Height - 20, "Page " & (idx + 1).ToString & " of " & doc.Pages.Content.Size.ToString)

                ' Flushing commits this page's footer drawing before the loop moves to the next
                ' page.
                pg.Graphics.Flush()
            Next

            ' `fullPath` is built from `filePath` and the report name. FileMode.Create replaces an
            ' existing file with the same name.
            fullPath = filePath & "\" & reportTmSt & ".pdf"
            ' Save the document.  
            f = New System.IO.FileStream(fullPath, FileMode.Create, FileAccess.Write)
            ' The inner Finally closes the file stream even if `Generate` fails, and the file name
            ' label changes only after generation succeeds.
            Try
                doc.Generate(f)
                lblPDFfilename.Text = reportTmSt & ".pdf"
            Finally
                f.Close()
            End Try
        Catch ex As Exception
            ' The error title is built from the page title, so the message shows which page
            ' failed.
            Dim Title As String = Me.Title + " , Error  - unable to generate pdf  "
            ErrorMsgWrite.WriteMsg(Title, ex.Message, True)
        End Try
    End Sub

#End Region


End Class
