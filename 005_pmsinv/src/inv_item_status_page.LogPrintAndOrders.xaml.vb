' Prints the item transaction log grid as a paged report and loads and shows the selected item's
' orders in the orders grid. The print handler draws one page per call, using the page-spanning
' fields lp (next log row) and pc (page number), which it never resets, so both must be zero
' before a job starts. Orders flow ViewOrdersCheckifLoaded, then viewOrders (remote fetch into
' dsOrdersCache, keyed by orderCache), then readOrders (render one table). The radio handlers only
' call readOrders, so switching views re-renders cached data without another fetch.
Imports System.Drawing.Printing
Imports System.Windows.Threading

Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows
Imports RKLib.ExportData
Imports System.Runtime.Remoting
Imports rem_gen
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Partial Public Class inv_item_status_page
    Inherits System.Windows.Controls.Page

#Region "item log print"
    ''' <summary>
    ''' Each call draws a title block, a column legend, as many log rows as fit starting at row lp,
    ''' and a footer, then sets HasMorePages so the print system calls it again for the remaining
    ''' rows.
    ''' </summary>
    Private Sub Log_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim linefont As New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim mainfont As New Font("Arial", 10)
            Dim LineHeight, ParaHeight As Single
            Dim strFormat As StringFormat
            Dim f As Font
            Dim lines As Integer
            Dim i As Integer
            Dim LeftPos As Single
            Dim TopPos As Single
            f = New Font("Arial", 7)
            LeftPos = e.MarginBounds.Left
            TopPos = e.MarginBounds.Top
            ' Rows are drawn in the 7pt font but spaced by the 10pt font's height, which leaves a
            ' gap between rows.
            ParaHeight = f.GetHeight(e.Graphics)
            LineHeight = mainfont.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, linefont, Brushes.Black, LeftPos, TopPos)
            TopPos += LineHeight
            TopPos += LineHeight
            ' IsChecked is a nullable Boolean; if it is Nothing, neither comparison is true and no
            ' title line is drawn.
            If chkViewAllItems.IsChecked = False Then
                e.Graphics.DrawString("Stock Transactions - " + cmbLogTransactionMonths.Text, mainfont, Brushes.Black, LeftPos, TopPos)
            ElseIf chkViewAllItems.IsChecked Then
                e.Graphics.DrawString("Stock Transactions All Items - " + cmbLogTransactionMonths.Text, mainfont, Brushes.Black, LeftPos, TopPos)
            End If
            TopPos += LineHeight
            TopPos += ParaHeight
            Dim LineWidth As Integer = e.MarginBounds.Right - e.MarginBounds.Left
            If chkViewAllItems.IsChecked = False Then
                ' With no selected row, SelectedRows(0) throws; the Catch logs it and the page
                ' ends with whatever was already drawn.
                e.Graphics.DrawString("Item: " + DataGridView1.SelectedRows(0).Cells("ItemNumber").Value + "  " + DataGridView1.SelectedRows(0).Cells("ItemDesc").Value, f, Brushes.Black, LeftPos, TopPos)
                TopPos += LineHeight

                ' LineWidth is the base column unit: the margin width divided by 7 columns, or by
                ' 8 when the ItemNumber column is added. For a 650-wide margin, 650 / 7 = 92.86
                ' rounds to 93 and 650 / 8 = 81.25 rounds to 81.
                LineWidth = LineWidth / 7
            Else
                LineWidth = LineWidth / 8
            End If
            Dim LegendleftPt As New System.Drawing.Point(e.MarginBounds.Left, TopPos)
            Dim LegendRightPt As New System.Drawing.Point(e.MarginBounds.Right, TopPos)
            e.Graphics.DrawLine(Pens.Black, LegendleftPt, LegendRightPt)
            TopPos += ParaHeight
            ' These legend offsets must match the cell widths in the row loop (LineWidth-20, 60,
            ' LineWidth+20, LineWidth+20, 50, LineWidth+70, LineWidth-10), or headings drift from
            ' their columns. With LineWidth 93, LogType starts 73 right of the margin.
            e.Graphics.DrawString("Date", f, Brushes.Black, LeftPos, TopPos)
            LeftPos += LineWidth - 20
            e.Graphics.DrawString("LogType", f, Brushes.Black, LeftPos, TopPos)
            LeftPos += 60
            If chkViewAllItems.IsChecked Then
                e.Graphics.DrawString("ItemNumber", f, Brushes.Black, LeftPos, TopPos)
                LeftPos += LineWidth + 20
            End If
            e.Graphics.DrawString("Reference", f, Brushes.Black, LeftPos, TopPos)
            LeftPos += LineWidth + 20
            e.Graphics.DrawString("Qty", f, Brushes.Black, LeftPos, TopPos)
            LeftPos += 50
            e.Graphics.DrawString("Location", f, Brushes.Black, LeftPos, TopPos)
            LeftPos += LineWidth + 70
            e.Graphics.DrawString("Type", f, Brushes.Black, LeftPos, TopPos)
            LeftPos += LineWidth - 10
            e.Graphics.DrawString("UserName", f, Brushes.Black, LeftPos, TopPos)
            TopPos += LineHeight
            LeftPos = e.MarginBounds.Left
            ' Counts the rows that fit between the legend and a 25-unit footer band above the
            ' bottom margin. For bottom 1050, TopPos 200 and LineHeight 16, 825 / 16 = 51.56,
            ' which CInt rounds to 52.
            lines = CInt((e.MarginBounds.Bottom - 25 - TopPos) / LineHeight)

            strFormat = New StringFormat()
            ' The ellipsis only applies to text drawn into a RectangleF, so only the fixed-width
            ' cells truncate; LogType, Qty and Username are drawn at a point and can overrun.
            strFormat.Trimming = StringTrimming.EllipsisCharacter
            Dim column As Integer, arect As RectangleF
            i = 0
            Do While i < lines
                ' lp keeps its value between pages, so each page resumes at the first row the
                ' previous page did not print.
                If lp = dgvItemLog.Rows.Count Then
                    Exit Do
                End If
                ' Columns are matched by name, but they are drawn in the grid's column order, so
                ' that order must follow the legend's order. Columns with other names draw nothing
                ' and do not move LeftPos.
                For column = 0 To dgvItemLog.Columns.Count - 1 Step +1
                    If dgvItemLog.Columns(column).Name.ToString = "Date" Then
                        arect = New RectangleF(LeftPos, TopPos, LineWidth - 20, ParaHeight)
                        ' Date.Parse throws on a value that is not a date, which ends the page
                        ' through the Catch.
                        e.Graphics.DrawString(Date.Parse(dgvItemLog.Rows(lp).Cells(column).Value).ToShortDateString, f, Brushes.Black, arect, strFormat)
                        LeftPos += arect.Width
                    Else
                        If dgvItemLog.Columns(column).Name.ToString = "LogType" Then
                            e.Graphics.DrawString(dgvItemLog.Rows(lp).Cells(column).Value, f, Brushes.Black, LeftPos, TopPos)
                            LeftPos += 60
                        Else
                            ' ItemNumber is printed only in all-items mode, matching the eighth
                            ' legend column.
                            If dgvItemLog.Columns(column).Name.ToString = "ItemNumber" And chkViewAllItems.IsChecked Then
                                arect = New RectangleF(LeftPos, TopPos, LineWidth + 20, ParaHeight)
                                e.Graphics.DrawString(dgvItemLog.Rows(lp).Cells(column).Value, f, Brushes.Black, arect, strFormat)
                                LeftPos += arect.Width
                            Else
                                If dgvItemLog.Columns(column).Name.ToString = "Reference" Then
                                    arect = New RectangleF(LeftPos, TopPos, LineWidth + 20, ParaHeight)
                                    e.Graphics.DrawString(dgvItemLog.Rows(lp).Cells(column).Value, f, Brushes.Black, arect, strFormat)
                                    LeftPos += arect.Width
                                Else
                                    If dgvItemLog.Columns(column).Name.ToString = "Qty" Then
                                        e.Graphics.DrawString(dgvItemLog.Rows(lp).Cells(column).Value.ToString, f, Brushes.Black, LeftPos, TopPos)
                                        LeftPos += 50
                                    Else
                                        If dgvItemLog.Columns(column).Name.ToString = "Location" Then
                                            arect = New RectangleF(LeftPos, TopPos, LineWidth + 70, ParaHeight)
                                            e.Graphics.DrawString(dgvItemLog.Rows(lp).Cells(column).Value, f, Brushes.Black, arect, strFormat)
                                            LeftPos += arect.Width
                                        Else
                                            If dgvItemLog.Columns(column).Name.ToString = "TransactionType" Then
                                                arect = New RectangleF(LeftPos, TopPos, LineWidth - 10, ParaHeight)
                                                e.Graphics.DrawString(dgvItemLog.Rows(lp).Cells(column).Value, f, Brushes.Black, arect, strFormat)
                                                LeftPos += arect.Width
                                            Else
                                                ' Username is the last column, so LeftPos is not
                                                ' advanced after it.
                                                If dgvItemLog.Columns(column).Name.ToString = "Username" Then
                                                    e.Graphics.DrawString(dgvItemLog.Rows(lp).Cells(column).Value, f, Brushes.Black, LeftPos, TopPos)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                TopPos += LineHeight
                LeftPos = e.MarginBounds.Left
                i += 1
                lp = lp + 1
            Loop
            ' True makes the print system raise this event again for the next page, continuing
            ' from lp.
            If lp < dgvItemLog.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            Dim footerlinestartPoint As New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            Dim footerlineendPoint As New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, footerlinestartPoint, footerlineendPoint)
            ' pc counts pages across the whole job, because this handler never resets it.
            pc += 1
            e.Graphics.DrawString("Page: " + pc.ToString(), f, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            ' The page number and print stamp are drawn at the bottom margin, below the 15-unit
            ' footer rule.
            e.Graphics.DrawString("Date Printed: " + Now + "  Printed by: " + My.Settings.UserName, f, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            strFormat.Dispose()
            linefont.Dispose()
            mainfont.Dispose()
            f.Dispose()

        Catch ex As Exception
            ' Errors are logged and not rethrown, so the print job ends quietly.
            Dim sError As String = Title + " , Error  - unable to print item log   "
            ErrorMsgWrite.WriteMsg(sError, ex.Message, True)
        End Try
    End Sub


    ''' <summary>
    ''' No selection means nothing to load. If orderCache is not empty and already holds the
    ''' selected item number, the cached dataset is reused and the grid is left as it is.
    ''' </summary>
    Private Sub ViewOrdersCheckifLoaded()
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        If orderCache > "" AndAlso DataGridView1.SelectedRows(0).Cells("ItemNumber").Value = orderCache Then
            Exit Sub
        End If
        viewOrders()
        readOrders()
    End Sub

    Private Sub viewOrders()
        Try

            ' Clearing the key before the remote call means a failed load leaves orderCache empty,
            ' so the next check retries instead of trusting a partly cleared dataset.
            orderCache = ""
            dsOrdersCache.Clear()
            ' Activator.GetObject builds a .NET Remoting proxy for locationURI; no remote call
            ' happens until loadOrders is invoked.
            Dim ChannelProxy As IInventoryForm = DirectCast(Activator.GetObject( _
                                         GetType(IInventoryForm), _
                                         locationURI), IInventoryForm)
            ' Copy gives the page its own DataSet with the returned structure and rows. This
            ' dataset replaces the cleared one, and readOrders expects three tables in it:
            ' customer orders, stock orders and completed orders.
            dsOrdersCache = ChannelProxy.loadOrders(DataGridView1.SelectedRows(0).Cells("ItemNumber").Value, My.Settings.UserID, m_UserS).Copy
            ' The cache key is set only after a successful load.
            orderCache = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value

        Catch ex As Exception
            Dim sError As String = Title + " , Error  - unable to view Item Orders "

            ErrorMsgWrite.WriteMsg(sError, ex.Message, True)
            Exit Sub
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' ReadOnly is set True and then False; the later value holds, and setdgvOrders_cols makes each
    ''' column read-only instead.
    ''' </summary>
    Private Sub setdgvOrders_style()
        With dgvOnOrder
            .EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter

            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .ReadOnly = True
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = BorderStyle.None
            .ForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = False
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
        End With

    End Sub

    Private Sub setdgvOrders_cols()
        For Each col As DataGridViewColumn In dgvOnOrder.Columns

            col.ReadOnly = True
            If col.Name = "OrderQty" Then col.FillWeight = 50

        Next

    End Sub


    ''' <summary>
    ''' Renders one cached table chosen by the radio buttons: table 1 for stock orders, table 0 for
    ''' customer orders, table 2 for completed orders. If no table is loaded, or no radio is
    ''' checked, the grid stays unbound and the caption keeps its old text.
    ''' </summary>
    Private Sub readOrders()
        'sets grid style
        setdgvOrders_style()

        ' Unbinding first makes the next DataSource assignment regenerate columns, so
        ' hidden-column changes take effect.
        dgvOnOrder.DataSource = Nothing
        If dsOrdersCache.Tables.Count = 0 Then Exit Sub

        Dim BuildQty As Integer, PurchaseQty As Integer
        Dim customerBuildQty As Integer, CustOrderCount As Integer

        If RadioStockOrders.IsChecked Then
            ' Hiding has to happen before binding; the Hidden mapping stays on the cached dataset
            ' for later renders.
            dsOrdersCache.Tables(1).Columns("NonStock").ColumnMapping = MappingType.Hidden
            dsOrdersCache.Tables(1).Columns("ReSetCostsOnOrderComp").ColumnMapping = MappingType.Hidden

            For r = 0 To dsOrdersCache.Tables(1).Rows.Count - 1
                ' Only Build and Buy rows are totalled; other BuildBuy values appear in the grid
                ' and the line count but in neither quantity.
                If dsOrdersCache.Tables(1).Rows(r).Item("BuildBuy") = "Build" Then
                    BuildQty += dsOrdersCache.Tables(1).Rows(r).Item("OrderQty")
                ElseIf dsOrdersCache.Tables(1).Rows(r).Item("BuildBuy") = "Buy" Then
                    PurchaseQty += dsOrdersCache.Tables(1).Rows(r).Item("OrderQty")
                End If
                ' A Source of "0" is shown as blank.
                If dsOrdersCache.Tables(1).Rows(r).Item("Source") = "0" Then dsOrdersCache.Tables(1).Rows(r).Item("Source") = ""
                ' Dates are rewritten in place as short date strings. On a later render from the
                ' cache, they are parsed again from that formatted text.
                dsOrdersCache.Tables(1).Rows(r).Item("DateRaised") = Date.Parse(dsOrdersCache.Tables(1).Rows(r).Item("DateRaised")).ToString("d")

                dsOrdersCache.Tables(1).Rows(r).Item("DateReq") = Date.Parse(dsOrdersCache.Tables(1).Rows(r).Item("DateReq")).ToString("d")
                ' AckDate may be blank, so it is reformatted only when IsDate accepts it.
                If IsDate(dsOrdersCache.Tables(1).Rows(r).Item("AckDate")) Then dsOrdersCache.Tables(1).Rows(r).Item("AckDate") = Date.Parse(dsOrdersCache.Tables(1).Rows(r).Item("AckDate")).ToString("d")
            Next
            ' Commits the in-place display edits so the rows are not left marked as modified.
            dsOrdersCache.AcceptChanges()

            dgvOnOrder.DataSource = dsOrdersCache.Tables(1)
            ' Example: rows of Build 5, Buy 2 and Buy 4 give Total Orderlines 3, Purchase Qty 6,
            ' Build Qty 5 and Total Qty 11.
            txtCaptionText.Text = "Total Orderlines: " + dsOrdersCache.Tables(1).Rows.Count.ToString + "    Purchase Qty: " + PurchaseQty.ToString + "    Build Qty: " + BuildQty.ToString + "    Total Qty: " + (BuildQty + PurchaseQty).ToString

        ElseIf RadioCustomerOrders.IsChecked Then

            dsOrdersCache.Tables(0).Columns("NonStock").ColumnMapping = MappingType.Hidden
            dsOrdersCache.Tables(0).Columns("StockOrderX").ColumnMapping = MappingType.Hidden
            CustOrderCount = 0

            For r = 0 To dsOrdersCache.Tables(0).Rows.Count - 1
                If dsOrdersCache.Tables(0).Rows(r).Item("BuildBuy") = "Build" Then
                    customerBuildQty += dsOrdersCache.Tables(0).Rows(r).Item("OrderQty")
                ElseIf dsOrdersCache.Tables(0).Rows(r).Item("BuildBuy") = "Buy" Then
                    PurchaseQty += dsOrdersCache.Tables(0).Rows(r).Item("OrderQty")
                End If
                If dsOrdersCache.Tables(0).Rows(r).Item("Source") = "0" Then dsOrdersCache.Tables(0).Rows(r).Item("Source") = ""

                ' A StockOrderX of 0 blanks the StockOrder text, and a value of 1 is counted. If
                ' no row has 1, the whole StockOrder column is hidden below.
                If dsOrdersCache.Tables(0).Rows(r).Item("StockOrderX") = 0 Then dsOrdersCache.Tables(0).Rows(r).Item("StockOrder") = ""
                If dsOrdersCache.Tables(0).Rows(r).Item("StockOrderX") = 1 Then
                    CustOrderCount += 1
                End If

                dsOrdersCache.Tables(0).Rows(r).Item("DateRaised") = Date.Parse(dsOrdersCache.Tables(0).Rows(r).Item("DateRaised")).ToString("d")

                dsOrdersCache.Tables(0).Rows(r).Item("DateReq") = Date.Parse(dsOrdersCache.Tables(0).Rows(r).Item("DateReq")).ToString("d")
                If IsDate(dsOrdersCache.Tables(0).Rows(r).Item("AckDate")) Then dsOrdersCache.Tables(0).Rows(r).Item("AckDate") = Date.Parse(dsOrdersCache.Tables(0).Rows(r).Item("AckDate")).ToShortDateString
            Next
            dsOrdersCache.AcceptChanges()
            ' Hidden is set only when the count is zero and is never set back in this method.
            If CustOrderCount = 0 Then dsOrdersCache.Tables(0).Columns("StockOrder").ColumnMapping = MappingType.Hidden

            dsOrdersCache.Tables(0).Columns("ReSetCostsOnOrderComp").ColumnMapping = MappingType.Hidden

            dgvOnOrder.DataSource = dsOrdersCache.Tables(0)
            txtCaptionText.Text = "Total Orderlines: " + dsOrdersCache.Tables(0).Rows.Count.ToString + "    Purchase Qty: " + PurchaseQty.ToString + "    Build Qty: " + customerBuildQty.ToString + "    Total Qty: " + (customerBuildQty + PurchaseQty).ToString

        ElseIf RadioViewCompletedOrders.IsChecked Then
            Dim BuildQtyC As Integer, PurchaseQtyC As Integer
            For r = 0 To dsOrdersCache.Tables(2).Rows.Count - 1
                ' Rows with StatusID 27 stay in the grid and in Total Orderlines but are left out
                ' of the quantity totals.
                If dsOrdersCache.Tables(2).Rows(r).Item("StatusID") <> 27 Then
                    If dsOrdersCache.Tables(2).Rows(r).Item("BuildBuy") = "Build" Then
                        ' Completed totals add QtyReceived, not OrderQty.
                        BuildQtyC += dsOrdersCache.Tables(2).Rows(r).Item("QtyReceived")
                    ElseIf dsOrdersCache.Tables(2).Rows(r).Item("BuildBuy") = "Buy" Then
                        PurchaseQtyC += dsOrdersCache.Tables(2).Rows(r).Item("QtyReceived")
                    End If
                End If
                If dsOrdersCache.Tables(2).Rows(r).Item("Source") = "0" Then dsOrdersCache.Tables(2).Rows(r).Item("Source") = ""

                dsOrdersCache.Tables(2).Rows(r).Item("Completed") = Date.Parse(dsOrdersCache.Tables(2).Rows(r).Item("Completed")).ToShortDateString


                dsOrdersCache.Tables(2).Rows(r).Item("DateReq") = Date.Parse(dsOrdersCache.Tables(2).Rows(r).Item("DateReq")).ToShortDateString

            Next
            dsOrdersCache.AcceptChanges()
            ' StatusID is needed for the totals above, so it is hidden only after the loop and
            ' before binding.
            dsOrdersCache.Tables(2).Columns("StatusID").ColumnMapping = MappingType.Hidden

            dgvOnOrder.DataSource = dsOrdersCache.Tables(2)
            txtCaptionText.Text = "Total Orderlines: " + dsOrdersCache.Tables(2).Rows.Count.ToString + "    Purchased Qty: " + PurchaseQtyC.ToString + "    Built Qty: " + BuildQtyC.ToString + "    Total Qty: " + (BuildQtyC + PurchaseQtyC).ToString

        End If

        ' Runs after binding so it can reach the regenerated columns.
        setdgvOrders_cols()


    End Sub

    ''' <summary>
    ''' Each of the three radio handlers only re-renders the cached dataset for the newly checked
    ''' view.
    ''' </summary>
    Private Sub RadioStockOrders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        readOrders()
    End Sub

    Private Sub RadioCustomerOrders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        readOrders()
    End Sub

    Private Sub RadioViewCompletedOrders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        readOrders()
    End Sub

End Class
