' Draws one page of a purchase order for a print job: the account name and stored logo, invoice
' and delivery addresses side by side, shipping details, the supplier and its address, then a
' table of order lines from dtPreview. The handler runs once per page. The form-level counters lp
' (next order line) and pc (page number) carry state between calls, so each page resumes the line
' table where the last one stopped. Totals, tax codes, notes and standing texts appear only after
' every line is printed. The footer with purchaser, registration and tax numbers and page number
' is drawn on every page.
Imports System.Drawing

Partial Public Class pur_sro_print_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Lays out the page top to bottom with a running y position Ty. Ty advances by the height of
    ''' the 7-point item font (nHe) or the 10-point header font (nHe2) after each row, and Lx
    ''' returns to the left margin for each new row. The fonts and pens created here are disposed on
    ''' both exit paths.
    ''' </summary>
    Private Sub PO_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim fnt As New Font("Times New Roman", 16, FontStyle.Bold)
        Dim fnHeader As New Font("Arial", 10)
        Dim fnDetail As New Font("Times New Roman", 10)
        Dim fnItem As New Font("Arial", 7)
        Dim fnItemB As New Font("Times New Roman", 7, FontStyle.Bold)
        Dim fnLegal As New Font("Arial", 7)

        Dim Lx As Single = e.MarginBounds.Left
        Dim Ty As Single = e.MarginBounds.Top
        Dim nHe As Single = fnItem.GetHeight(e.Graphics)
        Dim nHe2 As Single = fnHeader.GetHeight(e.Graphics)
        Dim dRow As Integer
        Dim iacc As Integer
        Dim ix3 As Integer
        Dim ix4 As Single
        Dim aX As Single

        ' iacc and dRow are row indexes into semail.dtBadr for the invoice and delivery addresses;
        ' both columns read the same address table.
        iacc = semail.cinvoice
        dRow = semail.cdelivery
        e.Graphics.DrawString(My.Settings.AccountName, fnt, Brushes.Black, Lx, Ty)

        ' aX is half the margin width, e.g. margins 100 to 750 give 650 / 2 = 325. It is used
        ' directly as the x of the right-hand address column, and the logo sits 185 further right,
        ' at 510.
        aX = e.MarginBounds.Right - e.MarginBounds.Left
        aX = aX / 2

        ix4 = aX + 185
        Dim dtLogo As New DataTable
        Dim bseLogo As New Bse
        ' The logo is drawn only when a row exists and its Logo column is not DBNull, so a missing
        ' logo leaves the top right empty.
        dtLogo = bseLogo.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy
        If dtLogo.Rows.Count > 0 Then
            If IsDBNull(dtLogo.Rows(0)("Logo")) = False Then
                Dim imageData As Byte() = DirectCast(dtLogo.Rows(0)("Logo"), Byte())
                ' Open memory stream
                Dim ms As New System.IO.MemoryStream(imageData)
                ms.Position = 0

                ' Create Image from memory stream
                Dim imgx As Image = System.Drawing.Image.FromStream(ms)
                ' Drawn at its own width and height at the top margin, level with the account
                ' name; the image and stream are disposed right after drawing.
                e.Graphics.DrawImage(imgx, ix4, Ty, imgx.Width, imgx.Height)
                imgx.Dispose()
                ms.Dispose()
            End If
        End If
        ' Two header-font lines of space below the account name, then the order reference taken
        ' from the first preview row.
        Ty = Ty + nHe2
        Ty = Ty + nHe2
        e.Graphics.DrawString("Purchase Order Ref  " + dtPreview.Rows(0)("PurchaseOrder"), fnHeader, Brushes.Black, Lx, Ty)

        Ty = Ty + nHe
        Ty = Ty + nHe
        e.Graphics.DrawString("Invoice Address:", fnItem, Brushes.Black, Lx, Ty)
        e.Graphics.DrawString("Delivery Address:", fnItem, Brushes.Black, aX, Ty)
        Ty = Ty + nHe

        ' Address columns 1 and 2 are separate lines, 3 and 4 share one line, 5 has its own, 6 is
        ' joined with 8, then 7 and 9 are optional lines.
        e.Graphics.DrawString(semail.dtBadr.Rows(iacc)(1), fnItem, Brushes.Black, Lx, Ty)
        e.Graphics.DrawString(semail.dtBadr.Rows(dRow)(1), fnItem, Brushes.Black, aX, Ty)
        Ty = Ty + nHe
        e.Graphics.DrawString(semail.dtBadr.Rows(iacc)(2), fnItem, Brushes.Black, Lx, Ty)
        e.Graphics.DrawString(semail.dtBadr.Rows(dRow)(2), fnItem, Brushes.Black, aX, Ty)
        Ty = Ty + nHe
        e.Graphics.DrawString(semail.dtBadr.Rows(iacc)(3) + "   " + semail.dtBadr.Rows(iacc)(4), fnItem, Brushes.Black, Lx, Ty)
        e.Graphics.DrawString(semail.dtBadr.Rows(dRow)(3) + "   " + semail.dtBadr.Rows(dRow)(4), fnItem, Brushes.Black, aX, Ty)


        Ty = Ty + nHe
        e.Graphics.DrawString(semail.dtBadr.Rows(iacc)(5), fnItem, Brushes.Black, Lx, Ty)
        e.Graphics.DrawString(semail.dtBadr.Rows(dRow)(5), fnItem, Brushes.Black, aX, Ty)
        Ty = Ty + nHe
        Ty = Ty + nHe
        Dim extra As Integer
        extra = 0
        ' Column 6 is printed before column 8 only when it is non-empty, but column 8 is printed
        ' either way, so extra is at least 1 and this row always advances Ty.
        If semail.dtBadr.Rows(iacc)(6) > "" Then
            e.Graphics.DrawString(semail.dtBadr.Rows(iacc)(6) + "   " + semail.dtBadr.Rows(iacc)(8), fnItem, Brushes.Black, Lx, Ty)
            extra = 1
        Else
            e.Graphics.DrawString(semail.dtBadr.Rows(iacc)(8), fnItem, Brushes.Black, Lx, Ty)
            extra = 1
        End If
        If semail.dtBadr.Rows(dRow)(6) > "" Then
            e.Graphics.DrawString(semail.dtBadr.Rows(dRow)(6) + "   " + semail.dtBadr.Rows(dRow)(8), fnItem, Brushes.Black, aX, Ty)
            extra = extra + 1
        Else
            e.Graphics.DrawString(semail.dtBadr.Rows(dRow)(8), fnItem, Brushes.Black, aX, Ty)
            extra = extra + 1
        End If
        If extra >= 1 Then
            Ty = Ty + nHe
        End If
        ' For the optional columns 7 and 9, Ty advances only if at least one side had text. A
        ' blank on both sides leaves no gap, while a one-sided line keeps the two columns level.
        extra = 0
        If semail.dtBadr.Rows(iacc)(7) > "" Then
            e.Graphics.DrawString(semail.dtBadr.Rows(iacc)(7), fnItem, Brushes.Black, Lx, Ty)
            extra = 1
        End If
        If semail.dtBadr.Rows(dRow)(7) > "" Then
            e.Graphics.DrawString(semail.dtBadr.Rows(dRow)(7), fnItem, Brushes.Black, aX, Ty)
            extra = extra + 1
        End If
        If extra >= 1 Then
            Ty = Ty + nHe
        End If
        extra = 0
        If semail.dtBadr.Rows(iacc)(9) > "" Then
            e.Graphics.DrawString(semail.dtBadr.Rows(iacc)(9), fnItem, Brushes.Black, Lx, Ty)
            extra = 1
        End If
        If semail.dtBadr.Rows(dRow)(9) > "" Then
            e.Graphics.DrawString(semail.dtBadr.Rows(dRow)(9), fnItem, Brushes.Black, aX, Ty)
            extra = extra + 1
        End If
        If extra >= 1 Then
            Ty = Ty + nHe
        End If


        Ty = Ty + nHe
        ' Ship method under the invoice side and date required under the delivery side, both in
        ' bold.
        e.Graphics.DrawString(semail.ShipMethod, fnItemB, Brushes.Black, Lx, Ty)
        e.Graphics.DrawString(semail.DateRequired, fnItemB, Brushes.Black, aX, Ty)

        Ty = Ty + nHe2

        ' Thin 1-pixel rule across the full margin width, separating the buyer block from the
        ' supplier block.
        Dim pt8 As New Point(e.MarginBounds.Left, Ty)
        Dim pt9 As New Point(e.MarginBounds.Right, Ty)
        Dim pn1 As New Pen(Brushes.Black, 1)
        e.Graphics.DrawLine(pn1, pt8, pt9)

        Ty = Ty + nHe

        ' ix3 holds the supplier address row index here; further down it is reused as the table
        ' column width.
        ix3 = semail.ssales
        Dim lx1 As Integer
        lx1 = cmbAccountIDs.SelectedIndex
        ' With no supplier selected in the combo, the page stops here after disposing its
        ' resources. HasMorePages keeps its default of False, so the job ends with only the header
        ' block printed.
        If lx1 < 0 Then
            fnt.Dispose()
            fnHeader.Dispose()
            fnDetail.Dispose()
            fnItem.Dispose()
            fnItemB.Dispose()
            fnLegal.Dispose()
            pn1.Dispose()
            Exit Sub
        End If
        ' The combo's selected index is used directly as the dtIndex row, so the combo and dtIndex
        ' must list accounts in the same order.
        e.Graphics.DrawString("Supplier:   " + dtIndex.Rows(lx1)("AccountName"), fnHeader, Brushes.Black, Lx, Ty)

        Ty = Ty + nHe
        Ty = Ty + nHe
        e.Graphics.DrawString(semail.dtSadr.Rows(ix3)(1), fnItem, Brushes.Black, Lx, Ty)
        Ty = Ty + nHe
        e.Graphics.DrawString(semail.dtSadr.Rows(ix3)(2), fnItem, Brushes.Black, Lx, Ty)
        Ty = Ty + nHe
        e.Graphics.DrawString(semail.dtSadr.Rows(ix3)(3) + "  " + semail.dtSadr.Rows(ix3)(4), fnItem, Brushes.Black, Lx, Ty)
        Ty = Ty + nHe
        ' Unlike the address block above, supplier lines advance Ty only when printed, and an
        ' extra blank line follows column 5.
        If semail.dtSadr.Rows(ix3)(5) > "" Then
            e.Graphics.DrawString(semail.dtSadr.Rows(ix3)(5), fnItem, Brushes.Black, Lx, Ty)
            Ty = Ty + nHe
        End If
        Ty = Ty + nHe
        If semail.dtSadr.Rows(ix3)(6) > "" Then
            e.Graphics.DrawString(semail.dtSadr.Rows(ix3)(6) + "   " + semail.dtSadr.Rows(ix3)(8), fnItem, Brushes.Black, Lx, Ty)
            Ty = Ty + nHe
        Else
            e.Graphics.DrawString(semail.dtSadr.Rows(ix3)(8), fnItem, Brushes.Black, Lx, Ty)
            Ty = Ty + nHe
        End If
        If semail.dtSadr.Rows(ix3)(7) > "" Then
            e.Graphics.DrawString(semail.dtSadr.Rows(ix3)(7), fnItem, Brushes.Black, Lx, Ty)
            Ty = Ty + nHe
        End If
        If semail.dtSadr.Rows(ix3)(9) > "" Then
            e.Graphics.DrawString(semail.dtSadr.Rows(ix3)(9), fnItem, Brushes.Black, Lx, Ty)
            Ty = Ty + nHe
        End If
        Ty = Ty + nHe

        ' Thicker 2-pixel rule above the line table.
        Dim pt6 As New Point(e.MarginBounds.Left, Ty)
        Dim pt7 As New Point(e.MarginBounds.Right, Ty)
        Dim pn2 As New Pen(Brushes.Black, 2)
        e.Graphics.DrawLine(pn2, pt6, pt7)

        Ty = Ty + nHe

        Dim isContractNoUsed As Boolean = False
        Dim i As Integer


        ' Scans every preview row, not just this page's, so the ContractNo column appears on all
        ' pages or on none.
        For i = 0 To dtPreview.Rows.Count - 1
            If dtPreview.Rows(i)("ContractNo") > "" Then
                isContractNoUsed = True
                Exit For
            End If
        Next

        ' The column unit is the margin width split into 9 parts with ContractNo or 8 without,
        ' rounded by the Integer assignment. For example, 650 / 9 = 72.2 gives 72 and 650 / 8 =
        ' 81.25 gives 81.
        ix3 = e.MarginBounds.Right - e.MarginBounds.Left

        If isContractNoUsed = True Then
            ix3 = ix3 / 9
        Else
            ix3 = ix3 / 8
        End If

        ' These header offsets must match the row offsets in the loop below: +ix3 after Order No,
        ' +ix3+10 after ContractNo and ItemNumber, +ix3+80 after Description, +50 after Qty,
        ' +ix3-20 after Unit Price, +60 after Unit Qty, +ix3 to Line Total.
        e.Graphics.DrawString("Order No", fnItem, Brushes.Black, Lx, Ty)
        Lx = Lx + ix3
        If isContractNoUsed = True Then
            e.Graphics.DrawString("ContractNo", fnItem, Brushes.Black, Lx, Ty)
            Lx = Lx + ix3 + 10
        End If

        e.Graphics.DrawString("ItemNumber", fnItem, Brushes.Black, Lx, Ty)
        Lx = Lx + ix3 + 10
        e.Graphics.DrawString("Description", fnItem, Brushes.Black, Lx, Ty)
        Lx = Lx + ix3 + 80

        e.Graphics.DrawString("Qty", fnItem, Brushes.Black, Lx, Ty)
        Lx = Lx + 50
        e.Graphics.DrawString("Unit Price", fnItem, Brushes.Black, Lx, Ty)

        Lx = Lx + ix3 - 20
        e.Graphics.DrawString("Unit Qty", fnItem, Brushes.Black, Lx, Ty)
        Lx = Lx + 60
        e.Graphics.DrawString("Unit Description", fnItem, Brushes.Black, Lx, Ty)

        Lx = Lx + ix3
        e.Graphics.DrawString("Line Total", fnItem, Brushes.Black, Lx, Ty)

        Ty = Ty + nHe2
        Lx = e.MarginBounds.Left

        ' Counts the rows that fit between Ty and 100 units above the bottom margin, each nHe2
        ' high. For example, bottom 1050, Ty 400 and nHe2 15 give 650 / 15 = 43.3, rounded to 43.
        Dim nLpp As Single = CInt((e.MarginBounds.Bottom - 100 - Ty) / nHe2)
        Dim nProd As Integer = 0
        Dim ix2 As Integer
        ' lp is not reset here, so it must be zero when the job starts. Each pass prints row lp
        ' and moves on, ending at the page quota or when all rows are printed.
        Do While nProd < nLpp
            If lp = dtPreview.Rows.Count Then
                Exit Do
            End If
            e.Graphics.DrawString(dtPreview.Rows(lp)("PurchaseOrder"), fnItem, Brushes.Black, Lx, Ty)
            Lx = Lx + ix3

            If isContractNoUsed = True Then
                e.Graphics.DrawString(dtPreview.Rows(lp)("ContractNo"), fnItem, Brushes.Black, Lx, Ty)
                Lx = Lx + ix3 + 10
            End If

            e.Graphics.DrawString(dtPreview.Rows(lp)("ItemNumber"), fnItem, Brushes.Black, Lx, Ty)
            Lx = Lx + ix3 + 10
            e.Graphics.DrawString(dtPreview.Rows(lp)("Description"), fnItem, Brushes.Black, Lx, Ty)
            Lx = Lx + ix3 + 80
            e.Graphics.DrawString(dtPreview.Rows(lp)("OrderQty").ToString, fnItem, Brushes.Black, Lx, Ty)

            Lx = Lx + 50
            ' UnitPrice is converted to Decimal and shown with two decimals and group separators.
            e.Graphics.DrawString(CDec(dtPreview.Rows(lp)("UnitPrice")).ToString("N2"), fnItem, Brushes.Black, Lx, Ty)

            Lx = Lx + ix3 - 20
            e.Graphics.DrawString(dtPreview.Rows(lp)("UnitQty"), fnItem, Brushes.Black, Lx, Ty)
            Lx = Lx + 60
            e.Graphics.DrawString(dtPreview.Rows(lp)("UnitDescription"), fnItem, Brushes.Black, Lx, Ty)

            Lx = Lx + ix3
            ' ix2 keeps the x of the Line Total column from the last row drawn, and the net total
            ' below aligns to it.
            ix2 = Lx

            ' The line total is UnitPrice times OrderQty, e.g. 3 at 12.5 prints 37.50. Line totals
            ' are not summed here; the net total comes from semail.GrandTotal.
            e.Graphics.DrawString(CDec(dtPreview.Rows(lp)("UnitPrice") * dtPreview.Rows(lp)("OrderQty")).ToString("N2"), fnItem, Brushes.Black, Lx, Ty)
            Ty = Ty + nHe2
            Lx = e.MarginBounds.Left

            nProd = nProd + 1
            lp = lp + 1
        Loop
        ' Requests another call of this handler while rows remain.
        If lp < dtPreview.Rows.Count Then
            e.HasMorePages = True
        Else
            e.HasMorePages = False
        End If

        Lx = e.MarginBounds.Left
        Ty = Ty + nHe
        Dim pt1 As New Point(e.MarginBounds.Left, Ty)
        Dim pt2 As New Point(e.MarginBounds.Right, Ty)
        e.Graphics.DrawLine(pn2, pt1, pt2)

        Ty = Ty + nHe
        ' The closing block appears only on the page that printed the last row.
        If lp = dtPreview.Rows.Count Then
            e.Graphics.DrawString("Date Printed: " + Now.ToShortDateString, fnItem, Brushes.Black, Lx, Ty)

            ' The Net Total label sits 85 units left of the Line Total column, with the currency
            ' symbol of the selected supplier account.
            e.Graphics.DrawString("Net Total  " + dtIndex.Rows(lx1)("CurrencySymbol"), fnItem, Brushes.Black, ix2 - 85, Ty)
            e.Graphics.DrawString(semail.GrandTotal.ToString("N2"), fnItem, Brushes.Black, ix2, Ty)
            Dim i2 As Integer

            ' Up to seven tax codes share one line: the first at the left margin with the prefix,
            ' the second at +150, then every 75 units to +525. Rows past the seventh are not
            ' printed, and a rate of 20 formats as 20.00.
            For i2 = 0 To dtAddCodes.Rows.Count - 1

                If i2 = 0 Then
                    e.Graphics.DrawString("Tax applies: " + dtAddCodes.Rows(i2)("TaxCode") + " " + Format(dtAddCodes.Rows(i2)("TaxRate"), "####.00") + "%  ", fnItem, Brushes.Black, Lx, Ty)
                ElseIf i2 = 1 Then
                    e.Graphics.DrawString(dtAddCodes.Rows(i2)("TaxCode") + " " + Format(dtAddCodes.Rows(i2)("TaxRate"), "####.00") + "%  ", fnItem, Brushes.Black, Lx + 150, Ty)
                ElseIf i2 = 2 Then
                    e.Graphics.DrawString(dtAddCodes.Rows(i2)("TaxCode") + " " + Format(dtAddCodes.Rows(i2)("TaxRate"), "####.00") + "%  ", fnItem, Brushes.Black, Lx + 225, Ty)
                ElseIf i2 = 3 Then
                    e.Graphics.DrawString(dtAddCodes.Rows(i2)("TaxCode") + " " + Format(dtAddCodes.Rows(i2)("TaxRate"), "####.00") + "%  ", fnItem, Brushes.Black, Lx + 300, Ty)
                ElseIf i2 = 4 Then
                    e.Graphics.DrawString(dtAddCodes.Rows(i2)("TaxCode") + " " + Format(dtAddCodes.Rows(i2)("TaxRate"), "####.00") + "%  ", fnItem, Brushes.Black, Lx + 375, Ty)
                ElseIf i2 = 5 Then
                    e.Graphics.DrawString(dtAddCodes.Rows(i2)("TaxCode") + " " + Format(dtAddCodes.Rows(i2)("TaxRate"), "####.00") + "%  ", fnItem, Brushes.Black, Lx + 450, Ty)
                ElseIf i2 = 6 Then
                    e.Graphics.DrawString(dtAddCodes.Rows(i2)("TaxCode") + " " + Format(dtAddCodes.Rows(i2)("TaxRate"), "####.00") + "%  ", fnItem, Brushes.Black, Lx + 525, Ty)

                End If

            Next
            Ty = Ty + nHe2

            ' Notes text, then two standing texts from settings, each one header line below the
            ' previous.
            e.Graphics.DrawString(txtNotes.Text, fnItem, Brushes.Black, Lx, Ty)
            Ty = Ty + nHe2
            e.Graphics.DrawString(My.Settings.PurchaseOrderText, fnItem, Brushes.Black, Lx, Ty)
            Ty = Ty + nHe2
            e.Graphics.DrawString(My.Settings.PurchaseOrderText2, fnItem, Brushes.Black, Lx, Ty)
            Ty = Ty + nHe2
        End If
        ' The footer is placed from the bottom margin rather than from Ty, so it sits in the same
        ' place on every page whatever the content height.
        Lx = e.MarginBounds.Left
        Ty = e.MarginBounds.Bottom - 25
        e.Graphics.DrawString("Purchasing: " + My.Settings.FirstNameLastName, fnItem, Brushes.Black, Lx, Ty)
        ' ix3 now holds a third of the margin width, used to place the tax number.
        ix3 = (e.MarginBounds.Right - e.MarginBounds.Left) / 3

        Ty = e.MarginBounds.Bottom
        If My.Settings.RegNo > "" Then
            ' Drawn at the bottom margin edge itself, so this text falls into the bottom margin.
            e.Graphics.DrawString((dtIndex.Rows(lx1)("AccountID")).ToString + "   Registration No: " + My.Settings.RegNo, fnLegal, Brushes.Black, Lx, e.MarginBounds.Bottom)
        Else
            e.Graphics.DrawString((dtIndex.Rows(lx1)("AccountID")).ToString, fnLegal, Brushes.Black, Lx, e.MarginBounds.Bottom)
        End If
        Lx = Lx + ix3 + 75
        If My.Settings.VatNo > "" Then
            e.Graphics.DrawString("Tax No:  " + My.Settings.VatNo, fnLegal, Brushes.Black, Lx, Ty)
        End If

        ' pc counts pages across calls; like lp it is only incremented here, so it must start at
        ' zero for a new job.
        pc = pc + 1

        e.Graphics.DrawString("Page: " + pc.ToString, fnItem, Brushes.Black, e.MarginBounds.Right - 50, Ty)
        fnt.Dispose()
        fnHeader.Dispose()
        fnDetail.Dispose()
        fnItem.Dispose()
        fnItemB.Dispose()
        fnLegal.Dispose()
        pn1.Dispose()
        pn2.Dispose()
    End Sub

End Class
