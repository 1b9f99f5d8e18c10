' Builds a purchase order PDF for the supplier picked in cmbAccountIDs and saves it under
' filepath, returning True on success and False on failure. The single method draws a header, an
' optional logo and address boxes onto the first page from the shared semail tables. It then lays
' the dtPreview lines into a table that continues onto new pages, and adds totals, tax codes and
' notes under the last table. Only after every page exists does it stamp footers and "Page n of
' total" on each page, then writes the document to disk. It reads several fields of the page class
' (dtIndex, dtPreview, dtAddCodes, semail, txtNotes) and sets fullPath and lblPDFfilename.
Imports System.Drawing
Imports System.IO

Imports Siberix.Drawing
Imports Siberix.Drawing.Layout
Imports Siberix.Drawing.Layout.Text
Imports Siberix.Drawing.Layout.Table
Imports Siberix.PDF

Partial Public Class pur_backorders_print_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Returns False when no supplier is selected or when any step throws. Returns True once the
    ''' file has been written. Positions are in page units measured from the top-left corner, as the
    ''' footer drawn at Height - 20 shows.
    ''' </summary>
    Private Function SaveAsPDF() As Boolean
        Const ForReading = 1, ForWriting = 2, ForAppending = 8
        Dim i, k, m, iInvPointer, iRecPointer, iCntr, iDelay As Integer
        Dim strMsg, strPONum, strAccountSName As String

        Dim invPage As Siberix.PDF.Page
        Dim arena As Arena
        Dim blnPresent, blnFound, blnContracts, blnPrint As Boolean
        Dim Metric As Single
        Dim Inv, Pack As Siberix.Drawing.Layout.Table.Table
        Dim row As Siberix.Drawing.Layout.Table.Row
        Dim cell As Siberix.Drawing.Layout.Table.Cell
        Dim txt As Siberix.Drawing.Layout.Text.Text, tstyle, style2, style3, style4, tstyle4 As Style
        Dim Path, strPDFReference As String
        Dim iDelAddress As Integer
        Dim drTmp, dtTmp, dtCompLogo As DataTable
        Dim Bs As Bse
        Dim strOrderReference As String
        Dim startPoint As Integer
        Dim blnFirst As Boolean
        Dim count, slpp As Integer
        Dim Width, Height As Single
        Dim j As Integer
        Dim xPos As Integer
        Const imgHite As Single = 10
        Dim fileStream As FileStream
        Try

            '#5 PDF name
            j = cmbAccountIDs.SelectedIndex
            ' With nothing selected, Exit Function leaves the Boolean result at its default of
            ' False, and no file is created.
            If j < 0 Then
                Exit Function
            End If
            ' Row j of dtIndex is the chosen supplier. The same row later supplies the supplier
            ' name, currency symbol and AccountID in the footer.
            strAccountSName = SharedFunctions.StripWhiteSpace.stripped(dtIndex.Rows(j).Item("AccountName"))
            strAccountSName = SharedFunctions.safeFileName.clean(strAccountSName)
            ' Long names are cut to their first 30 characters, so a 45-character name keeps
            ' characters 0 to 29 only.
            If strAccountSName.Length > 30 Then
                strAccountSName = strAccountSName.Substring(0, 30)
            End If
            ' For example, supplier "ABC Supplies" with order 1234 gives "PurchaseOrder-ABC
            ' Supplies-1234". The order number comes from the first preview row only.
            strPDFReference = "PurchaseOrder-" + strAccountSName + "-" + dtPreview.Rows(0).Item("PurchaseOrder")   '  gives us a unique pdf filename
            Dim doc As New Siberix.PDF.Document
            doc.Options.Compress = True
            doc.Options.Encode = True
            doc.Info.Title = "Purchase Order"
            doc.Info.Author = My.Settings.AccountName
            doc.Info.Creator = "PMS Inventory and Production Systems (www.inventory-vendor.example)"
            ' Of these styles, style3 is the one applied to the address blocks, the sales block
            ' and every table cell. style4 sets the supplier line.
            tstyle = New Style   ' company name
            tstyle.Font = New Font("Times New Roman", 18, FontStyle.Bold)
            tstyle.Brush = New SolidBrush(Color.DarkBlue)

            style4 = New Style   ' contact name, po ref num, and delivery address
            style4.Font = New Font("Arial", 10, FontStyle.Regular)
            style4.Brush = New SolidBrush(Color.DarkBlue)

            style2 = New Style   ' invoice addresses
            style2.Font = New Font("Arial", 9, FontStyle.Regular)
            style2.Brush = New SolidBrush(Color.DarkBlue)

            style3 = New Style  ' Notes  within brackets '
            style3.Font = New Font("Arial", 7)
            style3.Brush = New SolidBrush(Color.Black)

            tstyle4 = New Style  ' Notes  within brackets '
            tstyle4.Font = New Font("Arial", 8)
            tstyle4.Brush = New SolidBrush(Color.DarkGreen)

            Dim style5 As Style  '  table heading note
            style5 = New Style
            style5.Font = New Font("Arial", 7, FontStyle.Bold)
            style5.Brush = New SolidBrush(Color.Black)

            Pack = Nothing
            row = Nothing
            cell = Nothing
            txt = Nothing

            'Add page   ---------------------------------------------------------start of first page----------
            invPage = doc.Pages.AddPage

            ' The company name, the title and the order reference form a fixed header at y 40, 75
            ' and 95 on the first page only.
            invPage.Graphics.Font = New Font("Times New Roman", 16, FontStyle.Bold)
            invPage.Graphics.Brush = New SolidBrush(Color.Black)
            invPage.Graphics.DrawString(20, 40, My.Settings.AccountName)

            invPage.Graphics.Font = New Font("Arial", 12, FontStyle.Regular)
            invPage.Graphics.DrawString(20, 75, "Purchase Order")
            invPage.Graphics.DrawString(20, 95, "Reference:  " + dtPreview.Rows(0).Item("PurchaseOrder"))
            '#1 get the logo
            dtCompLogo = New DataTable
            Bs = New Bse
            ' Copy gives an independent table, so later changes to the loaded result do not touch
            ' it.
            dtCompLogo = Bs.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy

            If dtCompLogo.Rows.Count > 0 Then

                ' A missing or NULL logo simply skips drawing. The rest of the page does not
                ' depend on it.
                If Not IsDBNull(dtCompLogo.Rows(0).Item("Logo")) Then

                    Dim byteLogo As Byte() = CType(dtCompLogo.Rows(0).Item("Logo"), Byte())
                    ' The stored bytes are decoded as an image from memory, with no temporary file
                    ' involved.
                    Dim ms As New MemoryStream(byteLogo)
                    ms.Position = 0
                    Dim img3 As System.Drawing.Image = System.Drawing.Image.FromStream(ms)
                    invPage.Graphics.DrawImage(img3, 75, 385, imgHite, img3.Width, img3.Height)
                End If
            End If


            '   Delivery addresses ----Billing ----
            invPage.Graphics.Brush = New SolidBrush(Color.FromArgb(250, 250, 250))
            invPage.Graphics.Pen = New Pen(Color.Black)
            ' The invoice box spans x 20 to 305 and y 125 to 210. The receiving box at x 305 sits
            ' right beside it.
            invPage.Graphics.DrawRoundRect(20.0F, 125.0F, 285, 85.0F, 5.0F, 5.0F, Siberix.Drawing.PaintMode.Both)

            txt = New Siberix.Drawing.Layout.Text.Text
            txt.Style = style3
            txt.AddContent(vbCr)
            txt.AddContent("Invoice To:")
            txt.AddContent(vbCr)
            ' cinvoice and cdelivery are both row indexes into the same semail.dtBadr table, so
            ' the two boxes may show the same row or different rows.
            iInvPointer = semail.cinvoice
            iDelAddress = semail.cdelivery
            txt.AddContent(semail.dtBadr.Rows(iInvPointer).Item(1))  'Budget:
            txt.AddContent(vbCr)
            txt.AddContent(semail.dtBadr.Rows(iInvPointer).Item(2))  '1 Company name
            txt.AddContent(vbCr)
            txt.AddContent((semail.dtBadr.Rows(iInvPointer).Item(3) + "  " + semail.dtBadr.Rows(iInvPointer).Item(4)))   ' address 1 and 2
            txt.AddContent(vbCr)
            txt.AddContent(semail.dtBadr.Rows(iInvPointer).Item(5))  'city
            txt.AddContent(vbCr)
            ' Comparing with "" is true only for a non-empty value. When a county is present,
            ' county and post code share one line; otherwise the post code stands alone.
            If semail.dtBadr.Rows(iInvPointer).Item(6) > "" Then
                txt.AddContent((semail.dtBadr.Rows(iInvPointer).Item(6) + "   " + semail.dtBadr.Rows(iInvPointer).Item(8)))  'county and post_code
                txt.AddContent(vbCr)
            Else
                txt.AddContent(semail.dtBadr.Rows(iInvPointer).Item(8))  'post_code
                txt.AddContent(vbCr)
            End If
            ' When there is no country, the phone number is printed on its own line instead.
            If semail.dtBadr.Rows(iInvPointer).Item(7) > "" Then
                txt.AddContent((semail.dtBadr.Rows(iInvPointer).Item(7) + "   " + semail.dtBadr.Rows(iInvPointer).Item(9)))  ' country and phone
                txt.AddContent(vbCr)
            Else  ' country and phone
                txt.AddContent(semail.dtBadr.Rows(iInvPointer).Item(9))  ' phone
                txt.AddContent(vbCr)
            End If
            txt.Interval = 2.0F
            txt.AddContent(vbCr)
            ' The required date is printed after a blank line at the foot of the invoice box.
            txt.AddContent(semail.DateRequired, style3)
            txt.Alignment = TextAlignment.Left
            txt.Width = 260
            txt.Spacings.Bottom = 10
            ' Measure lays out the text against the 260-unit width. Left and Top then place that
            ' layout, and Draw renders it.
            txt.Measure(invPage.Graphics)
            txt.Left = 25.0F
            txt.Top = 125.0F
            txt.Draw(invPage.Graphics)

            ' This box uses the same brush and pen as the invoice box and covers x 305 to 590.
            invPage.Graphics.DrawRoundRect(305.0F, 125.0F, 285, 85.0F, 5.0F, 5.0F, Siberix.Drawing.PaintMode.Both)

            txt = New Siberix.Drawing.Layout.Text.Text
            txt.Interval = 2.0F
            txt.Style = style3
            txt.AddContent(vbCr)
            txt.AddContent("Receiving Address:")
            txt.AddContent(vbCr)
            txt.AddContent(semail.dtBadr.Rows(iDelAddress).Item(1))  'Budget:
            txt.AddContent(vbCr)
            txt.AddContent(semail.dtBadr.Rows(iDelAddress).Item(2))  '1 Company name
            txt.AddContent(vbCr)
            txt.AddContent((semail.dtBadr.Rows(iDelAddress).Item(3) + "  " + semail.dtBadr.Rows(iDelAddress).Item(4)))   ' address 1 and 2
            txt.AddContent(vbCr)
            txt.AddContent(semail.dtBadr.Rows(iDelAddress).Item(5))  'city
            txt.AddContent(vbCr)
            If semail.dtBadr.Rows(iDelAddress).Item(6) > "" Then
                txt.AddContent((semail.dtBadr.Rows(iDelAddress).Item(6) + "    " + semail.dtBadr.Rows(iDelAddress).Item(8)))  'county and post_code
                txt.AddContent(vbCr)
            Else
                txt.AddContent(semail.dtBadr.Rows(iDelAddress).Item(8))  'post_code
                txt.AddContent(vbCr)
            End If

            If semail.dtBadr.Rows(iDelAddress).Item(7) > "" Then
                ' Unlike the invoice block, both branches here share the single line break that
                ' follows.
                txt.AddContent((semail.dtBadr.Rows(iDelAddress).Item(7) + "    " + semail.dtBadr.Rows(iDelAddress).Item(9)))  ' country, and phone no 
            Else  ' country and phone
                txt.AddContent(semail.dtBadr.Rows(iDelAddress).Item(9))  ' phone
            End If
            txt.AddContent(vbCr)

            txt.Spacings.Bottom = 10
            txt.Alignment = TextAlignment.Left
            txt.Width = 260
            txt.Measure(invPage.Graphics)
            txt.Left = 312.5F
            txt.Top = 125.0F
            txt.Draw(invPage.Graphics)

            ' The supplier strip fills y 210 to 240 across the full 570-unit width.
            invPage.Graphics.DrawRoundRect(20.0F, 210.0F, 570, 30.0F, 5.0F, 5.0F, Siberix.Drawing.PaintMode.Both)

            txt = New Siberix.Drawing.Layout.Text.Text
            txt.Interval = 2.0F
            txt.AddContent("Supplier:   " + dtIndex.Rows(j).Item("AccountName"), style4)
            txt.AddContent(vbCr)
            txt.Spacings.Bottom = 20
            txt.Alignment = TextAlignment.Left
            txt.Width = 570
            txt.Measure(invPage.Graphics)
            txt.Left = 25.0F
            txt.Top = 216.0F
            txt.Draw(invPage.Graphics)


            ' The sales box covers y 240 to 335, and the item table on the first page starts just
            ' below it.
            invPage.Graphics.DrawRoundRect(20.0F, 240.0F, 570, 95.0F, 5.0F, 5.0F, Siberix.Drawing.PaintMode.Both)

            txt = New Siberix.Drawing.Layout.Text.Text
            txt.Interval = 2.0F
            txt.AddContent("Sales:", style3)
            txt.Style = style3
            txt.AddContent(vbCr)
            '-----Sales Section----
            txt.Spacings.Bottom = 10
            txt.Alignment = TextAlignment.Left

            ' ssales indexes semail.dtSadr, whose column layout differs from dtBadr. Column 2
            ' holds the street, columns 3 and 4 hold address 2 and city, 5 the county and 6 the
            ' post code.
            iRecPointer = semail.ssales   ' sales pointer
            txt.AddContent(semail.dtSadr.Rows(iRecPointer).Item(1))  'Company name
            txt.AddContent(vbCr)
            txt.AddContent(semail.dtSadr.Rows(iRecPointer).Item(2))  ' street
            txt.AddContent(vbCr)
            txt.AddContent(semail.dtSadr.Rows(iRecPointer).Item(3) + "   " + semail.dtSadr.Rows(iRecPointer).Item(4))   ' address 2 and city
            txt.AddContent(vbCr)
            If semail.dtSadr.Rows(iRecPointer).Item(5) > "" Then
                txt.AddContent(semail.dtSadr.Rows(iRecPointer).Item(5))  'county 
                txt.AddContent(vbCr)
            End If
            ' This blank line is always added, so a gap appears before the post code whether or
            ' not a county was printed.
            txt.AddContent(vbCr)
            txt.AddContent(semail.dtSadr.Rows(iRecPointer).Item(6))  'post_code
            txt.AddContent(vbCr)

            If semail.dtSadr.Rows(iRecPointer).Item(7) > "" Then
                txt.AddContent((semail.dtSadr.Rows(iRecPointer).Item(7) + "    " + semail.dtSadr.Rows(iRecPointer).Item(9)))  ' country, and phone no 
            Else  ' country and phone
                txt.AddContent(semail.dtSadr.Rows(iRecPointer).Item(9))  ' phone
            End If
            txt.AddContent(vbCr)

            txt.Width = 280

            '-----Sales Section----

            txt.Measure(invPage.Graphics)
            txt.Left = 25.0F
            txt.Top = 248.0F
            txt.Draw(invPage.Graphics)

            '-- ---- ----     NEW PO pdf outp - setup ready of the items to go to the table               

            blnContracts = False

            ' A single non-empty ContractNo in any row adds the contract column to every header
            ' and every row. Without one, the column is left out entirely.
            For e = 0 To dtPreview.Rows.Count - 1
                If dtPreview.Rows(e).Item("ContractNo") > "" Then
                    blnContracts = True
                    Exit For
                End If
            Next


            ' Metric is the lowest y a table may reach. A table must end at least 70 units above
            ' 700. blnFirst puts the first table under the sales box, and later tables start at y
            ' 45.
            blnFirst = True
            Metric = 700
            ' blnPresent means a fresh table with a header row must be built before the next line
            ' is added.
            blnPresent = True
            i = 0
            strOrderReference = ""
            strPONum = ""

            ' The loop counter is stepped back when a row does not fit, so that same row is
            ' retried on the next page.
            For i = 0 To dtPreview.Rows.Count - 1
                If blnPresent Then
                    Pack = New Siberix.Drawing.Layout.Table.Table
                    Pack.Borders = New Borders(0.5F, Color.Black, Drawing2D.DashStyle.Solid)
                    Pack.CellPaddings = New Paddings(5.0F)
                    Pack.CellBorders = New Borders(0.5F, Color.Black, Drawing2D.DashStyle.Solid)
                    Pack.Left = 20
                    If blnFirst Then
                        ' The table starts at 335 + 2.5 = 337.5, just under the sales box that
                        ' ends at y 335.
                        Pack.Top = 335 + 2.5
                        blnFirst = False
                    Else
                        Pack.Top = 45
                    End If
                    row = Pack.AddRow

                    'Widths Nothing - Order No
                    cell = row.AddCell    ' make a cell 
                    ' Header and data cells must use the same percentages so the columns line up.
                    ' They add up to 87 with the contract column and 79 without it.
                    cell.WidthPercentage = 9 ' 13
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = style3
                    txt.AddContent("Order No")
                    cell.VerticalAlignment = VerticalAlignment.Center

                    'Widths Nothing - Contract No
                    If blnContracts Then
                        cell = row.AddCell    ' make a cell 
                        cell.WidthPercentage = 8 ' 13
                        cell.BackColor = Color.FromArgb(250, 250, 250)
                        txt = cell.AddText
                        txt.Style = style3
                        txt.AddContent("ContractNo")
                        cell.VerticalAlignment = VerticalAlignment.Center
                    End If

                    'Widths Nothing - Item Number
                    cell = row.AddCell    ' make a cell 
                    cell.WidthPercentage = 10 ' 21 ' 
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = style3
                    txt.AddContent("ItemNumber")
                    cell.VerticalAlignment = VerticalAlignment.Center

                    'Widths Nothing - Description
                    cell = row.AddCell    ' make a cell 
                    cell.WidthPercentage = 22 ' 42 ' 
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = style3
                    txt.AddContent("Description")
                    cell.VerticalAlignment = VerticalAlignment.Center

                    'Widths Nothing - Qty
                    cell = row.AddCell
                    cell.WidthPercentage = 5 ' 8 ' 
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = style3
                    txt.AddContent("Qty")
                    cell.VerticalAlignment = VerticalAlignment.Center

                    'Widths Nothing - Unit Price
                    cell = row.AddCell    ' make a cell 
                    cell.WidthPercentage = 8 ' 
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = style3
                    txt.AddContent("Unit Price")
                    cell.VerticalAlignment = VerticalAlignment.Center

                    'Widths Nothing - Unit Qty
                    cell = row.AddCell    ' make a cell 
                    cell.WidthPercentage = 7 ' 13 ' 
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = style3
                    txt.AddContent("Unit Qty")
                    cell.VerticalAlignment = VerticalAlignment.Center

                    'Widths Nothing - Unit Description
                    cell = row.AddCell    ' make a cell 
                    cell.WidthPercentage = 10 ' 18 ' 
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = style3
                    txt.AddContent("Unit Description")
                    cell.VerticalAlignment = VerticalAlignment.Center

                    'Widths Nothing - Line Price
                    cell = row.AddCell    ' make a cell 
                    cell.WidthPercentage = 8 ' 8 ' 
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    txt = cell.AddText
                    txt.Style = style3
                    txt.AddContent("Line Total")
                    cell.VerticalAlignment = VerticalAlignment.Center
                    ' The header is now in place, and further rows go into this table until it
                    ' overflows.
                    blnPresent = False
                End If

                row = Pack.AddRow
                'Widths Nothing - Order No
                cell = row.AddCell    ' make a cell 
                cell.WidthPercentage = 9 ' 13
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = style3
                txt.Alignment = TextAlignment.Left     ' allows text to wrap
                ' Left alignment lets long values wrap inside the narrow cell, so the row grows
                ' taller instead of spilling.
                txt.AddContent(dtPreview.Rows(i).Item("PurchaseOrder"))

                'Widths Nothing - Contract no
                If blnContracts Then
                    cell = row.AddCell    ' make a cell 
                    cell.WidthPercentage = 8 ' 13
                    cell.BackColor = Color.White
                    txt = cell.AddText
                    txt.Style = style3
                    txt.Alignment = TextAlignment.Left     ' allows text to wrap
                    txt.AddContent(dtPreview.Rows(i).Item("ContractNo"))
                End If

                'Widths Nothing - Item Number
                cell = row.AddCell    ' make a cell 
                cell.WidthPercentage = 10 ' 21
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = style3
                txt.Alignment = TextAlignment.Left     ' allows text to wrap
                txt.AddContent(dtPreview.Rows(i).Item("ItemNumber"))

                'Widths Nothing - Description
                cell = row.AddCell    ' make a cell 
                cell.WidthPercentage = 22 ' 42
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = style3
                txt.Alignment = TextAlignment.Left     ' allows text to wrap
                txt.AddContent(dtPreview.Rows(i).Item("Description"))

                'Widths Nothing - Qty
                cell = row.AddCell
                cell.WidthPercentage = 5 ' 8 '
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = style3
                txt.AddContent(dtPreview.Rows(i).Item("OrderQty").ToString)
                txt.Alignment = TextAlignment.Center

                'Widths Nothing - Unit Price
                cell = row.AddCell    ' make a cell 
                cell.WidthPercentage = 8 ' 13
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = style3
                ' UnitPrice is shown to two decimals in the current culture, so 12.5 prints as
                ' "12.50".
                txt.AddContent(CType(dtPreview.Rows(i).Item("UnitPrice"), Decimal).ToString("N2"))
                txt.Alignment = TextAlignment.Right


                'Widths Nothing - Unit Qty
                cell = row.AddCell    ' make a cell 
                cell.WidthPercentage = 7 ' 13
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = style3
                txt.AddContent(dtPreview.Rows(i).Item("UnitQty").ToString)
                txt.Alignment = TextAlignment.Center


                'Widths Nothing - Unit Description
                cell = row.AddCell    ' make a cell 
                cell.WidthPercentage = 10 ' 23
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = style3
                txt.AddContent(dtPreview.Rows(i).Item("UnitDescription"))
                txt.Alignment = TextAlignment.Center


                'Widths Nothing - Line Price
                cell = row.AddCell    ' make a cell 
                cell.WidthPercentage = 8 ' 13
                cell.BackColor = Color.White
                txt = cell.AddText
                txt.Style = style3
                ' The line total is UnitPrice times OrderQty, worked out from the row values. For
                ' example, 3 × 12.5 gives "37.50".
                txt.AddContent((CType(dtPreview.Rows(i).Item("UnitPrice") * dtPreview.Rows(i).Item("OrderQty"), Decimal).ToString("N2")))
                txt.Alignment = TextAlignment.Right

                ' DropLayout clears the previous measurement so that Measure includes the row just
                ' added. Width must be set again before measuring.
                Pack.DropLayout()
                Pack.Width = 570
                Pack.Measure(invPage.Graphics)

                ' On the first page a table 300 high ends at 337.5 + 300 + 70 = 707.5, which is
                ' over 700. The row just added is then taken out, the table is drawn without it,
                ' and a new page begins.
                If (Pack.Top + Pack.Height + 70.0F) > Metric Then
                    i -= 1
                    ' Rows.Size - 1 is the data row added in this pass. The header and the earlier
                    ' rows stay.
                    Pack.Rows.Remove(Pack.Rows.Size - 1)
                    Pack.DropLayout()
                    Pack.Width = 570
                    Pack.Measure(invPage.Graphics)
                    Pack.Draw(invPage.Graphics)
                    ' Setting blnPresent here makes the next pass, which retries the same i, open
                    ' a new table with its own header at y 45 on this page.
                    invPage = doc.Pages.AddPage()
                    blnPresent = True
                End If
            Next


            'Add page  
            Pack.Draw(invPage.Graphics)
            ' The footer block is placed 5 units below the bottom of the last table and stays on
            ' that same page.
            startPoint = CType((Pack.Top + Pack.Height + 5.0F), Integer)
            invPage.Graphics.Font = New Font("Arial", 7)
            invPage.Graphics.Brush = New SolidBrush(Color.Black)
            invPage.Graphics.DrawString(25, startPoint + 40, "Date Printed: " + Now.ToShortDateString)
            ' The net total comes from semail.GrandTotal, not from adding up the table rows. The
            ' currency symbol comes from the supplier row.
            invPage.Graphics.DrawString(invPage.Width - 130, startPoint, "Net Total   " + dtIndex.Rows(j).Item("CurrencySymbol") + " " + semail.GrandTotal.ToString("N2"))

            invPage.Graphics.Font = New Font("Arial", 7)

            ' Only the first three tax rows are printed, at x 25, 125 and 200, and any further
            ' rows are ignored. The first one is prefixed with the shipping method. "####.00"
            ' turns 20 into "20.00" and 0.5 into ".50".
            For m = 0 To dtAddCodes.Rows.Count - 1   ' added codes table
                If m = 0 Then
                    invPage.Graphics.DrawString(25, startPoint, semail.ShipMethod + ";   Tax Applies: " + dtAddCodes.Rows(m).Item("TaxCode") + " " + Format(dtAddCodes.Rows(m).Item("TaxRate"), "####.00") + "%  ")
                ElseIf m = 1 Then
                    invPage.Graphics.DrawString(125, startPoint, dtAddCodes.Rows(m).Item("TaxCode") + " " + Format(dtAddCodes.Rows(m).Item("TaxRate"), "####.00") + "%  ")
                ElseIf m = 2 Then
                    invPage.Graphics.DrawString(200, startPoint, dtAddCodes.Rows(m).Item("TaxCode") + " " + Format(dtAddCodes.Rows(m).Item("TaxRate"), "####.00") + "%  ")
                End If
            Next

            invPage.Graphics.DrawString(25, startPoint + 10, txtNotes.Text)
            invPage.Graphics.DrawString(25, startPoint + 20, My.Settings.PurchaseOrderText)
            invPage.Graphics.DrawString(25, startPoint + 30, My.Settings.PurchaseOrderText2)

            ' -----------------------  put the page numbers in   Total Pages
            i = 0
            ' The page count is read only after every page has been added, so the "of n" figure is
            ' right on every page.
            slpp = doc.Pages.Content.Size
            Do While i < slpp
                invPage = doc.Pages.Content(i)
                ' xPos is one third of the page width. The tax number is drawn 100 units to the
                ' right of it.
                xPos = CType((invPage.Width / 3), Integer)
                ' i is raised before drawing, so page numbers run from 1 to slpp rather than from
                ' 0.
                i += 1
                invPage.Graphics.Font = New Font("Arial", 7)
                invPage.Graphics.Brush = New SolidBrush(Color.Black)
                ' The registration number is added only when the setting is non-empty. The
                ' AccountID is always printed.
                If My.Settings.RegNo > "" Then
                    invPage.Graphics.DrawString(50, invPage.Height - 20, dtIndex.Rows(j).Item("AccountID").ToString + "   Reg No: " + My.Settings.RegNo)
                Else
                    invPage.Graphics.DrawString(50, invPage.Height - 20, dtIndex.Rows(j).Item("AccountID").ToString)
                End If
                If My.Settings.VatNo > "" Then
                    invPage.Graphics.DrawString(xPos + 100, invPage.Height - 20, "Tax No:  " + My.Settings.VatNo)
                End If

                invPage.Graphics.DrawString(invPage.Width - 80, invPage.Height - 20, "Page " + i.ToString() + " of " + slpp.ToString())
                ' Flush commits the footer drawing on this page before moving to the next one.
                invPage.Graphics.Flush()


            Loop

            ' fullPath is a page field, and setting it here makes the saved location available
            ' outside this method. FileMode.Create replaces any earlier file of the same name,
            ' such as a reprint of the same order.
            fullPath = filepath + "\" + strPDFReference + ".pdf"
            lblPDFfilename.Text = strPDFReference + ".pdf"
            fileStream = New System.IO.FileStream(fullPath, System.IO.FileMode.Create, FileAccess.Write)
            ' The inner Finally closes the stream even when Generate throws. The exception still
            ' reaches the outer Catch.
            Try
                doc.Generate(fileStream)
            Finally
                fileStream.Close()
            End Try
        Catch ex As Exception
            ' Any failure from selection onward is logged with the page Title, and False is
            ' returned.
            strMsg = Title + " , Error  - unable to generate pdf  "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
End Class
