#Region "Imports"

Imports System.IO
Imports System.Drawing

Imports SharedFunctions
Imports Siberix.PDF
Imports Siberix.Drawing
Imports Siberix.Drawing.Layout
Imports Siberix.Drawing.Layout.Table
Imports Siberix.Drawing.Layout.Text
Imports Siberix.Drawing.Layout.Images


#End Region


Partial Public Class stock_transfer_page
    Inherits System.Windows.Controls.Page

#Region "Generate Pdf"
    Private Function SaveAsPDF() As Boolean
        Dim ms As System.IO.MemoryStream = Nothing
        Dim Getimage As System.Drawing.Image = Nothing
        Try
            ' The file name is made of the branch name with its whitespace removed, the transfer
            ' reference, the year, the short month name and the day. Two runs on the same day for
            ' the same branch and reference give the same name.
            Dim n As String = "Debit_Stock_" & StripWhiteSpace.stripped(cmbBranchName.SelectedItem) & "_" & trRef & "_" & Microsoft.VisualBasic.Now.Year.ToString & "_" & glPeriods.returnMonthNameShort(Now.Month).ToString & "_" & Now.Day.ToString
            n = SharedFunctions.safeFileName.clean(n)

            'Create a new document
            Dim doc As New Document()
            'Set PDF compression and encoding
            doc.Options.Compress = True
            doc.Options.Encode = True
            'Set PDF info 
            doc.Info.Title = "Stock Debit Note"
            doc.Info.Author = My.Settings.AccountName
            doc.Info.Creator = "PMS Inventory and Production Systems (www.inventory-vendor.example)"


            'set styles to be used
            Dim styleHeader As New Style()
            styleHeader.Font = New Font("Times New Roman", 14, FontStyle.Bold)
            styleHeader.Brush = New SolidBrush(Color.Black)

            Dim styleLabel As New Style()
            styleLabel.Font = New Font("Arial", 10, FontStyle.Regular)
            styleLabel.Brush = New SolidBrush(Color.DarkBlue)

            Dim styleGridText As New Style()
            styleGridText.Font = New Font("Arial", 8)
            styleGridText.Brush = New SolidBrush(Color.Black)

            Dim styleDataText As New Style()
            styleDataText.Font = New Font("Arial", 7, FontStyle.Bold)
            styleDataText.Brush = New SolidBrush(Color.Black)
            '-------------------------------------------------------------------
            'inventory items datagrid
            Dim table As Siberix.Drawing.Layout.Table.Table = Nothing
            Dim row As Siberix.Drawing.Layout.Table.Row = Nothing
            Dim cell As Siberix.Drawing.Layout.Table.Cell = Nothing
            'text paragraph
            Dim textH As Siberix.Drawing.Layout.Text.Text = Nothing
            '----------
            'add the first new page 
            Dim page As Siberix.PDF.Page = doc.Pages.AddPage()
            '-------------------------------------------------------------------------------
            'company Logo and date absolute block

            page.Graphics.Brush = New SolidBrush(Color.FromArgb(250, 250, 250))
            page.Graphics.Pen = New Pen(Color.Black)
            ' This box frames the name, logo, address and reference block. Its text starts at top
            ' 45, inside the box.
            page.Graphics.DrawRoundRect(20F, 35F, 570F, 150F, 5, 5, PaintMode.FillWithBorder)

            textH = New Siberix.Drawing.Layout.Text.Text()
            textH.Style = styleHeader
            textH.AddContent(My.Settings.AccountName & vbCr)

            'business heading

            Dim data As New DataTable
            Dim bse As New Bse
            data = bse.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy

            ' The logo is drawn only when a row is returned and its Logo value is not DBNull.
            ' Otherwise the header has only text.
            If data.Rows.Count > 0 Then
                If Not IsDBNull(data.Rows(0)("Logo")) Then
                    Dim imageBytes As Byte()

                    imageBytes = data.Rows(0)("Logo")


                    ms = New System.IO.MemoryStream(imageBytes)
                    ms.Position = 0
                    Getimage = System.Drawing.Image.FromStream(ms)
                    page.Graphics.DrawImage(Getimage, 75, 400, 45, Getimage.Width, Getimage.Height)
                End If
            End If 'end company logo  

            ' The account name above uses the header style, and from here on the address lines use
            ' the smaller grid style.
            textH.Style = styleGridText
            textH.AddContent(vbCr)


            textH.AddContent(dtcompanyLoc.Rows(shippingAdr)(1))
            textH.AddContent(vbCr)
            textH.AddContent(dtcompanyLoc.Rows(shippingAdr)(2))
            textH.AddContent(vbCr)
            'supply add address
            textH.AddContent(dtcompanyLoc.Rows(shippingAdr)(3) + "  " + dtcompanyLoc.Rows(shippingAdr)(4))
            textH.AddContent(vbCr)
            ' Optional address lines are printed only when they are not empty, and empty ones
            ' leave no blank line.
            If dtcompanyLoc.Rows(shippingAdr)(5) > "" Then
                textH.AddContent(dtcompanyLoc.Rows(shippingAdr)(5))
                textH.AddContent(vbCr)
            End If
            textH.AddContent(vbCr)
            ' Field 6 is printed together with field 8 on one line, but only when field 6 is not
            ' empty. Field 8 is not printed on its own.
            If dtcompanyLoc.Rows(shippingAdr)(6) > "" Then
                textH.AddContent(dtcompanyLoc.Rows(shippingAdr)(6) + "   " + dtcompanyLoc.Rows(shippingAdr)(8))
                textH.AddContent(vbCr)
            End If
            ' Field 9 is always printed, after field 7 when field 7 is not empty and by itself
            ' when it is.
            If dtcompanyLoc.Rows(shippingAdr)(7) > "" Then
                textH.AddContent(dtcompanyLoc.Rows(shippingAdr)(7) + "     " + dtcompanyLoc.Rows(shippingAdr)(9))
            Else
                textH.AddContent(dtcompanyLoc.Rows(shippingAdr)(9))
            End If

            textH.AddContent(vbCr)

            textH.AddContent(vbCr)
            '--------------------------------------------------------------

            textH.Alignment = Siberix.Drawing.Layout.TextAlignment.Left

            ' The style is given here as well, so this line does not depend on the style set
            ' earlier.
            textH.AddContent("Stock Debit Note: " & trRef.ToString & "          Date: " & Microsoft.VisualBasic.Now.ToShortDateString, styleGridText)
            textH.AddContent(vbCr)

            textH.AddContent(vbCr)
            ' The width must be set before Measure, so that text wraps inside the 570-point box
            ' drawn at left 20.
            textH.Width = 570
            textH.Measure(page.Graphics)
            textH.Left = 25
            textH.Top = 45
            textH.Draw(page.Graphics)
            '###########################################################################

            '##########################################################################
            'fill table for the debited items 
            'datagrid block
            page.Graphics.DrawRoundRect(20, 175, 570, 30, 5, 5, PaintMode.FillWithBorder)

            textH = New Siberix.Drawing.Layout.Text.Text()
            textH.Interval = 2
            textH.Style = styleGridText
            ' The label style is used for this line only, while the text's own style stays the
            ' grid style.
            textH.AddContent("Transfer To:   " + cmbBranchName.SelectedItem, styleLabel)
            textH.AddContent(vbCr)
            textH.Spacings.Bottom = 20
            textH.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
            textH.Width = 570
            textH.Measure(page.Graphics)
            textH.Left = 25
            textH.Top = 185
            textH.Draw(page.Graphics)

            '------------------------------------------------------------
            'set first page grid sixe so text does not go into footer
            Dim Pagebreak As Single = 700
            Dim first As Boolean = True
            ' While newpage is True, the next pass creates a new table with its header row. It is
            ' set back to True after each page break, so every page repeats the column headings.
            Dim newpage As Boolean = True
            Dim ctr As Integer = 0
            Dim msg As String = ""
            For ctr = 0 To dtDebits.Rows.Count - 1
                If (newpage) Then

                    ' Creates a new table object.
                    table = New Siberix.Drawing.Layout.Table.Table()
                    table.Borders = New Borders(0.5, Color.Black, Drawing2D.DashStyle.Solid)
                    table.CellPaddings = New Paddings(5)
                    ' Border settings for cells.
                    table.CellBorders = New Borders(0.5, Color.Black, Drawing2D.DashStyle.Solid)
                    table.Left = 20
                    ' The first table starts at 207.5, just below the "Transfer To" box that spans
                    ' 175 to 205. Tables on later pages start at 45, because nothing is drawn
                    ' above them.
                    If (first) Then
                        table.Top = 207.5
                        first = False
                    Else
                        table.Top = 45
                    End If
                    ' Adds a new line to the table.
                    row = table.AddRow()
                    cell = row.AddCell()
                    cell.WidthPercentage = 8
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    ' Adds a new text element to the cell.
                    textH = cell.AddText()

                    ' Adds a content and applies a style to the text.
                    textH.Style = styleGridText
                    textH.AddContent("ItemNumber")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    '---
                    cell = row.AddCell()
                    cell.WidthPercentage = 9
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    ' Adds a new text element to the cell.
                    textH = cell.AddText()

                    ' Adds a content and applies a style to the text.
                    textH.Style = styleGridText
                    textH.AddContent("Description")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    '------------------------
                    cell = row.AddCell()
                    cell.WidthPercentage = 9
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    ' Adds a new text element to the cell.
                    textH = cell.AddText()

                    ' Adds a content and applies a style to the text.
                    textH.Style = styleGridText
                    textH.AddContent("Description2")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    '--------------------------------------------------------------------
                    cell = row.AddCell()
                    cell.WidthPercentage = 4
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    ' Adds a new text element to the cell.
                    textH = cell.AddText()

                    ' Adds a content and applies a style to the text.
                    textH.Style = styleGridText
                    textH.AddContent("Qty")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    '--------------------------------------------------------
                    cell = row.AddCell()
                    cell.WidthPercentage = 9
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    ' Adds a new text element to the cell.
                    textH = cell.AddText()

                    ' Adds a content and applies a style to the text.
                    textH.Style = styleGridText
                    textH.AddContent("Warehouse")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    '---
                    cell = row.AddCell()
                    cell.WidthPercentage = 9
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    ' Adds a new text element to the cell.
                    textH = cell.AddText()

                    ' Adds a content and applies a style to the text.
                    textH.Style = styleGridText
                    textH.AddContent("Location")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    '---
                    cell = row.AddCell()
                    cell.WidthPercentage = 9
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    ' Adds a new text element to the cell.
                    textH = cell.AddText()

                    ' Adds a content and applies a style to the text.
                    textH.Style = styleGridText
                    textH.AddContent("Lot Reference")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    '-----
                    If chkShowCosts.IsChecked Then
                        cell = row.AddCell()
                        cell.WidthPercentage = 6
                        cell.BackColor = Color.FromArgb(250, 250, 250)
                        ' Adds a new text element to the cell.
                        textH = cell.AddText()

                        ' Adds a content and applies a style to the text.
                        textH.Style = styleGridText
                        textH.AddContent("Unit Cost")
                        cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    End If
                    '---
                    cell = row.AddCell()
                    cell.WidthPercentage = 4
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    ' Adds a new text element to the cell.
                    textH = cell.AddText()

                    ' Adds a content and applies a style to the text.
                    textH.Style = styleGridText
                    textH.AddContent("Stock Unit")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    '--
                    cell = row.AddCell()
                    cell.WidthPercentage = 9
                    cell.BackColor = Color.FromArgb(250, 250, 250)
                    ' Adds a new text element to the cell.
                    textH = cell.AddText()

                    ' Adds a content and applies a style to the text.
                    textH.Style = styleGridText
                    textH.AddContent("Unit Description")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    '---
                    newpage = False
                End If

                row = table.AddRow()
                cell = row.AddCell()
                cell.WidthPercentage = 8
                cell.BackColor = Color.White
                ' Adds a new text element to the cell.
                textH = cell.AddText()
                ' Adds a content and applies a style to the text.
                textH.Style = styleGridText
                textH.AddContent(dtDebits.Rows(ctr)("ItemNumber"))
                textH.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                '---
                cell = row.AddCell()
                cell.WidthPercentage = 9
                cell.BackColor = Color.White
                ' Adds a new text element to the cell.
                textH = cell.AddText()
                ' Adds a content and applies a style to the text.
                textH.Style = styleGridText
                textH.AddContent(dtDebits.Rows(ctr)("Description"))
                textH.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                '-
                cell = row.AddCell()
                cell.WidthPercentage = 9
                cell.BackColor = Color.White
                ' Adds a new text element to the cell.
                textH = cell.AddText()
                ' Adds a content and applies a style to the text.
                textH.Style = styleGridText
                textH.AddContent(dtDebits.Rows(ctr)("Description2"))
                textH.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                '---
                cell = row.AddCell()
                cell.WidthPercentage = 4
                cell.BackColor = Color.White
                ' Adds a new text element to the cell.
                textH = cell.AddText()
                ' Adds a content and applies a style to the text.
                textH.Style = styleGridText
                textH.AddContent(CStr(dtDebits.Rows(ctr)("Qty")))
                textH.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                '---
                cell = row.AddCell()
                cell.WidthPercentage = 9
                cell.BackColor = Color.White
                ' Adds a new text element to the cell.
                textH = cell.AddText()
                ' Adds a content and applies a style to the text.
                textH.Style = styleGridText
                textH.AddContent(CStr(dtDebits.Rows(ctr)("Warehouse")))
                textH.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                '---
                cell = row.AddCell()
                cell.WidthPercentage = 9
                cell.BackColor = Color.White
                ' Adds a new text element to the cell.
                textH = cell.AddText()
                ' Adds a content and applies a style to the text.
                textH.Style = styleGridText
                textH.AddContent(CStr(dtDebits.Rows(ctr)("Location")))
                textH.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                '---
                cell = row.AddCell()
                cell.WidthPercentage = 9
                cell.BackColor = Color.White
                ' Adds a new text element to the cell.
                textH = cell.AddText()
                ' Adds a content and applies a style to the text.
                textH.Style = styleGridText
                textH.AddContent(dtDebits.Rows(ctr)("LotReference"))
                textH.Alignment = Siberix.Drawing.Layout.TextAlignment.Left
                '---
                If chkShowCosts.IsChecked Then
                    cell = row.AddCell()
                    cell.WidthPercentage = 6
                    cell.BackColor = Color.White
                    ' Adds a new text element to the cell.
                    textH = cell.AddText()
                    ' Adds a content and applies a style to the text.
                    textH.Style = styleGridText
                    ' "####.00" always gives two decimals and no leading zero. For example, 12.5
                    ' becomes "12.50", 1234.567 becomes "1234.57" and 0.5 becomes ".50".
                    textH.AddContent(Format(dtDebits.Rows(ctr)("UnitCost"), "####.00"))
                    textH.Alignment = Siberix.Drawing.Layout.TextAlignment.Right
                End If
                '------------
                cell = row.AddCell()
                cell.WidthPercentage = 4
                cell.BackColor = Color.White
                ' Adds a new text element to the cell.
                textH = cell.AddText()
                ' Adds a content and applies a style to the text.
                textH.Style = styleGridText
                textH.AddContent(CStr(dtDebits.Rows(ctr)("StockUnit")))
                textH.Alignment = Siberix.Drawing.Layout.TextAlignment.Right
                '--------------------
                cell = row.AddCell()
                cell.WidthPercentage = 9
                cell.BackColor = Color.White
                ' Adds a new text element to the cell.
                textH = cell.AddText()
                ' Adds a content and applies a style to the text.
                textH.Style = styleGridText
                textH.AddContent(dtDebits.Rows(ctr)("UnitDescription"))
                textH.Alignment = Siberix.Drawing.Layout.TextAlignment.Right

                ' The layout is dropped and measured again at width 570, so that Height includes
                ' the row just added before it is checked against the page break.
                table.DropLayout()
                table.Width = 570
                table.Measure(page.Graphics)
                ' After each added row the table is re-measured, and 60 points are kept below it
                ' so the grid stays clear of the footer drawn at page height minus 20. If that
                ' limit of 700 is passed, the row is taken back out, the table is drawn without
                ' it, and a new page is started.
                If table.Top + table.Height + 60 > Pagebreak Then

                    ' Stepping the loop counter back makes Next return to the same data row, so
                    ' the removed row is added again as the first row of the next page's table.
                    ctr = ctr - 1
                    table.Rows.Remove(table.Rows.Size - 1)

                    table.DropLayout()
                    table.Width = 570
                    table.Measure(page.Graphics)
                    table.Draw(page.Graphics)

                    page = doc.Pages.AddPage()
                    newpage = True
                End If
            Next
            ' The last table is drawn only here, after the loop. With no rows in dtDebits, table
            ' is still Nothing, so this throws, and the Catch returns False.
            table.Draw(page.Graphics)
            '---------------------------------------------------------------------------------
            Dim ybottom As Integer = table.Top + table.Height + 5
            page.Graphics.Font = New Font("Arial", 7)
            page.Graphics.Brush = New SolidBrush(Color.Black)
            If chkShowCosts.IsChecked Then
                ' The total shares the "####.00" format of the unit costs, and it is printed only
                ' when costs are shown.
                page.Graphics.DrawString(20, ybottom, "Note: " & txtNotes.Text & "   Total value: " & My.Settings.CurrencySymbol & " " & Format(findValue(), "####.00"))
            Else
                page.Graphics.DrawString(20, ybottom, "Note: " & txtNotes.Text)
            End If
            '###########################################################################
            '-----------------------------------------------

            '--------------------------------------------------------
            'add footer


            Dim i As Integer = 0
            ' Pages are counted only after all grid pages exist, so "Page i of n" is correct on
            ' every page. The footer is drawn on every page, not just the last.
            Dim pageCount = doc.Pages.Content.Size
            While i < pageCount
                page = doc.Pages.Content(i)

                ' Calculates the offset of the page center.
                Dim center As Integer = page.Width / 3

                ' i is increased before drawing, so the page numbers printed start at 1.
                i = i + 1

                page.Graphics.Font = New Font("Arial", 7)
                page.Graphics.Brush = New SolidBrush(Color.Black)
                ' Registration and tax numbers are printed only when their settings are not empty.
                If My.Settings.RegNo > "" Then
                    page.Graphics.DrawString(50, page.Height - 20, "Reg No: " & My.Settings.RegNo)
                End If
                If My.Settings.VatNo > "" Then
                    ' The tax number goes one third of the page width plus 100 from the left, with
                    ' the registration number at 50 and the page number 80 from the right edge.
                    page.Graphics.DrawString(center + 100, page.Height - 20, "Tax No:  " & My.Settings.VatNo)
                End If
                page.Graphics.DrawString(page.Width - 80, page.Height - 20, "Page " & (i).ToString & " of " & pageCount.ToString)

                ' Each page is flushed after its footer text is drawn.
                page.Graphics.Flush()
            End While
            '-------------------------------------------------------

            fullPath = filepath & "\" & n & ".pdf"
            ' FileMode.Create replaces any file that already has this name.
            Dim fileStream As New System.IO.FileStream(fullPath, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            Try
                doc.Generate(fileStream)
                lblPDFfilename.Text = n & ".pdf"
            Finally
                fileStream.Close()
            End Try
        Catch ex As Exception
            ' Any error while building or saving is logged, and the method returns False. True is
            ' returned only after the file has been written.
            Dim msg As String = Me.Title & " , Error  - unable to generate pdf  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Return False
        Finally
            If Getimage IsNot Nothing Then Getimage.Dispose()
            If ms IsNot Nothing Then ms.Dispose()
        End Try

        Return True
    End Function


#End Region


End Class
