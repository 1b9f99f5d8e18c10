' Builds a consignment receipt as a PDF file and reports whether it was written. The single method
' reads page state: the selected customer and address rows, the company address table, the status
' rows of items used, the order ID and the reference text. It stacks three rounded header boxes on
' the first page: company details with logo, the customer name, and the delivery address. It then
' lays out a table of used items that spills onto new pages as it fills. Footers with page numbers
' are stamped on every page, and the document is written to `filePath`. Any exception is logged
' and turns into a False result.
Imports System.IO
Imports System.Drawing
Imports pmsLogin
Imports SharedFunctions
Imports pmsPrintFunctions
Imports Neodynamic.WinControls.BarcodeProfessional

Imports Siberix.Utils
Imports Siberix.PDF
Imports Siberix.Drawing
Imports Siberix.Drawing.Layout
Imports Siberix.Drawing.Layout.Text
Imports Siberix.Drawing.Layout.Table
Imports System.Drawing.Color
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging


Partial Public Class inv_consignment_stock_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Returns True only when the whole build and file write finish without an exception. `ms` and
    ''' `myImage` are declared outside the Try so the Finally block can dispose them on both the
    ''' success and failure paths.
    ''' </summary>
    Private Function SaveAsPDF() As Boolean
        Dim ms As IO.MemoryStream = Nothing
        Dim myImage As System.Drawing.Image = Nothing

        Try

            ' Requires a selected row in `cmbSearchIndex` and at least one row back from
            ' `getAttributes`; otherwise this line throws and the Catch returns False.
            Dim strCompanyName As String = getAttributes(dtIndex.Rows(cmbSearchIndex.SelectedIndex).Item("ConsignmentCustomer")).Rows(0).Item("AccountName")
            ' The account name has its white space stripped and is made safe for a file name.
            ' Anything past 25 characters is cut, so a 30-character name keeps only its first 25.
            Dim strCustomer As String = SharedFunctions.safeFileName.clean(SharedFunctions.StripWhiteSpace.stripped(strCompanyName))
            If strCustomer.Length > 25 Then
                strCustomer = strCustomer.Substring(0, 25)
            End If

            ' Gives a name such as ConsignmentReceipt-<customer>-<SalesOrderID>; the ".pdf"
            ' extension is added only when the path is built at the end.
            Dim filename As String = "ConsignmentReceipt-" & strCustomer & "-" & SalesOrderID

            '***************************************
            '
            '  create the document

            '***************************************
            Dim document As New Siberix.PDF.Document()


            '==================================================
            ' go add some stuff...
            '==================================================
            '
            ' set up some basic document details first
            '

            document.Options.Compress = True
            ' Compression and encoding are set on the document before any content is added.
            document.Options.Encode = True

            document.Info.Title = "Consignment Usage Note"
            document.Info.Author = My.Settings.AccountName
            document.Info.Creator = "PMS Inventory and Production Systems (www.rendabex-systems.com)"
            '
            ' set up the base page style
            '
            Dim lgestyle As New Style()
            ' Four styles are set up here: a 14pt bold style for the account name, a 10pt dark
            ' blue style for headings, and 8pt and 7pt styles for body text.
            lgestyle.Font = New Font("Times New Roman", 14, FontStyle.Bold)
            lgestyle.Brush = New SolidBrush(Color.Black)

            Dim vatstyle As New Style()
            vatstyle.Font = New Font("Arial", 10, FontStyle.Regular)
            vatstyle.Brush = New SolidBrush(Color.DarkBlue)

            Dim style As New Style()
            style.Font = New Font("Arial", 8)
            style.Brush = New SolidBrush(Color.Black)

            Dim style2 As New Style()
            style2.Font = New Font("Arial", 7, FontStyle.Bold)
            style2.Brush = New SolidBrush(Color.Black)

            ' tables
            Dim ltable As Table = Nothing
            Dim lrow As Siberix.Drawing.Layout.Table.Row = Nothing
            Dim lcell As Siberix.Drawing.Layout.Table.Cell = Nothing

            ' text
            Dim ltext As Text = Nothing

            ' Pages are held as `Siberix.PDF.Page` but drawn through the `Arena` cast, so every
            ' drawing call depends on the page also being an `Arena`.
            Dim larena As Siberix.PDF.Page

            ' add the first page
            larena = document.Pages.AddPage()
            ' The fill and pen set here serve all three header boxes. Their vertical bands chain
            ' together: 35+140=175, 175+30=205, 205+100=305. The item table then starts at 307.5,
            ' just below the last box.
            DirectCast(larena, Arena).Graphics.Brush = New SolidBrush(Color.FromArgb(250, 250, 250))
            DirectCast(larena, Arena).Graphics.Pen = New Pen(Color.Black)
            DirectCast(larena, Arena).Graphics.DrawRoundRect(20, 35, 570, 140, 5, 5)

            ltext = New Text()

            ltext.Style = lgestyle
            ' The same `Text` object collects the whole header block and is drawn once, further
            ' down, after it has been measured.
            ltext.AddContent(My.Settings.AccountName & vbCr)


            Dim dtLogo As New DataTable
            Dim bseLoad As New Bse

            ' The logo row is copied out of the returned table. With no row, or a DBNull logo, the
            ' header is simply drawn without an image.
            dtLogo = bseLoad.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy

            If dtLogo.Rows.Count > 0 Then

                If Not IsDBNull(dtLogo.Rows(0).Item("Logo")) Then
                    Dim bytes() As Byte = dtLogo.Rows(0).Item("Logo")
                    ms = New IO.MemoryStream(bytes)

                    ' The stream is rewound before decoding so the bitmap is read from the first
                    ' byte.
                    ms.Position = 0

                    myImage = Drawing.Bitmap.FromStream(ms)

                    ' The logo is drawn straight onto the page graphics, so its position is
                    ' independent of the text flow around it.
                    DirectCast(larena, Arena).Graphics.DrawImage(myImage, 75, 385, 40, myImage.Width, myImage.Height)

                End If
            End If

            ' The style switches to 8pt after the account name, so every address line that follows
            ' uses the smaller font.
            ltext.Style = style


            ltext.AddContent(vbCr)
            ' Company address fields are read by column position from row `cmpSales`. Columns 5
            ' and 6 are optional. Column 6 is paired with column 8. Column 7 is paired with column
            ' 9, and when 7 is empty, column 9 is printed on its own.
            ltext.AddContent(dtcmpAdr.Rows(cmpSales).Item(1))
            ltext.AddContent(vbCr)
            ltext.AddContent(dtcmpAdr.Rows(cmpSales).Item(2))
            ltext.AddContent(vbCr)
            ltext.AddContent(dtcmpAdr.Rows(cmpSales).Item(3) & "  " & dtcmpAdr.Rows(cmpSales).Item(4))
            ltext.AddContent(vbCr)
            ' `> ""` is a string comparison that holds only for a non-empty value.
            If dtcmpAdr.Rows(cmpSales).Item(5) > "" Then
                ltext.AddContent(dtcmpAdr.Rows(cmpSales).Item(5))
                ltext.AddContent(vbCr)
            End If
            ltext.AddContent(vbCr)
            If dtcmpAdr.Rows(cmpSales).Item(6) > "" Then
                ltext.AddContent(dtcmpAdr.Rows(cmpSales).Item(6) & "   " & dtcmpAdr.Rows(cmpSales).Item(8))
                ltext.AddContent(vbCr)
            End If
            If dtcmpAdr.Rows(cmpSales).Item(7) > "" Then
                ltext.AddContent(dtcmpAdr.Rows(cmpSales).Item(7) & "     " & dtcmpAdr.Rows(cmpSales).Item(9))

            Else
                ltext.AddContent(dtcmpAdr.Rows(cmpSales).Item(9))

            End If
            ltext.AddContent(vbCr)
            ltext.AddContent(vbCr)

            ltext.Alignment = TextAlignment.Left
            ' Passing `vatstyle` here overrides the block's base style for this piece only; the
            ' date line returns to the 8pt style.
            ltext.AddContent("Consignment Receipt " & SalesOrderID & "    Customer Ref." & txtReference.Text, vatstyle)
            ltext.AddContent(vbCr)
            ltext.AddContent(vbCr)
            ltext.AddContent("Date: " & Now().ToShortDateString, style)

            ' Width must be set before `Measure` so that line wrapping is worked out against 570
            ' points. `Left` and `Top` then place the measured block inside the first box, 10
            ' points below its top edge.
            ltext.Width = 570
            ltext.Measure(DirectCast(larena, Arena).Graphics)
            ltext.Left = 25
            ltext.Top = 45
            ltext.Draw(DirectCast(larena, Arena).Graphics)


            DirectCast(larena, Arena).Graphics.DrawRoundRect(20, 175, 570, 30, 5, 5)


            ' A fresh `Text` is needed for each box, because the previous one has already been
            ' drawn.
            ltext = New Text()
            ltext.Interval = 2
            ltext.Style = style
            ltext.AddContent("Customer:   " & strCompanyName, vatstyle)
            ltext.AddContent(vbCr)


            ltext.Spacings.Bottom = 20
            ltext.Alignment = TextAlignment.Left

            ltext.Width = 570
            ltext.Measure(DirectCast(larena, Arena).Graphics)
            ltext.Left = 25
            ' Top 185 sits inside the customer box, which runs from 175 to 205.
            ltext.Top = 185
            ltext.Draw(DirectCast(larena, Arena).Graphics)

            DirectCast(larena, Arena).Graphics.DrawRoundRect(20, 205, 570, 100, 5, 5)

            ltext = New Text()
            ltext.Interval = 2
            ltext.Style = style
            ltext.AddContent("", style)

            ltext.AddContent(vbCr)
            ' The selected address type picks the row of `dtCadr`; a selection of -1 would throw
            ' and end in the Catch.
            Dim indx As Integer = cmbAddressType.SelectedIndex

            ltext.AddContent(dtCadr.Rows(indx).Item(1))
            ltext.AddContent(vbCr)
            ltext.AddContent(dtCadr.Rows(indx).Item(2))
            ltext.AddContent(vbCr)
            ltext.AddContent(dtCadr.Rows(indx).Item(3) & "  " & dtCadr.Rows(indx).Item(4))
            ltext.AddContent(vbCr)
            ltext.AddContent(dtCadr.Rows(indx).Item(5))
            ltext.AddContent(vbCr)
            ltext.AddContent(vbCr)

            ' The fax number is shown only as part of the telephone line. If column 6 is empty the
            ' fax is dropped too. For example, tel "123" with no fax prints "tel: 123" followed by
            ' four spaces.
            Dim fax As String = ""
            If dtCadr.Rows(indx).Item(8) > "" Then
                fax = "fax:  " & dtCadr.Rows(indx).Item(8)
            End If

            If dtCadr.Rows(indx).Item(6) > "" Then
                ltext.AddContent("tel: " & dtCadr.Rows(indx).Item(6) & "    " & fax)
                ltext.AddContent(vbCr)
            End If


            Dim per As String = ""
            If dtCadr.Rows(indx).Item(9) > "" Then
                per = "contact: " & dtCadr.Rows(indx).Item(9)
            End If
            Dim mail As String = ""
            If dtCadr.Rows(indx).Item(7) > "" Then
                mail = "email: " & dtCadr.Rows(indx).Item(7)
            End If

            ' This line is always added, even when both parts are empty, in which case it holds
            ' only the spacer.
            ltext.AddContent(mail & "    " & per)
            ltext.AddContent(vbCr)

            ltext.Spacings.Bottom = 10
            ltext.Alignment = TextAlignment.Left

            ' The address block is limited to the left 280 points of the 570-point box.
            ltext.Width = 280
            ltext.Measure(DirectCast(larena, Arena).Graphics)
            ltext.Left = 25
            ltext.Top = 215
            ltext.Draw(DirectCast(larena, Arena).Graphics)


            ' Shared loop state: `first` marks the one table that starts under the address box,
            ' `ypos` is the bottom limit tested when rows are added, and `newpage` makes the next
            ' kept row begin a new table with a heading row.
            Dim first As Boolean = True
            Dim ypos As Single = 700
            Dim newpage As Boolean = True
            Dim i As Integer = 0
            Dim event_type As String = ""

            For i = 0 To dtStatus.Rows.Count - 1

                ' Only rows whose Used value is above zero appear on the receipt; zero or negative
                ' usage is skipped.
                If Not dtStatus.Rows(i)("Used") > 0 Then
                    Continue For
                End If

                If newpage Then
                    ltable = New Table()
                    ltable.Borders = New Borders(0.5, Black)
                    ltable.CellPaddings = New Paddings(5)
                    ltable.CellBorders = New Borders(0.5, Black)


                    ' The first table starts at 307.5, just under the address box. Tables on later
                    ' pages start at 45, near the top of the page.
                    ltable.Left = 20
                    If first Then
                        ltable.Top = 307.5
                        first = False

                    Else
                        ltable.Top = 45


                    End If
                    '
                    ' table heading
                    '

                    lrow = ltable.AddRow()
                    ' The heading cells use the same width percentages as the data cells below
                    ' (10, 10, 10, 20, 5), so the columns line up.
                    lcell = lrow.AddCell()

                    lcell.WidthPercentage = 10
                    lcell.BackColor = FromArgb(250, 250, 250)
                    ltext = lcell.AddText()
                    ltext.Style = style
                    ltext.AddContent("Order Ref")
                    lcell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle

                    lcell = lrow.AddCell()
                    lcell.WidthPercentage = 10
                    lcell.BackColor = FromArgb(250, 250, 250)
                    ltext = lcell.AddText()
                    ltext.Style = style
                    ltext.AddContent("Contract No")
                    lcell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle

                    lcell = lrow.AddCell()
                    lcell.WidthPercentage = 10
                    lcell.BackColor = FromArgb(250, 250, 250)
                    ltext = lcell.AddText()
                    ltext.Style = style
                    ltext.AddContent("ItemNumber")
                    lcell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle

                    lcell = lrow.AddCell()
                    lcell.WidthPercentage = 20
                    lcell.BackColor = FromArgb(250, 250, 250)
                    ltext = lcell.AddText()
                    ltext.Style = style
                    ltext.AddContent("Description")
                    lcell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle

                    lcell = lrow.AddCell()
                    lcell.WidthPercentage = 5
                    lcell.BackColor = FromArgb(250, 250, 250)
                    ltext = lcell.AddText()
                    ltext.Style = style
                    ltext.AddContent("Usage")
                    lcell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle

                    newpage = False

                End If

                ' Each kept status row becomes one table row, with the usage value centred in the
                ' last column.
                lrow = ltable.AddRow()
                lcell = lrow.AddCell()

                lcell.WidthPercentage = 10
                lcell.BackColor = White

                ltext = lcell.AddText()
                ltext.Style = style
                ltext.AddContent(dtStatus.Rows(i)("WorkOrderID"))
                ltext.Alignment = TextAlignment.Left



                lcell = lrow.AddCell()
                lcell.WidthPercentage = 10
                lcell.BackColor = White

                ltext = lcell.AddText()
                ltext.Style = style
                ltext.AddContent(dtStatus.Rows(i)("ContractNo"))
                ltext.Alignment = TextAlignment.Left

                lcell = lrow.AddCell()
                lcell.WidthPercentage = 10
                lcell.BackColor = White

                ltext = lcell.AddText()
                ltext.Style = style
                ltext.AddContent(dtStatus.Rows(i)("ItemNumber"))
                ltext.Alignment = TextAlignment.Left

                lcell = lrow.AddCell()
                lcell.WidthPercentage = 20
                lcell.BackColor = White

                ltext = lcell.AddText()
                ltext.Style = style
                ltext.AddContent(dtStatus.Rows(i)("Description"))
                ltext.Alignment = TextAlignment.Left

                lcell = lrow.AddCell()
                lcell.WidthPercentage = 5
                lcell.BackColor = White

                ltext = lcell.AddText()
                ltext.Style = style
                ltext.AddContent(dtStatus.Rows(i)("Used").ToString)
                ltext.Alignment = TextAlignment.Center

                ' The earlier layout is dropped so that `Measure` works out a height that includes
                ' the row just added.
                ltable.DropLayout()

                ltable.Width = 570
                ltable.Measure(DirectCast(larena, Arena).Graphics)

                ' If this row pushes the table bottom past 640 (700 less the 60 margin) and the
                ' table already holds other data rows or starts below the first page's address,
                ' it is taken back out, the table is drawn with the rows that fit, and a new page
                ' is started. Lowering i makes Next revisit the same row, so it becomes the first
                ' data row of the new page's table.
                If ltable.Top + ltable.Height + 60 > ypos AndAlso (ltable.Rows.Size > 2 OrElse ltable.Top > 45) Then
                    'new page
                    i = i - 1
                    ' The overflowing row is removed and the table is laid out again before
                    ' drawing, so only rows that fit are printed on this page.
                    ltable.Rows.Remove((ltable.Rows.Size - 1))
                    ltable.DropLayout()
                    ltable.Width = 570
                    ltable.Measure(DirectCast(larena, Arena).Graphics)
                    ltable.Draw(DirectCast(larena, Arena).Graphics)

                    ' After the new page is added, `larena` points to it, and the next pass builds
                    ' the new table's heading before re-adding the held-back row.
                    larena = document.Pages.AddPage()
                    newpage = True

                End If

            Next

            ' Draws the table still in progress on the last page. If no status row has Used above
            ' zero, `ltable` is still Nothing, so this call throws and the Catch returns False.
            ltable.Draw(DirectCast(larena, Arena).Graphics)
            Dim Yoffset As Integer = CType(ltable.Top + ltable.Height + 5, Integer)

            '
            ' add a page footer on each page and draw the
            ' arena content

            DirectCast(larena, Arena).Graphics.Font = New Font("Arial", 7)

            DirectCast(larena, Arena).Graphics.Brush = New SolidBrush(Color.Black)

            i = 0
            ' The page count is taken only after every page exists, so each footer can show "Page
            ' i of n" with the final n.
            Dim pageCount As Integer = document.Pages.Content.Size

            While i < pageCount

                larena = document.Pages.Content(i)

                ' A third of the page width, used to place the tax number: on a page 600 points
                ' wide it lands at 300.
                Dim pspace As Integer = CType(larena.Width / 3, Integer)

                ' `i` is raised before the footer is drawn, so the first page reads "Page 1 of n"
                ' while `Content(0)` is already fetched.
                i += 1

                larena.Graphics.Font = New Font("Arial", 7)

                larena.Graphics.Brush = New SolidBrush(Color.Black)
                If My.Settings.RegNo > "" Then
                    ' The footer shows the raw ConsignmentCustomer value, not the account name
                    ' looked up for the header. The registration number is added only when one is
                    ' set.
                    larena.Graphics.DrawString(50, larena.Height - 20, dtIndex.Rows(cmbSearchIndex.SelectedIndex).Item("ConsignmentCustomer").ToString & "   Reg No: " & My.Settings.RegNo)

                Else
                    larena.Graphics.DrawString(50, larena.Height - 20, dtIndex.Rows(cmbSearchIndex.SelectedIndex).Item("ConsignmentCustomer").ToString)

                End If

                If My.Settings.VatNo > "" Then
                    larena.Graphics.DrawString(pspace + 100, larena.Height - 20, "Tax No:  " & My.Settings.VatNo)
                End If

                ' The page number sits 80 points in from the right edge and 20 up from the bottom,
                ' on the same line as the other footer text.
                larena.Graphics.DrawString(larena.Width - 80, larena.Height - 20, "Page " & i.ToString & " of " & pageCount.ToString)

                ' Each page's footer is flushed before moving on to the next page.
                larena.Graphics.Flush()

            End While

            ' and save out as a pdf file
            fullPath = filePath & "\" & filename & ".pdf"

            ' `FileMode.Create` replaces any existing file of the same name. The stream is closed
            ' in the Finally block even if `Generate` throws, and the label is updated only after
            ' a successful write.
            Dim stream As New FileStream(fullPath, FileMode.Create, FileAccess.Write)
            Try
                document.Generate(DirectCast(stream, Stream))
                lblPDFfilename.Text = filename & ".pdf"
            Finally
                stream.Close()
            End Try


        Catch ex As Exception

            Dim msg As String

            ' Every failure, from a missing selection to a file error, is logged under the page
            ' title before False is returned.
            msg = Title & " , Error  - unable to generate pdf  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

            Return False

        Finally
            ' Runs after the Catch as well, so the logo image and its stream are released whether
            ' or not the PDF was written.
            If myImage IsNot Nothing Then myImage.Dispose()
            If ms IsNot Nothing Then ms.Dispose()
        End Try
        ' Reached only when the Try block finished without an exception.
        Return True
    End Function

End Class
