' Builds a PDF sales invoice for the shipping row currently selected in the page's binding index
' and writes it to disk, naming the file from the account name and invoice number. SaveAsPDF reads
' header data from settings, the logo table and the address tables held by semail. It then lays
' the line items from dtPreview into bordered tables that split across pages, and draws totals
' from the page's text boxes and a footer on every page. Along the way it marks the invoiced
' shipping references in dtShippingRef and dtShippingCombo, so those tables and the totals fields
' must be filled before it runs. It returns True on success, and False when no row is selected or
' any step throws.
Option Explicit On

Imports System.IO
Imports System.Drawing
Imports Siberix.Drawing.Layout
Imports SharedFunctions

Partial Public Class acc_sales_invoices_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Returns True once the file is written. Any exception is reported through ErrorMsgWrite and
    ''' turned into False, and edits already made to the shipping tables before the failure are
    ''' kept.
    ''' </summary>
    Private Function SaveAsPDF() As Boolean

        ' Holds the account balance after this invoice; its sign picks the Dr or Cr label and its
        ' absolute value is printed.
        Dim curBalance As Decimal
        ' The logo stream and image are declared outside the Try so the outer Finally can dispose
        ' of them whether or not drawing succeeds.
        Dim oimage As System.IO.MemoryStream = Nothing
        Dim image As System.Drawing.Image = Nothing

        Try

            Dim rowindex As Integer

            rowindex = Me.bindingIndex.Position

            ' With no current row (position -1), Nothing converts to False for a Boolean return,
            ' so no document is built.
            If rowindex < 0 Then Return Nothing

            Dim accname As String
            Dim pdfname As String

            accname = StripWhiteSpace.stripped(dtShippingIndex.Rows(rowindex).Item("AccountName"))

            ' Long account names are cut to their first 30 characters before the file name is
            ' built; for example, a 42-character name keeps characters 1 to 30. The whole name,
            ' with the invoice number, then goes through safeFileName.clean.
            If accname.Length > 30 Then accname = accname.Substring(0, 30)

            pdfname = "Invoice-" & accname & "-" & semail.InvoiceNo
            pdfname = SharedFunctions.safeFileName.clean(pdfname)

            Dim doc As Siberix.PDF.Document

            doc = New Siberix.PDF.Document

            doc.Options.Compress = True
            doc.Options.Encode = True

            doc.Info.Title = "Invoice"
            doc.Info.Author = My.Settings.AccountName
            doc.Info.Creator = "PMS Inventory and Production Systems (www.vendor-site.example)"

            Dim styleTitle As Style

            ' Four styles are built once and reused. They are a 14-point bold title style, a
            ' 10-point dark blue style for the invoice line and customer name, and two 7-point
            ' black styles for addresses, table cells and shipping details.
            styleTitle = New Style()
            styleTitle.Font = New Drawing.Font("Times New Roman", 14.0F, Drawing.FontStyle.Bold)
            styleTitle.Brush = New SolidBrush(Color.Black)

            Dim styleSmall As Style

            styleSmall = New Style()
            styleSmall.Font = New Drawing.Font("Arial", 10.0F, Drawing.FontStyle.Regular)
            styleSmall.Brush = New SolidBrush(Color.DarkBlue)

            Dim fixstyle As Style
            fixstyle = New Style()
            fixstyle.Font = New Drawing.Font("Arial", 7)
            fixstyle.Brush = New SolidBrush(Color.Black)

            Dim hisstyle As Style
            hisstyle = New Style()
            hisstyle.Font = New Drawing.Font("Arial", 7, Drawing.FontStyle.Regular)
            hisstyle.Brush = New SolidBrush(Color.Black)

            Dim table As Table.Table = Nothing
            Dim tableRow As Table.Row = Nothing
            Dim tableCell As Table.Cell = Nothing

            Dim headerText As Siberix.Drawing.Layout.Text.Text = Nothing

            Dim page As Siberix.PDF.Page

            ' The first page carries the company header, customer strip and address boxes. Pages
            ' added later in the line-item loop carry only tables, which start higher up.
            page = doc.Pages.AddPage

            ' The light grey brush fills the rounded boxes and the black pen outlines them; the
            ' header box spans x 20 to 590 and y 35 to 175.
            page.Graphics.Brush = New SolidBrush(Color.FromArgb(250, 250, 250))
            page.Graphics.Pen = New Pen(Color.Black)

            page.Graphics.DrawRoundRect(20, 35, 570, 140, 5, 5)

            headerText = New Siberix.Drawing.Layout.Text.Text
            headerText.Style = styleTitle

            headerText.AddContent(My.Settings.AccountName & vbCr)

            Dim dtLogo As New DataTable
            Dim bse As Bse

            bse = New Bse

            ' Only the first row of the logo table is used; a missing row or a DBNull Logo value
            ' leaves the header without an image.
            dtLogo = bse.loadLogo(My.Settings.AccountID, My.Settings.UserID, m_UserS).Copy


            If dtLogo.Rows.Count > 0 Then
                If dtLogo.Rows(0)("Logo") Is System.DBNull.Value Then

                Else

                    Dim data() As Byte 'load the source data array
                    ' The Logo column holds raw image bytes, and the stream is rewound to 0 before
                    ' Image.FromStream reads it.
                    data = dtLogo.Rows(0)("Logo")
                    oimage = New System.IO.MemoryStream(data)
                    oimage.Position = 0
                    image = System.Drawing.Image.FromStream(oimage)
                    page.Graphics.DrawImage(image, 75, 385, 45, image.Width, image.Height)

                End If
            End If

            ' The company name above was added in the 14-point title style; the address lines
            ' after this switch to the 7-point style.
            headerText.Style = fixstyle

            headerText.AddContent(vbCr)

            Dim baddrindx As Integer

            ' cmpAcc selects which row of dtBadr supplies the company address. Columns 1 to 9 are
            ' read by position, so that table's column order must stay fixed.
            baddrindx = semail.cmpAcc
            headerText.AddContent(semail.dtBadr.Rows(baddrindx).Item(1))
            headerText.AddContent(vbCr)
            headerText.AddContent(semail.dtBadr.Rows(baddrindx).Item(2))
            headerText.AddContent(vbCr)
            headerText.AddContent(semail.dtBadr.Rows(baddrindx).Item(3) + "  " + semail.dtBadr.Rows(baddrindx).Item(4))
            headerText.AddContent(vbCr)

            ' Comparing with > "" is true only for a non-empty string, so an empty optional line
            ' such as column 5 is dropped rather than printed blank.
            If semail.dtBadr.Rows(baddrindx).Item(5) > "" Then
                headerText.AddContent(semail.dtBadr.Rows(baddrindx).Item(5))
                headerText.AddContent(vbCr)
            End If
            headerText.AddContent(vbCr)
            If semail.dtBadr.Rows(baddrindx).Item(6) > "" Then
                headerText.AddContent(semail.dtBadr.Rows(baddrindx).Item(6) + "   " + semail.dtBadr.Rows(baddrindx).Item(8))
                headerText.AddContent(vbCr)
            End If
            ' When column 7 is empty, column 9 is still printed on its own, whereas column 8
            ' appears only alongside a non-empty column 6.
            If semail.dtBadr.Rows(baddrindx).Item(7) > "" Then
                headerText.AddContent(semail.dtBadr.Rows(baddrindx).Item(7) + "   " + semail.dtBadr.Rows(baddrindx).Item(9))
                headerText.AddContent(vbCr)
            Else
                headerText.AddContent(semail.dtBadr.Rows(baddrindx).Item(9))
                headerText.AddContent(vbCr)
            End If
            headerText.AddContent(vbCr)
            headerText.Alignment = TextAlignment.Left
            ' The title line uses the current machine date, not a date stored with the invoice.
            headerText.AddContent("Sales Invoice - " & semail.InvoiceNo & "                            Date:  " & Now.ToShortDateString, styleSmall)
            headerText.AddContent(vbCr)

            Dim i As Integer
            Dim ix As Integer

            ' Unchecked means only the shipping reference selected in cmbShippingRefs is invoiced.
            ' Checked means every combo row whose Loaded value is 1 is combined into this invoice.
            If chkcmbShipping.IsChecked = False Then
                headerText.AddContent(vbCr)
                ' Only the first dtPreview row's ShipMethod is printed, whichever branch runs.
                headerText.AddContent("Ship Method:  " + dtPreview.Rows(0).Item("ShipMethod") + "  Shipping Reference: " + Me.cmbShippingRefs.SelectedValue.ToString, hisstyle)

                'check out which shipping reference the shipping is associated to , so that it can be combined with any other checked shipping
                For i = 0 To dtShippingRef.Rows.Count - 1
                    ' Every dtShippingRef row with the selected reference number is marked, so
                    ' duplicate reference rows all become Invoiced = 1.
                    If dtShippingRef.Rows(i).Item("ShippingRefNo") = cmbShippingRefs.SelectedValue Then
                        dtShippingRef.Rows(i).Item("Invoiced") = 1
                    End If
                Next i

                dtShippingRef.AcceptChanges()

                lf = 0                  'prevents the checked change event  procedure from running

                ' The combo's selected index is used directly as a row index into dtShippingCombo,
                ' so the combo's items must be in the same order as that table's rows.
                ix = Me.cmbShippingRefs.SelectedIndex       'the index for the shipping invoice shipping reference combo box

                ' The display text becomes "No: <ref> Invoiced" and Loaded becomes 99, so this row
                ' no longer passes the Loaded = 1 test used when shipments are combined.
                dtShippingCombo.Rows(ix).Item("Both") = "No: " & dtShippingCombo.Rows(ix).Item("ShippingRefNo") & " Invoiced"
                dtShippingCombo.Rows(ix).Item("Loaded") = 99

                dtShippingCombo.AcceptChanges()

                lf = 1              'allow the checked change event procedures to run
            Else
                headerText.AddContent(vbCr)
                Dim shref As String

                shref = ""
                lf = 0
                ' Each combo row is visited. Rows with Loaded = 1 contribute their reference, but
                ' every row, loaded or not, is relabelled as invoiced and set to Loaded 99.
                For i = 0 To dtShippingCombo.Rows.Count - 1
                    If dtShippingCombo.Rows(i).Item("Loaded") = 1 Then
                        For ix = 0 To dtShippingRef.Rows.Count - 1
                            If dtShippingRef.Rows(ix).Item("ShippingRefNo") = dtShippingCombo.Rows(i).Item("ShippingRefNo") Then
                                dtShippingRef.Rows(ix).Item("Invoiced") = 1
                            End If
                        Next ix
                        ' Each new reference goes in front of the existing text, so loaded rows
                        ' R1, R2 and R3 in table order print as "R3; R2; R1".
                        If shref > "" Then
                            shref = dtShippingCombo.Rows(i).Item("ShippingRefNo") & "; " & shref
                        Else
                            shref = dtShippingCombo.Rows(i).Item("ShippingRefNo")
                        End If
                    End If
                    dtShippingCombo.Rows(i).Item("Both") = "No: " & dtShippingCombo.Rows(i).Item("ShippingRefNo") & " Invoiced"
                    dtShippingCombo.Rows(i).Item("Loaded") = 99
                Next i
                dtShippingCombo.AcceptChanges()
                lf = 1                                          ' allows combo to be operational again
                headerText.AddContent("Ship Method:  " + dtPreview.Rows(0).Item("ShipMethod") + "  Shipping Reference: " + shref, hisstyle)
            End If

            ' AcceptChanges commits the edits, so the rows return to the unchanged state after
            ' their Invoiced flags are set.
            dtShippingRef.AcceptChanges()

            ' Width is set before Measure, and Measure runs before Draw, so the text is laid out
            ' and wrapped inside the 570-point width.
            headerText.Width = 570
            headerText.Measure(page.Graphics)
            headerText.Left = 25
            headerText.Top = 45
            headerText.Draw(page.Graphics)

            Dim headerShip As Siberix.Drawing.Layout.Text.Text
            ' The customer strip sits directly below the header box, from y 175 to 205.
            page.Graphics.DrawRoundRect(20, 175, 570, 30, 5, 5)

            headerShip = New Siberix.Drawing.Layout.Text.Text
            headerShip.Interval = 2.0F
            headerShip.Style = fixstyle
            headerShip.AddContent("Customer:   " + dtShippingIndex.Rows(rowindex).Item("AccountName"), styleSmall)
            headerShip.AddContent(vbCr)

            headerShip.Spacings.Bottom = 20.0F
            headerShip.Alignment = TextAlignment.Left
            headerShip.Width = 570
            headerShip.Measure(page.Graphics)
            headerShip.Left = 25
            headerShip.Top = 185
            headerShip.Draw(page.Graphics)

            ' The invoice and ship-to boxes split the 570-point width into 282.5 and 287.5 and
            ' meet at x 302.5. They end at y 305, just above where the first item table starts.
            page.Graphics.DrawRoundRect(20, 205, 282.5, 100, 5, 5)

            Dim headerInvAddr As Siberix.Drawing.Layout.Text.Text
            headerInvAddr = New Siberix.Drawing.Layout.Text.Text
            headerInvAddr.Interval = 2.0F
            headerInvAddr.Style = fixstyle

            Dim invId As Integer
            Dim shipId As Integer
            invId = semail.slAcc
            ' The ship-to row index comes from passing the shipping row's AddressID to semail,
            ' while the invoice address row comes from slAcc.
            shipId = semail(dtShippingIndex.Rows(rowindex).Item("AddressID"))

            headerInvAddr.AddContent("Invoice Address:", fixstyle)
            headerInvAddr.AddContent(vbCr)

            ' The invoice address only checks that dtCadr has rows, whereas the ship-to address
            ' below checks its own index against the row count.
            If semail.dtCadr.Rows.Count > 0 Then

                headerInvAddr.AddContent(semail.dtCadr.Rows(invId).Item(1))
                headerInvAddr.AddContent(vbCr)
                headerInvAddr.AddContent(semail.dtCadr.Rows(invId).Item(2))
                headerInvAddr.AddContent(vbCr)
                headerInvAddr.AddContent(semail.dtCadr.Rows(invId).Item(3) + "  " + semail.dtCadr.Rows(invId).Item(4))
                headerInvAddr.AddContent(vbCr)
                headerInvAddr.AddContent(semail.dtCadr.Rows(invId).Item(5))
                headerInvAddr.AddContent(vbCr)
                headerInvAddr.AddContent(vbCr)

                ' With an empty column 6 only column 8 is printed; otherwise both go on one line,
                ' separated by spaces. Columns 7 and 9 follow the same pairing.
                If semail.dtCadr.Rows(invId).Item(6) > "" Then
                    headerInvAddr.AddContent(semail.dtCadr.Rows(invId).Item(6) + "    " + semail.dtCadr.Rows(invId).Item(8))
                Else
                    headerInvAddr.AddContent(semail.dtCadr.Rows(invId).Item(8))
                End If

                headerInvAddr.AddContent(vbCr)
                If semail.dtCadr.Rows(invId).Item(7) > "" Then
                    headerInvAddr.AddContent(semail.dtCadr.Rows(invId).Item(7) + "    " + semail.dtCadr.Rows(invId).Item(9))
                Else
                    headerInvAddr.AddContent(semail.dtCadr.Rows(invId).Item(9))
                End If
                headerInvAddr.AddContent(vbCr)
            Else
                headerInvAddr.AddContent("Address not specified")
            End If
            headerInvAddr.Spacings.Bottom = 10.0F
            headerInvAddr.Alignment = TextAlignment.Left
            headerInvAddr.Width = 280
            headerInvAddr.Measure(page.Graphics)
            headerInvAddr.Left = 25
            headerInvAddr.Top = 215
            headerInvAddr.Draw(page.Graphics)

            page.Graphics.DrawRoundRect(302.5, 205, 287.5, 100, 5, 5)

            Dim headerShipAddr As Siberix.Drawing.Layout.Text.Text
            headerShipAddr = New Siberix.Drawing.Layout.Text.Text
            headerShipAddr.Interval = 2.0F
            headerShipAddr.Style = fixstyle

            headerShipAddr.AddContent("Shipped to:", fixstyle)

            headerShipAddr.AddContent(vbCr)
            headerShipAddr.Spacings.Bottom = 10.0F
            headerShipAddr.Alignment = TextAlignment.Left

            ' A shipId beyond the last row index prints "Address not specified" instead of the
            ' address lines.
            If shipId <= semail.dtCadr.Rows.Count - 1 Then
                headerShipAddr.AddContent(semail.dtCadr.Rows(shipId).Item(1))
                headerShipAddr.AddContent(vbCr)
                headerShipAddr.AddContent(semail.dtCadr.Rows(shipId).Item(2))
                headerShipAddr.AddContent(vbCr)
                headerShipAddr.AddContent(semail.dtCadr.Rows(shipId).Item(3) + "  " + semail.dtCadr.Rows(shipId).Item(4))
                headerShipAddr.AddContent(vbCr)
                headerShipAddr.AddContent(semail.dtCadr.Rows(shipId).Item(5))
                headerShipAddr.AddContent(vbCr)
                headerShipAddr.AddContent(vbCr)

                If semail.dtCadr.Rows(shipId).Item(6) > "" Then
                    headerShipAddr.AddContent(semail.dtCadr.Rows(shipId).Item(6) + "   " + semail.dtCadr.Rows(shipId).Item(8))
                Else
                    headerShipAddr.AddContent(semail.dtCadr.Rows(shipId).Item(8))
                End If
                headerShipAddr.AddContent(vbCr)
                If semail.dtCadr.Rows(shipId).Item(7) > "" Then
                    headerShipAddr.AddContent(semail.dtCadr.Rows(shipId).Item(7) + "   " + semail.dtCadr.Rows(shipId).Item(9))
                Else
                    headerShipAddr.AddContent(semail.dtCadr.Rows(shipId).Item(9))
                End If
                headerShipAddr.AddContent(vbCr)
            Else
                headerShipAddr.AddContent("Address not specified")
            End If

            headerShipAddr.Width = 280
            headerShipAddr.Measure(page.Graphics)
            headerShipAddr.Left = 312.5
            headerShipAddr.Top = 215
            headerShipAddr.Draw(page.Graphics)


            Dim First As Boolean = True
            ' yp is the lowest y that a table plus a 110-point margin may reach before the current
            ' page counts as full.
            Dim yp As Single = 700
            Dim ordNo As Boolean = False
            Dim custRef As Boolean = False
            Dim iDis As Boolean = False

            ' These flags are set if any item row has a contract number, a customer reference or a
            ' positive discount. The optional columns therefore appear on every row of every
            ' table, or on none.
            For i = 0 To dtPreview.Rows.Count - 1
                If dtPreview.Rows(i).Item("ContractNo") > "" Then ordNo = True
                If dtPreview.Rows(i).Item("CustomerRef") > "" Then custRef = True
                If dtPreview.Rows(i).Item("ItemDiscount") > 0 Then iDis = True
            Next i

            Dim Proceed As Boolean = True
            Dim singleRate As Boolean

            ' When isSingleRate returns True, the tax Code column is left out of both the header
            ' row and the item rows.
            singleRate = isSingleRate()

            Dim x As Integer = 0
            Dim pref As String = ""
            Dim ref As String = ""

            ' Proceed is True at the start and after each page break, which makes the loop open a
            ' new table with a header row. x may be stepped back inside the loop so that the For
            ' statement retries the same item on the new page.
            For x = x To dtPreview.Rows.Count - 1
                ' The previous CustomerRef is saved so it can be restored if this row is pulled
                ' back for the next page.
                Dim prevPref As String = pref
                If Proceed = True Then
                    table = New Table.Table()

                    table.Borders = New Borders(0.5, System.Drawing.Color.Black, Drawing2D.DashStyle.Solid)
                    table.CellPaddings = New Paddings(5.0F)
                    table.CellBorders = New Borders(0.5, System.Drawing.Color.Black, Drawing2D.DashStyle.Solid)
                    table.Left = 20
                    ' The first table starts at y 307.5, just under the address boxes; tables on
                    ' later pages start at y 45.
                    If First = True Then
                        table.Top = 307.5
                        First = False
                    Else
                        table.Top = 45
                    End If

                    tableRow = table.AddRow()
                    tableCell = tableRow.AddCell()

                    ' Header and item cells use the same width percentage column by column, which
                    ' keeps them aligned. With every optional column shown, the widths are 8, 8,
                    ' 8, 9, 11, 5, 7, 7, 5 and 7.
                    tableCell.WidthPercentage = 8

                    tableCell.BackColor = Color.FromArgb(250, 250, 250)
                    headerText = tableCell.AddText()
                    headerText.Style = fixstyle
                    headerText.AddContent("WorkOrder")
                    tableCell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    If custRef = True Then
                        tableCell = tableRow.AddCell()

                        tableCell.WidthPercentage = 8

                        tableCell.BackColor = Color.FromArgb(250, 250, 250)
                        headerText = tableCell.AddText()
                        headerText.Style = fixstyle
                        headerText.AddContent("CustomerRef")
                        tableCell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    End If
                    If ordNo = True Then
                        tableCell = tableRow.AddCell()

                        tableCell.WidthPercentage = 8

                        tableCell.BackColor = Color.FromArgb(250, 250, 250)
                        headerText = tableCell.AddText()
                        headerText.Style = fixstyle
                        headerText.AddContent("ContractNo")
                        tableCell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    End If
                    tableCell = tableRow.AddCell()

                    tableCell.WidthPercentage = 9

                    tableCell.BackColor = Color.FromArgb(250, 250, 250)
                    headerText = tableCell.AddText()
                    headerText.Style = fixstyle
                    headerText.AddContent("ItemNumber")
                    tableCell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle

                    tableCell = tableRow.AddCell()
                    tableCell.WidthPercentage = 11

                    tableCell.BackColor = Color.FromArgb(250, 250, 250)
                    headerText = tableCell.AddText()
                    headerText.Style = fixstyle
                    headerText.AddContent("Description")
                    tableCell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle

                    tableCell = tableRow.AddCell()
                    tableCell.WidthPercentage = 5

                    tableCell.BackColor = Color.FromArgb(250, 250, 250)
                    headerText = tableCell.AddText()
                    headerText.Style = fixstyle
                    headerText.AddContent("Qty")
                    tableCell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle

                    tableCell = tableRow.AddCell()
                    tableCell.WidthPercentage = 7

                    tableCell.BackColor = Color.FromArgb(250, 250, 250)
                    headerText = tableCell.AddText()
                    headerText.Style = fixstyle
                    headerText.AddContent("Unit Price")
                    tableCell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle


                    If iDis = True Then
                        tableCell = tableRow.AddCell()
                        tableCell.WidthPercentage = 7

                        tableCell.BackColor = Color.FromArgb(250, 250, 250)
                        headerText = tableCell.AddText()
                        headerText.Style = fixstyle
                        headerText.AddContent("Discount %")
                        tableCell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    End If

                    If singleRate = False Then
                        tableCell = tableRow.AddCell()
                        tableCell.WidthPercentage = 5

                        tableCell.BackColor = Color.FromArgb(250, 250, 250)
                        headerText = tableCell.AddText()
                        headerText.Style = fixstyle
                        headerText.AddContent("Code ")
                        tableCell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    End If

                    tableCell = tableRow.AddCell()
                    tableCell.WidthPercentage = 7

                    tableCell.BackColor = Color.FromArgb(250, 250, 250)
                    headerText = tableCell.AddText()
                    headerText.Style = fixstyle
                    headerText.AddContent("Line Total")
                    tableCell.VerticalAlignment = Siberix.Drawing.Layout.VerticalAlignment.Middle
                    Proceed = False
                End If

                ' Each dtPreview row adds one item row to the current table.
                tableRow = table.AddRow()

                tableCell = tableRow.AddCell()
                tableCell.WidthPercentage = 8

                tableCell.BackColor = Color.White
                headerText = tableCell.AddText()
                headerText.Style = fixstyle
                headerText.AddContent(dtPreview.Rows(x).Item("WorkOrderID"))
                headerText.Alignment = TextAlignment.Left

                If custRef = True Then
                    tableCell = tableRow.AddCell()
                    tableCell.WidthPercentage = 8

                    tableCell.BackColor = Color.White
                    headerText = tableCell.AddText()
                    headerText.Style = fixstyle
                    ' A customer reference equal to the one on the row before is shown as a ditto
                    ' mark, or as a blank if both are empty. For example, refs A, A, B print as A,
                    ' '', B.
                    ref = dtPreview.Rows(x).Item("CustomerRef")
                    If ref <> pref Then
                        headerText.AddContent(ref)
                    Else
                        If ref > "" Then
                            headerText.AddContent("''")
                        Else
                            headerText.AddContent(" ")
                        End If
                    End If

                    pref = dtPreview.Rows(x).Item("CustomerRef")
                    headerText.Alignment = TextAlignment.Left
                End If

                If ordNo = True Then
                    tableCell = tableRow.AddCell()
                    tableCell.WidthPercentage = 8

                    tableCell.BackColor = Color.White
                    headerText = tableCell.AddText()
                    headerText.Style = fixstyle
                    headerText.AddContent(dtPreview.Rows(x).Item("ContractNo"))
                    headerText.Alignment = TextAlignment.Center
                End If

                tableCell = tableRow.AddCell()
                tableCell.WidthPercentage = 9

                tableCell.BackColor = Color.White
                headerText = tableCell.AddText()
                headerText.Style = fixstyle
                headerText.AddContent(dtPreview.Rows(x).Item("ItemNumber"))
                headerText.Alignment = TextAlignment.Left

                tableCell = tableRow.AddCell()
                tableCell.WidthPercentage = 11

                tableCell.BackColor = Color.White
                headerText = tableCell.AddText()
                headerText.Style = fixstyle
                headerText.AddContent(dtPreview.Rows(x).Item("Description"))
                headerText.Alignment = TextAlignment.Left

                tableCell = tableRow.AddCell()
                tableCell.WidthPercentage = 5

                tableCell.BackColor = Color.White
                headerText = tableCell.AddText()
                headerText.Style = fixstyle
                ' CStr converts the quantity for display; the unit price and line total use the
                ' strRoundDec format string.
                headerText.AddContent(CStr(dtPreview.Rows(x).Item("OrderQty")))
                headerText.Alignment = TextAlignment.Center

                tableCell = tableRow.AddCell()
                tableCell.WidthPercentage = 7

                tableCell.BackColor = Color.White
                headerText = tableCell.AddText()
                headerText.Style = fixstyle
                headerText.AddContent(CDec(dtPreview.Rows(x).Item("UnitPrice")).ToString(strRoundDec))
                headerText.Alignment = TextAlignment.Right
                If iDis = True Then
                    tableCell = tableRow.AddCell()
                    tableCell.WidthPercentage = 7

                    tableCell.BackColor = Color.White
                    headerText = tableCell.AddText()
                    headerText.Style = fixstyle
                    ' "####.00" always gives two decimals but no leading zero; for example, 12.5
                    ' prints 12.50 and 0.5 prints .50.
                    headerText.AddContent(Format(dtPreview.Rows(x).Item("ItemDiscount"), "####.00"))
                    headerText.Alignment = TextAlignment.Right
                End If

                If singleRate = False Then
                    tableCell = tableRow.AddCell()
                    tableCell.WidthPercentage = 5

                    tableCell.BackColor = Color.White
                    headerText = tableCell.AddText()
                    headerText.Style = fixstyle
                    headerText.AddContent(dtPreview.Rows(x).Item("ItemTaxCode"))
                    headerText.Alignment = TextAlignment.Right
                End If

                tableCell = tableRow.AddCell()
                tableCell.WidthPercentage = 7

                tableCell.BackColor = Color.White
                headerText = tableCell.AddText()
                headerText.Style = fixstyle

                ' The line total is UnitPrice times OrderQty without the item discount. For
                ' example, 3 × 2.50 prints 7.50 whatever the Discount % column shows.
                headerText.AddContent(CDec(dtPreview.Rows(x).Item("UnitPrice") * dtPreview.Rows(x).Item("OrderQty")).ToString(strRoundDec))

                headerText.Alignment = TextAlignment.Right

                ' The layout is dropped and remeasured after each added row, so table.Height
                ' includes every row added so far.
                table.DropLayout()
                table.Width = 570
                table.Measure(page.Graphics)

                ' On the first page the table starts at 307.5, so it may grow to 282.5 points
                ' (307.5 + 282.5 + 110 = 700). On later pages it starts at y 45 and may grow to
                ' 545.
                If table.Top + table.Height + 110 > yp Then

                    ' Stepping x back makes Next repeat this item on the new page. Restoring pref
                    ' keeps that item's ditto comparison against the same predecessor. Removing
                    ' the last row makes the table drawn on this page end at the previous item.
                    x = x - 1
                    pref = prevPref
                    table.Rows.Remove(table.Rows.Size - 1)

                    table.DropLayout()
                    table.Width = 570
                    table.Measure(page.Graphics)
                    table.Draw(page.Graphics)
                    ' From here on, page refers to the new page for all later drawing, and Proceed
                    ' = True makes the next pass build a fresh table with a header row.
                    page = doc.Pages.AddPage
                    Proceed = True
                End If

            Next


            ' The loop only draws tables that overflowed, so the last table is drawn here;
            ' everything after it goes beneath that table on the final page.
            table.Draw(page.Graphics)
            ' ust is the y position of the totals block, 5 points below the last table; assigning
            ' the Single to an Integer rounds it to a whole point.
            Dim lt As Single = table.Top + table.Height + 5
            Dim ust As Integer
            ust = lt
            page.Graphics.Font = New Drawing.Font("Arial", 7)
            page.Graphics.Brush = New SolidBrush(Color.Black)
            Dim cur As String
            ' The currency symbol comes from the shipping row and prefixes every amount in the
            ' totals block.
            cur = dtShippingIndex.Rows(rowindex).Item("CurrencySymbol")

            ' The discount line is printed only for a positive total discount, and it pushes every
            ' right-hand total down by 10 points.
            If CDec(txtTotalDiscount.Text) > 0 Then
                page.Graphics.DrawString(page.Width - 150, ust, "Discount")
                page.Graphics.DrawString(page.Width - 80, ust, cur & " -" & CDec(txtTotalDiscount.Text).ToString(strRoundDec))
                ust = ust + 10
            End If

            ' Right-hand totals stack 10 points apart: Net, Shipping, Tax Total, Total, then Due.
            ' Labels sit 150 points and amounts 80 points from the page's right edge.
            page.Graphics.DrawString(page.Width - 150, ust, "Net")
            page.Graphics.DrawString(page.Width - 80, ust, cur & " " & CDec(txtNet.Text).ToString(strRoundDec))

            Dim idx As Integer

            ' Finds the tax code row that matches the shipping row's TaxCodeID; Exit For leaves
            ' idx on that row.
            For idx = 0 To dtCodes.Rows.Count - 1
                If dtCodes.Rows(idx).Item("TaxCodeID") = dtShippingIndex.Rows(rowindex).Item("TaxCodeID") Then
                    Exit For
                End If
            Next idx

            ' The Shipping label is drawn when TaxShipping is False and also when it is True, and
            ' the amount from txtShipmentCharges is drawn after either branch.
            If dtCodes.Rows(idx).Item("TaxShipping") = False Then
                page.Graphics.DrawString(page.Width - 150, ust + 10, "Shipping")
            Else
                If dtCodes.Rows(idx).Item("TaxShipping") = True Then
                    page.Graphics.DrawString(page.Width - 150, ust + 10, "Shipping")
                End If
            End If
            page.Graphics.DrawString(page.Width - 80, ust + 10, cur & " " & CDec(txtShipmentCharges.Text).ToString(strRoundDec))

            page.Graphics.DrawString(page.Width - 150, ust + 20, "Tax Total")
            page.Graphics.DrawString(page.Width - 80, ust + 20, cur & " " & totalTax.ToString(strRoundDec))

            ' Total and Due are drawn in bold; the font goes back to regular between them for the
            ' left-column balance lines.
            page.Graphics.Font = New Drawing.Font("Arial", 7, System.Drawing.FontStyle.Bold)
            page.Graphics.Brush = New SolidBrush(Color.Black)
            page.Graphics.DrawString(page.Width - 150, ust + 30, "Total: ")
            page.Graphics.DrawString(page.Width - 80, ust + 30, cur & " " & CDec(txtTotalInvoiceValue.Text).ToString(strRoundDec))

            page.Graphics.Font = New Drawing.Font("Arial", 7, System.Drawing.FontStyle.Regular)
            page.Graphics.Brush = New SolidBrush(Color.Black)

            ' Paid is the invoice total minus the outstanding amount; for example, a total of
            ' 120.00 with 20.00 outstanding prints Paid 100.00. lblBalance supplies the text after
            ' "Previous".
            page.Graphics.DrawString(25, ust + 20, "Previous " & lblBalance.Text & "     Paid: " & cur & " " & (CDec(txtTotalInvoiceValue.Text) - CDec(txtOutstanding.Text)).ToString(strRoundDec))

            ' For example, a Balance of 100.00 and an invoice total of 150.00 give -50.00, printed
            ' as "Balance: Dr" followed by the currency and 50.00. Zero or above prints Cr.
            curBalance = Balance - CDec(txtTotalInvoiceValue.Text)

            Dim balStat As String

            balStat = ""

            If curBalance < 0 Then
                balStat = "Dr"
            Else
                balStat = "Cr"
            End If
            curBalance = Math.Abs(curBalance)

            page.Graphics.DrawString(25, ust + 30, "Balance: " & balStat & " " & cur & " " & curBalance.ToString(strRoundDec))

            page.Graphics.Font = New Drawing.Font("Arial", 7, System.Drawing.FontStyle.Bold)

            page.Graphics.DrawString(page.Width - 150, ust + 40, "Due")
            page.Graphics.DrawString(page.Width - 80, ust + 40, cur & " " & CDec(txtOutstanding.Text).ToString(strRoundDec))

            page.Graphics.Font = New Drawing.Font("Arial", 7)
            ' The left column holds tax details at +10, previous balance and paid at +20 and the
            ' balance at +30. Notes and the two configured invoice texts follow at +50, +60 and
            ' +70.
            page.Graphics.DrawString(25, ust + 50, txtNotes.Text)

            page.Graphics.DrawString(25, ust + 60, My.Settings.SalesInvoiceText)
            page.Graphics.DrawString(25, ust + 70, My.Settings.SalesInvoiceText2)
            Dim taxstr As String

            taxstr = ""
            ' Only the first four tax code rows are added to the line, and later rows are ignored.
            ' The first amount is formatted with "####.00" and the rest with strRoundDec. With
            ' code S, currency $, rate 20 and tax 10, the first entry reads "Tax: S $ 20.00%
            ' 10.00".
            For i = 0 To dtInvoiceTaxCodes.Rows.Count - 1
                Select Case i
                    Case 0

                        taxstr = "Tax: " + dtInvoiceTaxCodes.Rows(i).Item("TaxCode") + " " + cur + " " + Format(dtInvoiceTaxCodes.Rows(i).Item("TaxRate"), "####.00") + "%  " + Format(dtInvoiceTaxCodes.Rows(i).Item("Tax"), "####.00")
                    Case 1
                        taxstr = taxstr + "   " + dtInvoiceTaxCodes.Rows(i).Item("TaxCode") + " " + cur + " " + Format(dtInvoiceTaxCodes.Rows(i).Item("TaxRate"), "####.00") + "%  " + Format(dtInvoiceTaxCodes.Rows(i).Item("Tax"), strRoundDec)
                    Case 2
                        taxstr = taxstr + "   " + dtInvoiceTaxCodes.Rows(i).Item("TaxCode") + " " + cur + " " + Format(dtInvoiceTaxCodes.Rows(i).Item("TaxRate"), "####.00") + "%  " + Format(dtInvoiceTaxCodes.Rows(i).Item("Tax"), strRoundDec)
                    Case 3
                        taxstr = taxstr + "   " + dtInvoiceTaxCodes.Rows(i).Item("TaxCode") + " " + cur + " " + Format(dtInvoiceTaxCodes.Rows(i).Item("TaxRate"), "####.00") + "%  " + Format(dtInvoiceTaxCodes.Rows(i).Item("Tax"), strRoundDec)
                End Select
            Next i

            page.Graphics.DrawString(25, ust + 10, taxstr)

            Dim x1 As Integer
            Dim cx As Integer

            ' x is reused as a page counter. x1 is fixed at the page count before the loop, so
            ' each page can print "Page n of N".
            x = 0
            x1 = doc.Pages.Content.Size
            Do While x < x1
                page = doc.Pages.Content(x)

                cx = page.Width / 3
                ' x is incremented before drawing, so the first page prints "Page 1 of N".
                x = x + 1

                page.Graphics.Font = New Drawing.Font("Arial", 7)
                page.Graphics.Brush = New SolidBrush(Color.Black)

                ' The footer always shows the account ID on the left and adds the registration
                ' number when one is configured. The tax number is drawn 100 points to the right
                ' of one third of the page width.
                If My.Settings.RegNo > "" Then
                    page.Graphics.DrawString(50, page.Height - 20, dtShippingIndex.Rows(rowindex).Item("AccountID").ToString & "   Reg No: " & My.Settings.RegNo)
                Else
                    page.Graphics.DrawString(50, page.Height - 20, dtShippingIndex.Rows(rowindex).Item("AccountID").ToString)
                End If

                If My.Settings.VatNo > "" Then
                    page.Graphics.DrawString(cx + 100, page.Height - 20, "Tax No:  " & My.Settings.VatNo)
                End If
                page.Graphics.DrawString(page.Width - 80, page.Height - 20, "Page " & x.ToString & " of " & x1.ToString)
                page.Graphics.Flush()
            Loop


            ' The label shows only the file name, while fullPath joins filePath and the same name
            ' with a backslash.
            lblPDFfilename.Text = pdfname & ".pdf"
            fullPath = filePath & "\" & pdfname & ".pdf"

            Dim fs As FileStream

            ' FileMode.Create overwrites an existing file of the same name, for example when the
            ' same invoice is saved again for the same account.
            fs = New FileStream(fullPath, FileMode.Create, FileAccess.Write)

            ' The stream is closed even when Generate throws; the exception then reaches the outer
            ' Catch and the function returns False.
            Try
                doc.Generate(fs)
            Finally
                fs.Close()
            End Try

        Catch ex As Exception
            Dim shortMsg As String

            ' The error text is prefixed with the page's Title.
            shortMsg = Title & " , Error  - unable to generate pdf  "
            ErrorMsgWrite.WriteMsg(shortMsg, ex.Message, True)
            Return False
        Finally
            ' The image is disposed of before the stream it was read from.
            If image IsNot Nothing Then image.Dispose()
            If oimage IsNot Nothing Then oimage.Dispose()
        End Try

        Return True

    End Function

End Class
