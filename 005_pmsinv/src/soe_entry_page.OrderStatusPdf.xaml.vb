' Builds a PDF sales-order status report from the rows now in the acknowledged-orders grid, for
' either the selected account or all customers, and saves it under filePath. A header box is drawn
' first, holding the company name, the logo and the sender address from dtBadr row adrFr. For a
' single customer a second box follows with the delivery address from dtLocations row adrTo. The
' grid rows are then laid out in tables that are re-measured after every row and carried onto a
' new page when too tall. Footers are drawn on every page last, then the file is written and its
' name shown in lblPDFfilename.
Imports System.Data.SqlClient

Partial Public Class soe_entry_page

    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Returns True once the file is written, and False when no account is selected or any step
    ''' throws; failures are logged through ErrorMsgWrite rather than rethrown.
    ''' </summary>
    Private Function OrderStatusPDF() As Boolean
        ' Declared before the Try so the Finally block can dispose them only after doc.Generate
        ' has run; an image made by Image.FromStream needs its stream kept open for as long as the
        ' image is used.
        Dim ms As System.IO.MemoryStream = Nothing
        Dim img As System.Drawing.Image = Nothing
        Try

            Dim AcctName As String = "" 'used to generate the filename

            Dim acctRow As Integer = cmbAccountIDs.SelectedIndex ' row index into dtIndex
            ' With no account selected, Exit Function returns False and no file is made. This
            ' check is skipped when all customers is ticked.
            If acctRow < 0 AndAlso Not chkAllCust.IsChecked Then Exit Function

            If Not chkAllCust.IsChecked Then
                AcctName = SharedFunctions.StripWhiteSpace.stripped(dtIndex.Rows(acctRow).Item("AccountName")) 'strip out leading and trailing spaces to get just the 'core' supplier name
                ' Caps the account part of the file name, so a 30-character account name keeps
                ' only its first 25 characters.
                If AcctName.Length > 25 Then
                    AcctName = AcctName.Substring(0, 25)
                End If
            Else
                ' The leading space is passed into fileName through safeFileName.clean just like a
                ' real account name.
                AcctName = " All Customers"
            End If

            Dim fileName As String
            ' The day is not zero-padded, so the 5th gives "5". There is no time part, so a second
            ' report for the same account on the same day gets the same name and FileMode.Create
            ' below overwrites the first.
            fileName = "OrderStatus" & "-" & SharedFunctions.safeFileName.clean(AcctName) & "-" & Now.Year.ToString & "-" & SharedFunctions.glPeriods.returnMonthNameShort(Now.Month).ToString() & "-" & Now.Day.ToString

            Dim doc As New Siberix.PDF.Document()

            doc.Options.Compress = True 'important to compress these files to reduce file size
            doc.Options.Encode = True 'important to embed fonts in these files (NOT DEFAULT SETTING)
            doc.Info.Title = "SalesOrderStatus"
            doc.Info.Author = My.Settings.AccountName
            doc.Info.Creator = "PMS Inventory and Production Systems (www.rendabex-systems.example)"

            'defines a couple of text styles

            Dim TitleStyle As New Siberix.Drawing.Layout.Style 'used for title of doc
            TitleStyle.Font = New System.Drawing.Font("Times New Roman", 16, System.Drawing.FontStyle.Bold)
            TitleStyle.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

            Dim AcctInfoStyle As New Siberix.Drawing.Layout.Style 'used for account name and address
            AcctInfoStyle.Font = New System.Drawing.Font("Arial", 10, System.Drawing.FontStyle.Regular)
            AcctInfoStyle.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.DarkBlue)


            Dim Mystyle As New Siberix.Drawing.Layout.Style 'used for body of the text
            Mystyle.Font = New System.Drawing.Font("Arial", 7)
            Mystyle.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

            Dim BoldStyle As New Siberix.Drawing.Layout.Style 'used for body of the text
            BoldStyle.Font = New System.Drawing.Font("Arial", 7, System.Drawing.FontStyle.Bold)
            BoldStyle.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

            ' These layout objects are reassigned again and again while building the header text,
            ' the customer box and each table row and cell.
            Dim table As Siberix.Drawing.Layout.Table.Table = Nothing
            Dim row As Siberix.Drawing.Layout.Table.Row = Nothing
            Dim cell As Siberix.Drawing.Layout.Table.Cell = Nothing

            Dim text As Siberix.Drawing.Layout.Text.Text = Nothing

            'Create the document pages...
            Dim page As Siberix.PDF.Page = doc.Pages.AddPage

            ' Off-white fill and black pen are set once and reused by the customer box below; the
            ' header box spans y 35 to 175.
            page.Graphics.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(250, 250, 250)) 'just outside of white
            page.Graphics.Pen = New System.Drawing.Pen(System.Drawing.Color.Black)
            page.Graphics.DrawRoundRect(20, 35, 570, 140, 5, 5, Siberix.Drawing.PaintMode.FillStroke)

            text = New Siberix.Drawing.Layout.Text.Text()
            text.Style = TitleStyle

            ' The company name is added while TitleStyle is the text's style; the address lines
            ' after it are added once the style is switched to Mystyle.
            text.AddContent(My.Settings.AccountName & vbCr)

            Dim myLogoData As New DataTable
            Dim myBSE As New Bse

            ' Only the first returned row is used, and a missing row or a DBNull Logo simply
            ' leaves the header without an image.
            myLogoData = myBSE.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy

            If myLogoData.Rows.Count > 0 Then
                If Not IsDBNull(myLogoData.Rows(0).Item("Logo")) Then
                    Dim imageBytes As Byte() = CType(myLogoData.Rows(0).Item("Logo"), Byte())
                    ms = New System.IO.MemoryStream(imageBytes)
                    ms.Position = 0
                    img = System.Drawing.Image.FromStream(ms)
                    page.Graphics.DrawImage(img, 75, 385, 45, img.Width, img.Height)
                End If
            End If

            text.Style = Mystyle

            ' Columns 1 to 4 of the sender row are the address lines, with columns 3 and 4 joined
            ' by two spaces on one line.
            text.AddContent(dtBadr.Rows(adrFr).Item(1))
            text.AddContent(vbCr)
            text.AddContent(dtBadr.Rows(adrFr).Item(2))
            text.AddContent(vbCr)
            text.AddContent(dtBadr.Rows(adrFr).Item(3) + "  " + dtBadr.Rows(adrFr).Item(4))
            text.AddContent(vbCr)
            ' The `> ""` test adds column 5 only when it has text, so an empty value leaves no
            ' blank line.
            If dtBadr.Rows(adrFr).Item(5) > "" Then
                text.AddContent(dtBadr.Rows(adrFr).Item(5))
                text.AddContent(vbCr)
            End If

            text.AddContent(vbCr)

            ' Column 6 shares a line with column 8 when it has text; otherwise column 8 stands
            ' alone. Columns 7 and 9 follow the same rule below.
            If dtBadr.Rows(adrFr).Item(6) > "" Then
                text.AddContent(dtBadr.Rows(adrFr).Item(6) + "   " + dtBadr.Rows(adrFr).Item(8))
                text.AddContent(vbCr)
            Else
                text.AddContent(dtBadr.Rows(adrFr).Item(8))
                text.AddContent(vbCr)
            End If

            If dtBadr.Rows(adrFr).Item(7) > "" Then
                text.AddContent(dtBadr.Rows(adrFr).Item(7) + "   " + dtBadr.Rows(adrFr).Item(9))
                text.AddContent(vbCr)
            Else
                text.AddContent(dtBadr.Rows(adrFr).Item(9))
                text.AddContent(vbCr)
            End If
            text.AddContent(vbCr)
            text.Alignment = Siberix.Drawing.Layout.TextAlignment.Near

            If Not chkAllCust.IsChecked Then
                text.AddContent("Sales Order Status  " + "  Date: ", AcctInfoStyle)
                text.AddContent(vbCr)
            Else
                text.AddContent("Sales Order Status - All Customers ", AcctInfoStyle)
                text.AddContent(vbCr)
            End If

            text.AddContent("Date: " + Now.ToLongDateString, Mystyle)
            text.AddContent(vbCr)

            ' The width matches the 570-wide box, and Measure must run before Draw so the layout
            ' is known; Top 45 sits 10 points inside the box's top edge at 35.
            text.Width = 570
            text.Measure(page.Graphics)

            text.Left = 25
            text.Top = 45

            text.Draw(page.Graphics)

            ' Only a single customer gets the second box, because with all customers ticked
            ' acctRow may be -1 and there is no one address to show.
            If Not chkAllCust.IsChecked Then
                ' This box runs from y 175 to 275, directly under the header box that ends at 175.
                page.Graphics.DrawRoundRect(20, 175, 570, 100, 5, 5, Siberix.Drawing.PaintMode.FillStroke)

                text = New Siberix.Drawing.Layout.Text.Text()
                text.Style = Mystyle
                text.Interval = 2

                ' Uses the full account name, not the 25-character AcctName cut down for the file
                ' name.
                text.AddContent("Customer : " + dtIndex.Rows(acctRow).Item("AccountName"), AcctInfoStyle)
                text.AddContent(vbCr)

                text.Style = Mystyle

                text.AddContent(dtLocations.Rows(adrTo).Item(1))
                text.AddContent(vbCr)
                text.AddContent(dtLocations.Rows(adrTo).Item(2))
                text.AddContent(vbCr)
                text.AddContent(dtLocations.Rows(adrTo).Item(3) + "  " + dtLocations.Rows(adrTo).Item(4))
                text.AddContent(vbCr)
                text.AddContent(dtLocations.Rows(adrTo).Item(5))
                text.AddContent(vbCr)

                ' Unlike the sender block, columns 6 and 8 are either/or here: column 8 appears
                ' only when column 6 is empty.
                If dtLocations.Rows(adrTo).Item(6) > "" Then
                    text.AddContent(dtLocations.Rows(adrTo).Item(6))
                    text.AddContent(vbCr)
                Else
                    text.AddContent(dtLocations.Rows(adrTo).Item(8))
                    text.AddContent(vbCr)
                End If

                ' The "email: " label is added only when column 9 has text, so an empty address
                ' stays blank instead of printing a bare label.
                Dim emvar As String = dtLocations.Rows(adrTo).Item(9)
                If emvar > "" Then
                    emvar = "email: " + emvar
                End If

                If dtLocations.Rows(adrTo).Item(7) > "" Then
                    text.AddContent(dtLocations.Rows(adrTo).Item(7) + "    " + emvar)
                    text.AddContent(vbCr)
                Else
                    text.AddContent(emvar)
                    text.AddContent(vbCr)
                End If
                text.Spacings.Bottom = 10

                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Near
                ' Half the box width, so the customer block fills only its left half.
                text.Width = 280

                text.Measure(page.Graphics)
                text.Left = 25
                text.Top = 182
                text.Draw(page.Graphics)

            End If

            Dim theadr As String

            Dim firstLine As Boolean = True
            ' A table may grow only while its top plus height plus a 60-point margin stays within
            ' 700. On a first page for one customer (top 277.5) that leaves 362.5 points for the
            ' table; on a continuation page (top 45) it leaves 595.
            Dim pageheight As Single = 700
            Dim newpage As Boolean = True

            ' Both flags come from a scan of every grid row before any table is built, so the
            ' ContractNo and CustomerRef columns appear on every page or on none and headers
            ' always line up with data cells.
            Dim hasContract As Boolean = False
            Dim hasCustRef As Boolean = False

            For i As Integer = 0 To dgvAcknowledgedOrders.Rows.Count - 1
                If dgvAcknowledgedOrders.Rows(i).Cells("ContractNo").Value > "" Then
                    hasContract = True
                End If
                If dgvAcknowledgedOrders.Rows(i).Cells("CustomerRef").Value > "" Then
                    hasCustRef = True
                End If

            Next

            Dim r As Integer = 0
            theadr = ""
            ' Holds the last customer ref printed, so a run of equal refs shows the value once and
            ' blanks after it: refs A, A, B print as A, blank, B.
            Dim Cref1 As String = ""

            For r = 0 To dgvAcknowledgedOrders.Rows.Count - 1
                ' Saved so that if this row is pulled back for the next page, Cref1 can be
                ' restored and the moved row is compared against the same earlier ref again.
                Dim prevCref As String = Cref1
                ' newpage starts True, so the first pass builds the first table; it is set True
                ' again after each page break.
                If newpage Then

                    table = New Siberix.Drawing.Layout.Table.Table()
                    table.Borders = New Siberix.Drawing.Layout.Borders(0.5F, System.Drawing.Color.Black, System.Drawing.Drawing2D.DashStyle.Solid)
                    table.CellPaddings = New Siberix.Drawing.Layout.Paddings(5)
                    table.CellBorders = New Siberix.Drawing.Layout.Borders(0.5F, System.Drawing.Color.Black, System.Drawing.Drawing2D.DashStyle.Solid)
                    table.Left = 20
                    ' On the first page the table starts 2.5 points under the customer box (bottom
                    ' 275), or under the header box (bottom 175) when that box is not drawn; later
                    ' pages start at 45.
                    If firstLine Then
                        If chkAllCust.IsChecked Then
                            table.Top = 277.5 - 100
                        Else
                            table.Top = 277.5
                        End If
                        firstLine = False
                    Else
                        table.Top = 45
                    End If

                    ' header row
                    row = table.AddRow()

                    ' Header cells are added in the order WorkOrder, optional ContractNo, optional
                    ' CustomerRef, Item, Description, Qty, Date Required, Status, Ack Date, and
                    ' the data cells below must keep the same order and widths.
                    cell = row.AddCell

                    cell.WidthPercentage = 9
                    cell.BackColor = System.Drawing.Color.FromArgb(250, 250, 250)
                    text = cell.AddText
                    text.Style = Mystyle
                    text.AddContent("WorkOrder")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle

                    If hasContract Then

                        cell = row.AddCell

                        cell.WidthPercentage = 9
                        cell.BackColor = System.Drawing.Color.FromArgb(250, 250, 250)
                        text = cell.AddText
                        text.Style = Mystyle
                        text.AddContent("ContractNo")
                        cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle

                    End If

                    If hasCustRef Then

                        cell = row.AddCell

                        cell.WidthPercentage = 9
                        cell.BackColor = System.Drawing.Color.FromArgb(250, 250, 250)
                        text = cell.AddText
                        text.Style = Mystyle
                        text.AddContent("CustomerRef")
                        cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle

                    End If

                    cell = row.AddCell

                    cell.WidthPercentage = 10
                    cell.BackColor = System.Drawing.Color.FromArgb(250, 250, 250)
                    text = cell.AddText
                    text.Style = Mystyle
                    text.AddContent("Item")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle

                    cell = row.AddCell

                    cell.WidthPercentage = 20
                    cell.BackColor = System.Drawing.Color.FromArgb(250, 250, 250)
                    text = cell.AddText
                    text.Style = Mystyle
                    text.AddContent("Description")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle


                    cell = row.AddCell

                    cell.WidthPercentage = 5
                    cell.BackColor = System.Drawing.Color.FromArgb(250, 250, 250)
                    text = cell.AddText
                    text.Style = Mystyle
                    text.AddContent("Qty")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle

                    cell = row.AddCell

                    cell.WidthPercentage = 9
                    cell.BackColor = System.Drawing.Color.FromArgb(250, 250, 250)
                    text = cell.AddText
                    text.Style = Mystyle
                    text.AddContent("Date Required")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle

                    cell = row.AddCell

                    cell.WidthPercentage = 8
                    cell.BackColor = System.Drawing.Color.FromArgb(250, 250, 250)
                    text = cell.AddText
                    text.Style = Mystyle
                    text.AddContent("Status")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle

                    cell = row.AddCell

                    cell.WidthPercentage = 9
                    cell.BackColor = System.Drawing.Color.FromArgb(250, 250, 250)
                    text = cell.AddText
                    text.Style = Mystyle
                    text.AddContent("Ack Date")
                    cell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle

                    newpage = False

                End If

                ' One table row per grid row, filled from the grid columns WorkOrderID,
                ' ContractNo, CustomerRef, ItemNumber, Description, OrderQty, DateRequired, Status
                ' and AckDate.
                row = table.AddRow

                cell = row.AddCell

                cell.WidthPercentage = 9
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = Mystyle
                text.AddContent(Me.dgvAcknowledgedOrders.Rows(r).Cells("WorkOrderID").Value)
                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Near
                If hasContract Then

                    cell = row.AddCell

                    cell.WidthPercentage = 9
                    cell.BackColor = System.Drawing.Color.White
                    text = cell.AddText
                    text.Style = Mystyle
                    text.AddContent(Me.dgvAcknowledgedOrders.Rows(r).Cells("ContractNo").Value)
                    text.Alignment = Siberix.Drawing.Layout.TextAlignment.Near

                End If

                If hasCustRef Then

                    cell = row.AddCell

                    cell.WidthPercentage = 9
                    cell.BackColor = System.Drawing.Color.White
                    text = cell.AddText
                    text.Style = Mystyle

                    ' Prints the ref only when it differs from the last one printed, then
                    ' remembers it; a repeat gets an empty cell.
                    If Cref1 <> dgvAcknowledgedOrders.Rows(r).Cells("CustomerRef").Value Then

                        text.AddContent(dgvAcknowledgedOrders.Rows(r).Cells("CustomerRef").Value)
                        Cref1 = dgvAcknowledgedOrders.Rows(r).Cells("CustomerRef").Value
                    Else
                        text.AddContent("")
                    End If


                    text.Alignment = Siberix.Drawing.Layout.TextAlignment.Center

                End If

                cell = row.AddCell

                cell.WidthPercentage = 10
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = Mystyle
                text.AddContent(dgvAcknowledgedOrders.Rows(r).Cells("ItemNumber").Value)
                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Near

                cell = row.AddCell

                cell.WidthPercentage = 20
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = Mystyle
                text.AddContent(dgvAcknowledgedOrders.Rows(r).Cells("Description").Value)
                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Near

                cell = row.AddCell

                cell.WidthPercentage = 5
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = Mystyle
                text.AddContent(dgvAcknowledgedOrders.Rows(r).Cells("OrderQty").Value.ToString)
                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Near

                cell = row.AddCell

                cell.WidthPercentage = 9
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = Mystyle
                text.AddContent(dgvAcknowledgedOrders.Rows(r).Cells("DateRequired").Value)
                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Near

                cell = row.AddCell

                cell.WidthPercentage = 8
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = Mystyle
                text.AddContent(dgvAcknowledgedOrders.Rows(r).Cells("Status").Value)
                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Near


                cell = row.AddCell

                cell.WidthPercentage = 9
                cell.BackColor = System.Drawing.Color.White
                text = cell.AddText
                text.Style = Mystyle
                text.AddContent(dgvAcknowledgedOrders.Rows(r).Cells("AckDate").Value)
                text.Alignment = Siberix.Drawing.Layout.TextAlignment.Near


                'this calculates the height of the table and adds a new page if necessary...
                table.DropLayout()
                table.Width = 570
                table.Measure(page.Graphics)

                ' When the row just added pushes the table past the limit, r is decreased so the
                ' loop's Next lands on the same grid row again, and that row is removed and
                ' re-added to the fresh table on the new page.
                If table.Top + table.Height + 60 > pageheight Then
                    r -= 1
                    Cref1 = prevCref
                    'delete the last row put back on
                    table.Rows.Remove(table.Rows.Size - 1)

                    table.DropLayout()
                    table.Width = 570
                    table.Measure(page.Graphics)
                    ' The shortened table is drawn onto the page it belongs to before page is
                    ' switched to the new one.
                    table.Draw(page.Graphics) 'must be called before anything new is defined

                    page = doc.Pages.AddPage

                    newpage = True

                End If
            Next

            ' Draws the last, partly filled table. With no grid rows, table is still Nothing here,
            ' so the call throws and the Catch returns False.
            table.Draw(page.Graphics)

            'this adds page footers to all pages

            r = 0
            ' Counted after every page has been added, so each footer can show the final total.
            Dim pageCount As Integer = doc.Pages.Content.Size
            Do While r < pageCount
                page = doc.Pages.Content(r)

                ' A third of the page width converted to Integer; the tax number is drawn 100
                ' points to the right of it.
                Dim halfX As Integer = page.Width / 3

                ' Incremented before drawing, so the label is 1-based: the first page reads "Page
                ' 1 of n".
                r += 1

                page.Graphics.Font = New System.Drawing.Font("Arial", 7)
                page.Graphics.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.Black)

                ' The account ID footer is skipped for all customers, as acctRow may then be -1
                ' and dtIndex cannot be indexed with it.
                If Not chkAllCust.IsChecked Then
                    If My.Settings.RegNo > "" Then
                        page.Graphics.DrawString(50, page.Height - 20, dtIndex.Rows(acctRow).Item("AccountID").ToString + "   Reg No: " + My.Settings.RegNo)
                    Else
                        page.Graphics.DrawString(50, page.Height - 20, dtIndex.Rows(acctRow).Item("AccountID").ToString)
                    End If
                End If

                ' The tax number is printed only when the setting has text.
                If My.Settings.VatNo > "" Then page.Graphics.DrawString(halfX + 100, page.Height - 20, "Tax No:  " + My.Settings.VatNo)

                page.Graphics.DrawString(page.Width - 80, page.Height - 20, "Page " + r.ToString + " of " + pageCount.ToString)


                page.Graphics.Flush()
            Loop

            'save the file
            fullPath = filePath + "\" + fileName + ".pdf"


            ' FileMode.Create replaces any existing file of the same name.
            Dim outputstream As New IO.FileStream(fullPath, System.IO.FileMode.Create, System.IO.FileAccess.Write)

            ' The Finally closes the stream even when Generate throws; the exception still reaches
            ' the outer Catch, which returns False.
            Try
                doc.Generate(outputstream)
            Finally
                outputstream.Close()
            End Try
            ' Shows only the file name, not the folder.
            lblPDFfilename.Text = "file: " + SharedFunctions.StripWhiteSpace.stripped(fileName) + ".pdf"

        Catch ex As Exception
            ' Logs the page title and exception message and returns False; the outer Finally still
            ' disposes the image and stream.
            Dim msg As String
            msg = Me.Title + " , Error  - unable to generate pdf  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Return False
        Finally
            ' Disposed here, after doc.Generate, because the drawn logo may still be needed while
            ' the PDF is written.
            If img IsNot Nothing Then img.Dispose()
            If ms IsNot Nothing Then ms.Dispose()
        End Try

        ' Reached only when the file was written without an exception.
        Return True
    End Function

End Class
