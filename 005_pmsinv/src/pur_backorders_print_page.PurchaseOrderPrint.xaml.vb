' Renders one printed page of a purchase order through a PrintPage-style handler. It draws a
' header with the account name and logo, then the invoice and delivery addresses from
' semail.dtBadr and the supplier block from semail.dtSadr. It then draws as many dtPreview rows as
' fit on the page. The field lp carries the next row index from page to page and, compared with
' the row count, decides HasMorePages; pc counts pages. Totals, tax codes from dtAddCodes, notes
' and settings text appear only after every row is drawn, while the header and footer repeat on
' each page. This method never resets lp or pc, so their values at the first page decide where
' rows and page numbers start.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO

Partial Public Class pur_backorders_print_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Each call draws a complete page from the top margin down: ypos advances by a font line
    ''' height after each printed line, and xpos walks across the columns and returns to the left
    ''' margin after each row.
    ''' </summary>
    Private Sub PO_PrintPage(ByVal sender As Object, ByVal e As Drawing.Printing.PrintPageEventArgs)

        ' The fonts and pens are disposed both on the early exit and at the end, so any new
        ' drawing object must be added to both dispose lists.
        Dim printFont As New Font("Times New Roman", 16, System.Drawing.FontStyle.Bold)
        Dim fontIT As New System.Drawing.Font("Arial", 10)
        Dim fontTR As New System.Drawing.Font("Times New Roman", 10)
        Dim fontA7 As New System.Drawing.Font("Arial", 7)
        Dim fontTR7B As New System.Drawing.Font("Times New Roman", 7, FontStyle.Bold)
        Dim fontF7 As New System.Drawing.Font("Arial", 7)

        Dim xpos As Single = e.MarginBounds.Left
        Dim ypos As Single = e.MarginBounds.Top

        ' Line heights are measured against the printer Graphics, so spacing follows the printer
        ' resolution; LineHEA7 spaces the 7-point text, and LineHEIT spaces the 10-point text and
        ' the table rows.
        Dim LineHEA7 As Single = fontA7.GetHeight(e.Graphics)
        Dim LineHEIT As Single = fontIT.GetHeight(e.Graphics)

        Dim icentre As Single
        Dim iend As Single

        ' These are row indexes into semail.dtBadr that choose the address printed in the left
        ' (invoice) column and the right (delivery) column; both may point at the same row.
        Dim inv As Integer = semail.cinvoice
        Dim dRow As Integer = semail.cdelivery

        'PurchaseOrder
        e.Graphics.DrawString(My.Settings.AccountName, printFont, Brushes.Black, xpos, ypos)
        ' icentre is half the printable width and is used directly as the x of the delivery
        ' column; for example, margins at 100 and 750 give icentre 325 and a logo starting at 510.
        icentre = (e.MarginBounds.Right - e.MarginBounds.Left) / 2
        iend = icentre + 185

        Dim account As New DataTable
        Dim bse As New Bse
        ' The logo is the byte content of the Logo column in the first row; an empty table or a
        ' null value leaves the header without a logo. The image is drawn at its own pixel size
        ' and freed at once, because this runs for every page.
        account = bse.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy
        If account.Rows.Count > 0 Then
            If Not IsDBNull(account.Rows.Item(0).Item("Logo")) Then
                Dim binData1 As Byte() = account.Rows.Item(0).Item("Logo")
                Dim ms As New MemoryStream(binData1)
                ms.Position = 0
                Dim logoIM1 As Image = Image.FromStream(ms)
                e.Graphics.DrawImage(logoIM1, iend, ypos, logoIM1.Width, logoIM1.Height)
                logoIM1.Dispose()
                ms.Dispose()
            End If
        End If
        ' Two 10-point line heights move below the 16-point title before the reference line.
        ypos += LineHEIT
        ypos += LineHEIT

        ' The reference is taken from row 0 of dtPreview, so the page needs at least one preview
        ' row.
        e.Graphics.DrawString("Purchase Order Ref  " + dtPreview.Rows(0).Item("PurchaseOrder"), fontIT, Brushes.Black, xpos, ypos)
        ypos += LineHEA7
        ypos += LineHEA7

        e.Graphics.DrawString("Invoice Address:", fontA7, Brushes.Black, xpos, ypos)
        e.Graphics.DrawString("Delivery Address:", fontA7, Brushes.Black, icentre, ypos)
        ypos += LineHEA7

        ' Address columns 1 to 5 are printed in fixed order, with columns 3 and 4 sharing one
        ' line, side by side for invoice and delivery.
        e.Graphics.DrawString(semail.dtBadr.Rows(inv)(1), fontA7, Brushes.Black, xpos, ypos)
        e.Graphics.DrawString(semail.dtBadr.Rows(dRow)(1), fontA7, Brushes.Black, icentre, ypos)
        ypos += LineHEA7

        e.Graphics.DrawString(semail.dtBadr.Rows(inv)(2), fontA7, Brushes.Black, xpos, ypos)
        e.Graphics.DrawString(semail.dtBadr.Rows(dRow)(2), fontA7, Brushes.Black, icentre, ypos)
        ypos += LineHEA7

        e.Graphics.DrawString(semail.dtBadr.Rows(inv)(3) + "   " + semail.dtBadr.Rows(inv)(4), fontA7, Brushes.Black, xpos, ypos)
        e.Graphics.DrawString(semail.dtBadr.Rows(dRow)(3) + "   " + semail.dtBadr.Rows(dRow)(4), fontA7, Brushes.Black, icentre, ypos)
        ypos += LineHEA7

        e.Graphics.DrawString(semail.dtBadr.Rows(inv)(5), fontA7, Brushes.Black, xpos, ypos)
        e.Graphics.DrawString(semail.dtBadr.Rows(dRow)(5), fontA7, Brushes.Black, icentre, ypos)
        ypos += LineHEA7

        ypos += LineHEA7

        Dim extra As Integer = 0

        ' The late-bound > "" test is true for any non-empty text: column 6 is joined to column 8
        ' when present, otherwise column 8 prints alone. Both branches set extra, so this line is
        ' always followed by a line advance.
        If semail.dtBadr.Rows(inv)(6) > "" Then
            e.Graphics.DrawString(semail.dtBadr.Rows(inv)(6) + "   " + semail.dtBadr.Rows(inv)(8), fontA7, Brushes.Black, xpos, ypos)
            extra = 1
        Else
            e.Graphics.DrawString(semail.dtBadr.Rows(inv)(8), fontA7, Brushes.Black, xpos, ypos)
            extra = 1
        End If


        If semail.dtBadr.Rows(dRow)(6) > "" Then
            e.Graphics.DrawString(semail.dtBadr.Rows(dRow)(6) + "   " + semail.dtBadr.Rows(dRow)(8), fontA7, Brushes.Black, icentre, ypos)
            extra = extra + 1
        Else
            e.Graphics.DrawString(semail.dtBadr.Rows(dRow)(8), fontA7, Brushes.Black, icentre, ypos)
            extra = extra + 1
        End If

        If extra >= 1 Then
            ypos += LineHEA7
        End If

        extra = 0
        ' For columns 7 and 9 the line advances only when either address has a value. For example,
        ' an empty invoice value with a delivery value still gives extra 1 and one advance, while
        ' two empty values leave no blank gap.
        If semail.dtBadr.Rows(inv)(7) > "" Then
            e.Graphics.DrawString(semail.dtBadr.Rows(inv)(7), fontA7, Brushes.Black, xpos, ypos)
            extra = 1
        End If

        If semail.dtBadr.Rows(dRow)(7) > "" Then
            e.Graphics.DrawString(semail.dtBadr.Rows(dRow)(7), fontA7, Brushes.Black, icentre, ypos)
            extra = extra + 1
        End If

        If extra >= 1 Then
            ypos += LineHEA7
        End If

        extra = 0
        If semail.dtBadr.Rows(inv)(9) > "" Then
            e.Graphics.DrawString(semail.dtBadr.Rows(inv)(9), fontA7, Brushes.Black, xpos, ypos)
            extra = 1
        End If

        If semail.dtBadr.Rows(dRow)(9) > "" Then
            e.Graphics.DrawString(semail.dtBadr.Rows(dRow)(9), fontA7, Brushes.Black, icentre, ypos)
            extra = extra + 1
        End If

        If extra >= 1 Then
            ypos += LineHEA7
        End If

        ypos += LineHEA7
        ' Ship method and required date share one bold line, under the invoice and delivery
        ' columns.
        e.Graphics.DrawString(semail.ShipMethod, fontTR7B, Brushes.Black, xpos, ypos)
        e.Graphics.DrawString(semail.DateRequired, fontTR7B, Brushes.Black, icentre, ypos)
        ypos += LineHEIT

        Dim p1 As New Point(e.MarginBounds.Left, CInt(ypos))
        Dim P2 As New Point(e.MarginBounds.Right, CInt(ypos))

        Dim myPn As New Pen(Brushes.Black, 1)
        e.Graphics.DrawLine(myPn, p1, P2)
        ypos += LineHEA7

        ' semail.ssales is the row index into semail.dtSadr for the supplier address.
        Dim sRow = semail.ssales

        ' The supplier name is read from dtIndex at the combo box selection. With no selection
        ' (-1), the page ends after the header and the first rule, HasMorePages keeps its false
        ' default, and pc is not advanced.
        Dim account_no As Integer = cmbAccountIDs.SelectedIndex
        If account_no < 0 Then
            printFont.Dispose()
            fontIT.Dispose()
            fontTR.Dispose()
            fontA7.Dispose()
            fontTR7B.Dispose()
            fontF7.Dispose()
            myPn.Dispose()
            Exit Sub
        End If

        e.Graphics.DrawString("Supplier:   " + dtIndex.Rows(account_no)("AccountName"), fontIT, Brushes.Black, xpos, ypos)
        ypos += LineHEA7
        ypos += LineHEA7

        e.Graphics.DrawString(semail.dtSadr.Rows(sRow)(1), fontA7, Brushes.Black, xpos, ypos)
        ypos += LineHEA7

        e.Graphics.DrawString(semail.dtSadr.Rows(sRow)(2), fontA7, Brushes.Black, xpos, ypos)
        ypos += LineHEA7

        e.Graphics.DrawString(semail.dtSadr.Rows(sRow)(3) + "  " + semail.dtSadr.Rows(sRow)(4), fontA7, Brushes.Black, xpos, ypos)
        ypos += LineHEA7

        ' The supplier block is a single column, so each optional value (columns 5, 7, 9) advances
        ' the line only when it is printed.
        If semail.dtSadr.Rows(sRow)(5) > "" Then
            e.Graphics.DrawString(semail.dtSadr.Rows(sRow)(5), fontA7, Brushes.Black, xpos, ypos)
            ypos += LineHEA7
        End If

        ypos += LineHEA7

        If semail.dtSadr.Rows(sRow)(6) > "" Then
            e.Graphics.DrawString(semail.dtSadr.Rows(sRow)(6) + "   " + semail.dtSadr.Rows(sRow)(8), fontA7, Brushes.Black, xpos, ypos)
            ypos += LineHEA7
        Else
            e.Graphics.DrawString(semail.dtSadr.Rows(sRow)(8), fontA7, Brushes.Black, xpos, ypos)
            ypos += LineHEA7
        End If
        If semail.dtSadr.Rows(sRow)(7) > "" Then
            e.Graphics.DrawString(semail.dtSadr.Rows(sRow)(7), fontA7, Brushes.Black, xpos, ypos)
            ypos += LineHEA7
        End If

        If semail.dtSadr.Rows(sRow)(9) > "" Then
            e.Graphics.DrawString(semail.dtSadr.Rows(sRow)(9), fontA7, Brushes.Black, xpos, ypos)
            ypos += LineHEA7
        End If

        ypos += LineHEA7

        Dim p3 As New Point(e.MarginBounds.Left, CInt(ypos))
        Dim p4 As New Point(e.MarginBounds.Right, CInt(ypos))

        Dim myPn2 As New Pen(Brushes.Black, 2)
        e.Graphics.DrawLine(myPn2, p3, p4)
        ypos += LineHEA7

        ' Every row is scanned, not just this page's rows, so when any row has a contract number,
        ' the extra column appears on every page and the layout stays the same throughout.
        Dim blnContracts As Boolean = False
        Dim i As Integer
        For i = 0 To dtPreview.Rows.Count - 1
            If dtPreview.Rows(i)("ContractNo") > "" Then
                blnContracts = True
                Exit For
            End If
        Next

        ' Integer incre takes the rounded quotient; for example, width 650 gives 81 with eight
        ' columns and 72 with nine. Header and row offsets (+10, +80, +50, -20, +60) must match
        ' exactly. With incre 81 and no contracts, the columns sit at 0, 81, 172, 333, 383, 444,
        ' 504 and 585 from the left margin.
        Dim incre As Integer = e.MarginBounds.Right - e.MarginBounds.Left
        If blnContracts = True Then
            incre = incre / 9
        Else
            incre = incre / 8
        End If
        e.Graphics.DrawString("Order No", fontA7, Brushes.Black, xpos, ypos)
        xpos = xpos + incre

        If blnContracts = True Then
            e.Graphics.DrawString("ContractNo", fontA7, Brushes.Black, xpos, ypos)
            xpos = xpos + incre + 10
        End If

        e.Graphics.DrawString("ItemNumber", fontA7, Brushes.Black, xpos, ypos)
        xpos = xpos + incre + 10

        e.Graphics.DrawString("Description", fontA7, Brushes.Black, xpos, ypos)
        xpos = xpos + incre + 80

        e.Graphics.DrawString("Qty", fontA7, Brushes.Black, xpos, ypos)
        xpos = xpos + 50

        e.Graphics.DrawString("Unit Price", fontA7, Brushes.Black, xpos, ypos)
        xpos = xpos + incre - 20

        e.Graphics.DrawString("Unit Qty", fontA7, Brushes.Black, xpos, ypos)
        xpos = xpos + 60

        e.Graphics.DrawString("Unit Description", fontA7, Brushes.Black, xpos, ypos)
        xpos = xpos + incre

        e.Graphics.DrawString("Line Total", fontA7, Brushes.Black, xpos, ypos)

        ypos += LineHEIT

        xpos = e.MarginBounds.Left

        Dim lines As Single

        ' The row capacity is the space from ypos to 100 units above the bottom margin, divided by
        ' the row height; for example, (1050 - 100 - 500) / 16 rounds to 28 rows.
        lines = CInt((e.MarginBounds.Bottom - 100 - ypos) / LineHEIT)

        Dim rowNo As Integer
        Dim lp2 As Integer
        For lp2 = 0 To lines - 1

            ' lp is the shared index of the next row to print; the loop stops early once every row
            ' has been drawn.
            If lp = dtPreview.Rows.Count Then Exit For
            e.Graphics.DrawString(dtPreview.Rows(lp)("PurchaseOrder"), fontA7, Brushes.Black, xpos, ypos)
            xpos = xpos + incre

            If blnContracts = True Then
                e.Graphics.DrawString(dtPreview.Rows(lp)("ContractNo"), fontA7, Brushes.Black, xpos, ypos)
                xpos = xpos + incre + 10
            End If

            e.Graphics.DrawString(dtPreview.Rows(lp)("ItemNumber"), fontA7, Brushes.Black, xpos, ypos)
            xpos = xpos + incre + 10

            e.Graphics.DrawString(dtPreview.Rows(lp)("Description"), fontA7, Brushes.Black, xpos, ypos)
            xpos = xpos + incre + 80

            e.Graphics.DrawString(dtPreview.Rows(lp).Item("OrderQty").ToString, fontA7, Brushes.Black, xpos, ypos)
            xpos = xpos + 50

            ' Unit price is shown as a Decimal with two decimals and group separators.
            e.Graphics.DrawString(CType(dtPreview.Rows(lp)("UnitPrice"), Decimal).ToString("N2"), fontA7, Brushes.Black, xpos, ypos)
            xpos = xpos + incre - 20

            e.Graphics.DrawString(dtPreview.Rows(lp)("UnitQty"), fontA7, Brushes.Black, xpos, ypos)
            xpos = xpos + 60

            e.Graphics.DrawString(dtPreview.Rows(lp)("UnitDescription"), fontA7, Brushes.Black, xpos, ypos)
            xpos = xpos + incre

            ' rowNo keeps the x of the Line Total column, so the net total below lines up under
            ' it.
            rowNo = CInt(xpos)

            ' The line total is computed at print time as UnitPrice times OrderQty, late-bound,
            ' then formatted like the unit price.
            e.Graphics.DrawString((CType(dtPreview.Rows(lp)("UnitPrice") * dtPreview.Rows(lp)("OrderQty"), Decimal).ToString("N2")), fontA7, Brushes.Black, xpos, ypos)

            ypos += LineHEIT
            xpos = e.MarginBounds.Left

            lp = lp + 1
        Next

        ' When rows remain, the printing system requests another page and the next call resumes at
        ' lp.
        If lp < dtPreview.Rows.Count Then
            e.HasMorePages = True
        Else
            e.HasMorePages = False
        End If

        xpos = e.MarginBounds.Left

        ypos += LineHEA7

        Dim p5 As New Point(e.MarginBounds.Left, CInt(ypos))
        Dim p6 As New Point(e.MarginBounds.Right, CInt(ypos))

        e.Graphics.DrawLine(myPn2, p5, p6)
        ypos += LineHEA7

        ' The totals block prints only on the page where the last row was drawn; the net total
        ' comes from semail.GrandTotal rather than from summing the rows here.
        If lp = dtPreview.Rows.Count Then
            e.Graphics.DrawString("Date Printed: " + Now.ToShortDateString, fontA7, Brushes.Black, xpos, ypos)

            e.Graphics.DrawString("Net Total  " + dtIndex.Rows(account_no)("CurrencySymbol"), fontA7, Brushes.Black, rowNo - 85, ypos)
            e.Graphics.DrawString(semail.GrandTotal.ToString("N2"), fontA7, Brushes.Black, rowNo, ypos)
            ypos += LineHEIT

            Dim n2 As Integer
            ' Tax codes run across one line: the first at the left margin with the prefix, the
            ' second 150 to the right, then steps of 75. Rows past index 6 are not printed. The
            ' "####.00" format turns 20 into "20.00" and 0.5 into ".50".
            For n2 = 0 To dtAddCodes.Rows.Count - 1
                If n2 = 0 Then
                    e.Graphics.DrawString("Tax applies: " + dtAddCodes.Rows(n2)("TaxCode") + " " + Format((dtAddCodes.Rows(n2)("TaxRate")), "####.00") + "%  ", fontA7, Brushes.Black, xpos, ypos)
                ElseIf n2 = 1 Then
                    e.Graphics.DrawString(dtAddCodes.Rows(n2)("TaxCode") + " " + Format((dtAddCodes.Rows(n2)("TaxRate")), "####.00") + "%  ", fontA7, Brushes.Black, xpos + 150, ypos)
                ElseIf n2 = 2 Then
                    e.Graphics.DrawString(dtAddCodes.Rows(n2)("TaxCode") + " " + Format((dtAddCodes.Rows(n2)("TaxRate")), "####.00") + "%  ", fontA7, Brushes.Black, xpos + 225, ypos)
                ElseIf n2 = 3 Then
                    e.Graphics.DrawString(dtAddCodes.Rows(n2)("TaxCode") + " " + Format((dtAddCodes.Rows(n2)("TaxRate")), "####.00") + "%  ", fontA7, Brushes.Black, xpos + 300, ypos)
                ElseIf n2 = 4 Then
                    e.Graphics.DrawString(dtAddCodes.Rows(n2)("TaxCode") + " " + Format((dtAddCodes.Rows(n2)("TaxRate")), "####.00") + "%  ", fontA7, Brushes.Black, xpos + 375, ypos)
                ElseIf n2 = 5 Then
                    e.Graphics.DrawString(dtAddCodes.Rows(n2)("TaxCode") + " " + Format((dtAddCodes.Rows(n2)("TaxRate")), "####.00") + "%  ", fontA7, Brushes.Black, xpos + 450, ypos)
                ElseIf n2 = 6 Then
                    e.Graphics.DrawString(dtAddCodes.Rows(n2)("TaxCode") + " " + Format((dtAddCodes.Rows(n2)("TaxRate")), "####.00") + "%  ", fontA7, Brushes.Black, xpos + 525, ypos)
                End If
            Next

            ypos += LineHEIT
            ' Notes and both settings texts are drawn at a point, so they do not wrap to the page
            ' width.
            e.Graphics.DrawString(txtNotes.Text, fontA7, Brushes.Black, xpos, ypos)

            ypos += LineHEIT
            e.Graphics.DrawString(My.Settings.PurchaseOrderText, fontA7, Brushes.Black, xpos, ypos)
            ypos += LineHEIT

            e.Graphics.DrawString(My.Settings.PurchaseOrderText2, fontA7, Brushes.Black, xpos, ypos)
            ypos += LineHEIT
        End If

        xpos = e.MarginBounds.Left
        ' The footer uses fixed positions: the purchaser name sits 25 units above the bottom
        ' margin, and the account line sits on the margin itself, so it is drawn inside the margin
        ' area.
        ypos = e.MarginBounds.Bottom - 25

        e.Graphics.DrawString("Purchasing: " + My.Settings.FirstNameLastName, fontA7, Brushes.Black, xpos, ypos)

        ' incre is reused here as a third of the page width, placing the tax number 75 past that
        ' third.
        incre = (e.MarginBounds.Right - e.MarginBounds.Left) / 3
        ypos = e.MarginBounds.Bottom

        If My.Settings.RegNo > "" Then
            e.Graphics.DrawString(dtIndex.Rows(account_no)("AccountID").ToString + "   Registration No: " + My.Settings.RegNo, fontF7, Brushes.Black, xpos, e.MarginBounds.Bottom)
        Else
            e.Graphics.DrawString(dtIndex.Rows(account_no)("AccountID").ToString, fontF7, Brushes.Black, xpos, e.MarginBounds.Bottom)
        End If
        xpos += (incre + 75)

        If My.Settings.VatNo > "" Then
            e.Graphics.DrawString("Tax No:  " + My.Settings.VatNo, fontF7, Brushes.Black, xpos, ypos)
        End If

        ' pc increases once per completed page and is shown near the right margin.
        pc += 1
        e.Graphics.DrawString("Page: " + pc.ToString, fontA7, Brushes.Black, e.MarginBounds.Right - 50, ypos)
        printFont.Dispose()
        fontIT.Dispose()
        fontTR.Dispose()
        fontA7.Dispose()
        fontTR7B.Dispose()
        fontF7.Dispose()
        myPn.Dispose()
        myPn2.Dispose()

    End Sub
End Class
