' Builds the shipping page's printed sales-order item report and manages an interactive pick list
' of stock lines per customer and address. Printing runs through repeated PrintPage calls that
' share the row cursor lp and the page counter pc, so a multi-page report continues where the
' previous page stopped. The pick list keeps a master table, dtLinesPB, and a filtered table,
' dtShip, that is bound to dgvPickList. Rows in the two tables are matched through IndexKey and
' the grid's IndexKeyCopy column. Each pick edit, scan or removal updates both tables, calls
' AcceptChanges, and refreshes the caption through setPickCaption. Pick confirmation asks a
' remoting service at locationURI for a quantity.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports SharedFunctions
Imports System.Drawing
Imports System.Drawing.Printing
Imports pmsPrintFunctions
Imports pms_inv.rem_inv

Imports System.Array
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

Imports pms_inv.pms_inv_nl
Imports System.Runtime.InteropServices

Partial Public Class inv_ship_page
    Inherits System.Windows.Controls.Page

#Region "Fields - shipfiltereddatagridview"
    ''' <summary>
    ''' Passed as the last argument to the remote vPick call in both verPick and vPick.
    ''' </summary>
    Dim m_UserS As String
    ''' <summary>
    ''' Sales order lines printed by salesRef_PrintPage; findPickItem also returns early while this
    ''' table has no rows.
    ''' </summary>
    Dim dtLines As New DataTable
    ''' <summary>
    ''' Master pick-list table holding lines for every customer; its rows are located by the
    ''' IndexKey column and carry the Picked and StockQty values that edits write back.
    ''' </summary>
    Dim dtLinesPB As DataTable
    ''' <summary>
    ''' Read by row position using cmbStockPickCustomers.SelectedIndex, so its row order must match
    ''' the combo's item order.
    ''' </summary>
    Dim dtPickListCustomers As DataTable
    ''' <summary>
    ''' Remoting endpoint handed to Activator.GetObject for the rem_gen.Ishipping proxy.
    ''' </summary>
    Dim locationURI As String

    ''' <summary>
    ''' Pick lines currently shown in dgvPickList, either filtered to one customer and address or
    ''' holding every line when "view all" is checked.
    ''' </summary>
    Dim dtShip As DataTable
    ''' <summary>
    ''' Gate for filterPickList: while this is 0, filtering does nothing and dtShip keeps its
    ''' current contents.
    ''' </summary>
    Dim lf As Integer
    ''' <summary>
    ''' Index of the next dtLines row to print; it persists across PrintPage calls so page two
    ''' resumes at the first unprinted row.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Running page number, incremented once per printed page and drawn in the footer.
    ''' </summary>
    Dim pc As Integer

#End Region
    ''' <summary>
    ''' Draws one report page: a heading block, one header row of column captions, as many
    ''' two-line-high detail rows as fit above the footer, and a footer. It sets HasMorePages while
    ''' dtLines still has unprinted rows. Because lp and pc are fields, the output continues from
    ''' whatever values they hold when the print run starts.
    ''' </summary>
    Private Sub salesRef_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim LinesOnPage As Integer
        Dim ColumnIndex As Integer
        Dim ColumnCount As Integer

        Dim drawFont As Font
        Dim ReportFont As Font
        Dim HFont As Font
        Dim stringFormat As StringFormat
        Dim MarginLeft As Single
        Dim MarginTop As Single
        Dim linesPerPage As Single
        Dim MLinesPerPage As Single
        Dim nodeheight As Single
        Dim detailHeight As Single
        Dim Ln_Start As New Point
        Dim Ln_end As New Point
        Dim L As Integer
        Dim cl As Integer
        Dim colWidth As Integer
        Dim dc As DataColumn
        Dim c_start As New Point
        Dim c_end As New Point
        Dim rfpo As RectangleF

        Dim rfProNo As RectangleF
        Dim rfVendor As RectangleF
        Dim rfItemNumber As RectangleF
        Dim rfDescription As RectangleF
        Dim rfStock As RectangleF
        Dim rfQTY As RectangleF
        Dim rfUnit As RectangleF
        Dim rfClose As RectangleF
        Dim h1 As String
        Dim showC As Rectangle

        Try

            drawFont = New Font("Times New Roman", 14, FontStyle.Bold)
            ReportFont = New Font("Arial", 10)
            HFont = New Font("Arial", 7)

            showC = e.MarginBounds

            MarginLeft = showC.Left
            showC = e.MarginBounds

            MarginTop = showC.Top
            nodeheight = HFont.GetHeight(e.Graphics)
            detailHeight = ReportFont.GetHeight(e.Graphics)

            'print the page

            e.Graphics.DrawString(My.Settings.AccountName, drawFont, Brushes.Black, MarginLeft, MarginTop)
            ' Two detail-font line heights separate the account name from the report title.
            MarginTop = MarginTop + detailHeight
            MarginTop = MarginTop + detailHeight
            e.Graphics.DrawString("Sales Order Items", ReportFont, Brushes.Black, MarginLeft, MarginTop)



            MarginTop = MarginTop + nodeheight
            MarginTop = MarginTop + nodeheight

            ' With no customer selected, the page ends after the title block; HasMorePages keeps
            ' its default of False, and the Finally block still disposes the fonts.
            If dgvShipCustomers.SelectedRows.Count = 0 Then
                Exit Sub
            End If

            e.Graphics.DrawString("Customer:  " + dgvShipCustomers.SelectedRows(0).Cells("Customer").Value + "   Sales Order Ref: " + dgvShipCustomers.SelectedRows(0).Cells("SalesOrderRef").Value, HFont, Brushes.Black, MarginLeft, MarginTop)
            MarginTop = MarginTop + nodeheight
            MarginTop = MarginTop + nodeheight
            showC = e.MarginBounds
            Ln_Start = New Point(showC.Left, MarginTop)
            showC = e.MarginBounds

            Ln_end = New Point(showC.Right, MarginTop)

            e.Graphics.DrawLine(Pens.Black, Ln_Start, Ln_end)


            'draw column heading

            MarginTop = MarginTop + nodeheight
            showC = e.MarginBounds
            L = showC.Right - showC.Left
            cl = 0

            For Each dc In dtLines.Columns
                If dc.ColumnMapping <> MappingType.Hidden Then
                    cl = cl + 1
                End If
            Next
            ' The base width is one seventh of the margin width. For a 650-unit margin,
            ' CInt(92.86) gives 93, so the columns are WorkOrderID 83, ItemNumber 123, Description
            ' 143, OrderQty 50, StockQty 50, Warehouse 113 and Location 143.
            colWidth = CInt(L / 7)

            ' Only these seven column names are printed. Any other non-hidden column gets no
            ' caption and no x-advance, and these offsets must match the rectangle widths used for
            ' the detail rows below.
            For Each dc In dtLines.Columns
                If dc.ColumnMapping <> MappingType.Hidden Then
                    If dc.ColumnName.ToString = "WorkOrderID" Then

                        e.Graphics.DrawString(dc.ColumnName.ToString, HFont, Brushes.Black, MarginLeft, MarginTop)
                        MarginLeft += colWidth - 10
                    ElseIf dc.ColumnName.ToString = "ItemNumber" Then
                        e.Graphics.DrawString(dc.ColumnName.ToString, HFont, Brushes.Black, MarginLeft, MarginTop)
                        MarginLeft += colWidth + 30
                    ElseIf dc.ColumnName.ToString = "ItemDescription" Then
                        e.Graphics.DrawString("Description", HFont, Brushes.Black, MarginLeft, MarginTop)
                        MarginLeft += colWidth + 50
                    ElseIf dc.ColumnName.ToString = "OrderQty" Then
                        e.Graphics.DrawString(dc.ColumnName.ToString, HFont, Brushes.Black, MarginLeft, MarginTop)
                        MarginLeft += 50
                    ElseIf dc.ColumnName.ToString = "StockQty" Then
                        e.Graphics.DrawString(dc.ColumnName.ToString, HFont, Brushes.Black, MarginLeft, MarginTop)
                        MarginLeft += 50
                    ElseIf dc.ColumnName.ToString = "Warehouse" Then
                        e.Graphics.DrawString(dc.ColumnName.ToString, HFont, Brushes.Black, MarginLeft, MarginTop)
                        MarginLeft += colWidth + 20
                    ElseIf dc.ColumnName.ToString = "Location" Then
                        e.Graphics.DrawString(dc.ColumnName.ToString, HFont, Brushes.Black, MarginLeft, MarginTop)
                        MarginLeft += colWidth + 50
                    End If
                End If
            Next

            MarginTop = MarginTop + nodeheight
            MarginTop = MarginTop + nodeheight
            'draw detail records 
            showC = e.MarginBounds
            MarginLeft = showC.Left
            ' Ellipsis trimming cuts off text that would overflow its fixed-width cell rectangle.
            Dim drawFormat As New StringFormat
            drawFormat.Trimming = StringTrimming.EllipsisCharacter
            Dim i As Integer
            showC = e.MarginBounds
            ' Each detail row advances two header-font heights. For example, with the bottom
            ' margin at 1050, the rows starting at 200 and nodeheight 11, the result is CInt(830 /
            ' 22) = CInt(37.7) = 38 rows.
            MLinesPerPage = CInt(((showC.Bottom - 20) - MarginTop) / (nodeheight + nodeheight))


            LinesOnPage = 0
            While LinesOnPage < MLinesPerPage

                ' Stops early on the last page once every row has been printed.
                If lp = dtLines.Rows.Count Then Exit While

                'Print the detail lines
                For ColumnIndex = 0 To dtLines.Columns.Count - 1
                    If dtLines.Columns(ColumnIndex).ColumnMapping <> MappingType.Hidden Then

                        If dtLines.Columns(ColumnIndex).ColumnName.ToString = "WorkOrderID" Then
                            rfpo = New RectangleF(MarginLeft, MarginTop, colWidth - 10, nodeheight)
                            e.Graphics.DrawString(dtLines.Rows(lp).Item(ColumnIndex), HFont, Brushes.Black, rfpo, drawFormat)
                            MarginLeft += rfpo.Width

                        ElseIf dtLines.Columns(ColumnIndex).ColumnName.ToString = "ItemNumber" Then
                            rfProNo = New RectangleF(MarginLeft, MarginTop, colWidth + 30, nodeheight)
                            e.Graphics.DrawString(dtLines.Rows(lp).Item(ColumnIndex), HFont, Brushes.Black, rfProNo, drawFormat)
                            MarginLeft += rfProNo.Width

                        ElseIf dtLines.Columns(ColumnIndex).ColumnName.ToString = "ItemDescription" Then
                            rfVendor = New RectangleF(MarginLeft, MarginTop, colWidth + 50, nodeheight)
                            e.Graphics.DrawString(dtLines.Rows(lp).Item(ColumnIndex), HFont, Brushes.Black, rfVendor, drawFormat)
                            MarginLeft += rfVendor.Width

                        ElseIf dtLines.Columns(ColumnIndex).ColumnName.ToString = "OrderQty" Then
                            rfItemNumber = New RectangleF(MarginLeft, MarginTop, 50, nodeheight)
                            e.Graphics.DrawString(dtLines.Rows(lp).Item(ColumnIndex), HFont, Brushes.Black, rfItemNumber, drawFormat)
                            MarginLeft += rfItemNumber.Width

                        ElseIf dtLines.Columns(ColumnIndex).ColumnName.ToString = "StockQty" Then
                            rfDescription = New RectangleF(MarginLeft, MarginTop, 50, nodeheight)
                            e.Graphics.DrawString(dtLines.Rows(lp).Item(ColumnIndex), HFont, Brushes.Black, rfDescription, drawFormat)
                            ' StockQty advances by a fixed 50, the same width as its rectangle.
                            MarginLeft += 50

                        ElseIf dtLines.Columns(ColumnIndex).ColumnName.ToString = "Warehouse" Then
                            rfStock = New RectangleF(MarginLeft, MarginTop, CSng(colWidth + 20), nodeheight)
                            e.Graphics.DrawString(dtLines.Rows(lp).Item(ColumnIndex), HFont, Brushes.Black, rfStock, drawFormat)
                            MarginLeft += rfStock.Width

                        ElseIf dtLines.Columns(ColumnIndex).ColumnName.ToString = "Location" Then
                            rfQTY = New RectangleF(MarginLeft, MarginTop, CSng(colWidth + 50), nodeheight)
                            e.Graphics.DrawString(dtLines.Rows(lp).Item(ColumnIndex), HFont, Brushes.Black, rfQTY, drawFormat)
                            MarginLeft += rfQTY.Width

                        End If

                    End If

                Next

                MarginTop = MarginTop + nodeheight
                MarginTop = MarginTop + nodeheight
                showC = e.MarginBounds
                MarginLeft = showC.Left
                LinesOnPage = LinesOnPage + 1
                lp = lp + 1

            End While
            ' Telling the print system another page follows causes this handler to run again,
            ' starting from the advanced lp.
            If lp < dtLines.Rows.Count Then e.HasMorePages = True Else e.HasMorePages = False
            'page no
            'draw closing line

            showC = e.MarginBounds
            ' The closing rule sits 10 units above the bottom margin, and the footer text is drawn
            ' at the margin's bottom edge.
            c_start = New Point(showC.Left, showC.Bottom - 10)
            showC = e.MarginBounds

            c_end = New Point(showC.Right, showC.Bottom - 10)
            e.Graphics.DrawLine(Pens.Black, c_start, c_end)
            pc = pc + 1

            e.Graphics.DrawString("Page: " + pc.ToString, HFont, Brushes.Black, CSng(e.MarginBounds.Right - 50), e.MarginBounds.Bottom)
            ' Reads the selected customer row again, so it relies on the selection check made
            ' earlier on this page.
            e.Graphics.DrawString(dgvShipCustomers.SelectedRows(0).Cells("AccountID").Value.ToString + "   Date Printed: " + Now + "  Printed by: " + My.Settings.UserName, HFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            drawFormat.Dispose()
        Catch ex As Exception
            h1 = Title + " , Error  - unable to print shipping ref details  "
            ErrorMsgWrite.WriteMsg(h1, ex.Message, True)
        Finally
            ' Fonts are released even on the early exit or an exception, because Exit Sub inside
            ' Try still runs Finally.
            If drawFont IsNot Nothing Then drawFont.Dispose()
            If ReportFont IsNot Nothing Then ReportFont.Dispose()
            If HFont IsNot Nothing Then HFont.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Moves the grid's current cell up one row and refreshes the row counter. It does nothing with
    ''' no selection or when the first row is selected.
    ''' </summary>
    Private Sub btnPreviousPick_Click(sender As System.Object, e As System.EventArgs)

        If dgvPickList.SelectedRows.Count = 0 Then Exit Sub
        If dgvPickList.SelectedRows(0).Index = 0 Then Exit Sub
        ' Setting CurrentCell is what moves the grid position; column 0 is used only as a target
        ' cell.
        dgvPickList.CurrentCell = dgvPickList.Rows(dgvPickList.CurrentCell.RowIndex - 1).Cells(0)

        setPickCaption()

    End Sub

    ''' <summary>
    ''' Mirror of the previous-row button: it steps down one row and stops at the last row.
    ''' </summary>
    Private Sub btnNextPick_Click(sender As System.Object, e As System.EventArgs)
        If dgvPickList.SelectedRows.Count = 0 Then Exit Sub
        If dgvPickList.SelectedRows(0).Index = dgvPickList.Rows.Count - 1 Then Exit Sub
        dgvPickList.CurrentCell = dgvPickList.Rows(dgvPickList.CurrentCell.RowIndex + 1).Cells(0)

        setPickCaption()

    End Sub

    ''' <summary>
    ''' Jumps to a 1-based row number typed into txtCurrentRowPick, ignoring anything that is not a
    ''' whole number in the range 1 to the row count.
    ''' </summary>
    Private Sub btnFindPick_Click(sender As System.Object, e As System.EventArgs)
        Dim R As Integer

        If WholeNumber.valid(txtCurrentRowPick.Text) = False Then
            Exit Sub
        End If
        R = CInt(txtCurrentRowPick.Text)
        If R > dgvPickList.Rows.Count Or R < 1 Then
            Exit Sub
        End If
        ' Typing 5 scrolls so grid row index 4 is the top visible row and makes it current.
        dgvPickList.FirstDisplayedScrollingRowIndex = R - 1
        dgvPickList.CurrentCell = dgvPickList.Rows(R - 1).Cells(0)

        setPickCaption()

    End Sub

    ''' <summary>
    ''' Clears any earlier validation message on the row and its Picked cell each time a cell is
    ''' validated, such as the "no longer exists" text set in editPickNote.
    ''' </summary>
    Private Sub dgvPickList_CellValidating(sender As Object, e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvPickList.CellValidating
        dgvPickList.Rows(e.RowIndex).ErrorText = ""
        dgvPickList.Rows(e.RowIndex).Cells("Picked").ErrorText = ""

        If dgvPickList.Columns(e.ColumnIndex).Name = "Picked" Then
            setPickCaption()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the pick caption and row counter from dtShip. For example, 10 lines with 3 marked
    ''' "No" and row index 2 selected show "Pick Lines: 10   Not Picked: 3" and "Row 3 of 10".
    ''' </summary>
    Private Sub setPickCaption()

        Dim R As Integer
        Dim dr As Integer
        Dim Note As String
        Dim c As Integer
        Dim cp As Integer
        Dim i As Integer

        i = cmbStockPickCustomers.SelectedIndex

        Note = ""
        If i >= 0 Then
            ' The customer row is found by the combo's index, matching the lookup used in
            ' filterPickList.
            Note = dtPickListCustomers.Rows(i)("PickNote")
        End If

        cp = 0
        ' Not Picked counts rows whose Picked value is exactly "No"; any other value counts as
        ' picked.
        For c = 0 To dtShip.Rows.Count - 1
            If dtShip.Rows(c)("Picked") = "No" Then
                cp = cp + 1
            End If
        Next
        ' Only the caption prefix depends on the view-all checkbox; the counts always come from
        ' dtShip.
        If chkViewAllPickLists.IsChecked = False Then

            txtPickedCaption.Text = "Pick Lines: " + dtShip.Rows.Count.ToString + "   Not Picked: " + cp.ToString
        Else
            txtPickedCaption.Text = "All Pick Lines: " + dtShip.Rows.Count.ToString + "   Not Picked: " + cp.ToString
        End If

        ' With no selected row, R stays -1, so the counter reads "Row 0 of N".
        R = -1
        If dgvPickList.SelectedRows.Count > 0 Then R = dgvPickList.SelectedRows(0).Index

        lblRowPick.Text = "Row " + (R + 1).ToString + " of " + dtShip.Rows.Count.ToString
        txtCurrentRowPick.Text = (R + 1).ToString
    End Sub


    Private Sub cmbStockPickCustomers_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        'gets the saved stock picks 

        Dim SelectedTabItem As TabItem = TabControl1.SelectedItem
        ' Filtering happens only while the stock pick tab is showing, so changing the combo on
        ' other tabs leaves dtShip untouched.
        If SelectedTabItem.Name.ToString = "TabPageStockPick" Then
            filterPickList()
        End If

        ' SelectionChanged is a bubbling routed event. Marking it handled stops enclosing
        ' selectors, such as TabControl1, from reacting to the combo's change.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Switches between showing every master pick line and the lines for the selected customer and
    ''' address.
    ''' </summary>
    Private Sub chkViewAllPickLists_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If chkViewAllPickLists.IsChecked = True Then
            dtShip.Clear()
            ' dtShip becomes a new empty table with the master table's schema, and each master row
            ' index is passed to createShipDatatable. The grid is then rebound, because it still
            ' points at the old table object.
            dtShip = dtLinesPB.Clone
            For r = 0 To dtLinesPB.Rows.Count - 1
                createShipDatatable(r)
            Next
            resetHiddenColumns()
            dgvPickList.DataSource = dtShip

            setPickCaption()

        Else
            ' Returning to the filtered view goes through filterPickList, so its early exits leave
            ' the full list on screen.
            filterPickList()
            resetHiddenColumns()
        End If
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Refills dtShip with the master rows whose AccountID and AddressID both equal those of the
    ''' customer row chosen in cmbStockPickCustomers, then rebinds the grid and refreshes the
    ''' caption.
    ''' </summary>
    Private Sub filterPickList()
        Dim i As Integer
        Dim CustomerID As Integer
        Dim AddressID As Integer
        Dim ItemNo As String
        Dim PickedQty As Integer
        Dim ItemStatus As String
        Dim JobNote As String
        Dim h1 As String
        Dim Warehouse As String
        Dim Location As String
        Dim r As Integer
        Dim IndexKey As Integer

        Try
            ' Nothing happens while lf is 0, while the master table is empty, or while no customer
            ' is selected.
            If lf = 0 Then Exit Sub

            If dtLinesPB.Rows.Count = 0 Then
                Exit Sub
            End If
            i = cmbStockPickCustomers.SelectedIndex
            If i < 0 Then
                Exit Sub

            End If
            ' Both keys come from dtPickListCustomers at the combo's index, so a customer with
            ' several addresses has separate entries.
            CustomerID = dtPickListCustomers.Rows(i)("AccountID")
            AddressID = dtPickListCustomers.Rows(i)("AddressID")
            ' dtShip keeps its current schema; only its rows are replaced.
            dtShip.Clear()
            For i = 0 To dtLinesPB.Rows.Count - 1
                If dtLinesPB.Rows(i)("AccountID") = CustomerID And dtLinesPB.Rows(i)("AddressID") = AddressID Then
                    createShipDatatable(i)

                End If
            Next

            dgvPickList.DataSource = dtShip
            setPickCaption()
        Catch ex As Exception
            h1 = Title + " , Error  - unable to get saved pick list "
            ErrorMsgWrite.WriteMsg(h1, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the pick dialog for the selected row and, when that row still exists and is not the
    ''' last, moves to the next row so lines can be worked through in order.
    ''' </summary>
    Private Sub dgvPickList_DoubleClick(sender As Object, e As System.EventArgs) Handles dgvPickList.DoubleClick

        If dgvPickList.SelectedRows.Count = 0 Then Exit Sub
        editPickNote()

        ' Selection is checked again because the dialog's remove option can delete the row that
        ' was selected.
        If dgvPickList.SelectedRows.Count > 0 Then
            If dgvPickList.SelectedRows(0).Index < dgvPickList.Rows.Count - 1 Then
                dgvPickList.CurrentCell = dgvPickList.Rows(dgvPickList.CurrentCell.RowIndex + 1).Cells(0)
                setPickCaption()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same edit-then-advance sequence as double-clicking a row.
    ''' </summary>
    Private Sub btnEditPick_Click(sender As System.Object, e As System.EventArgs)
        If dgvPickList.SelectedRows.Count = 0 Then Exit Sub
        editPickNote()

        If dgvPickList.SelectedRows.Count > 0 Then
            If dgvPickList.SelectedRows(0).Index < dgvPickList.Rows.Count - 1 Then
                dgvPickList.CurrentCell = dgvPickList.Rows(dgvPickList.CurrentCell.RowIndex + 1).Cells(0)
                setPickCaption()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected pick line from the grid, from dtShip and from the master table,
    ''' locating the master row by the grid's IndexKeyCopy value.
    ''' </summary>
    Private Sub btnRemovePickItem_Click(sender As System.Object, e As System.EventArgs)
        Dim i As Integer
        Dim IndexKey As Integer
        Dim h1 As String
        If dgvPickList.SelectedRows.Count = 0 Then Exit Sub
        IndexKey = CInt(dgvPickList.SelectedRows(0).Cells("IndexKeyCopy").Value)
        ' When a match exists, the loop exits with i holding the index of the first master row
        ' that has this IndexKey.
        For i = 0 To dtLinesPB.Rows.Count - 1
            If dtLinesPB.Rows(i)("IndexKey") = IndexKey Then
                Exit For
            End If

        Next i
        removeFromPickList(IndexKey, i)

    End Sub

    ''' <summary>
    ''' Enter or Escape in the item box runs a lookup of the typed item number and returns focus to
    ''' the box for the next entry.
    ''' </summary>
    Private Sub txtNewPickItem_Keydown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Enter Then

            findPickItem()
            txtNewPickItem.Focus()
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Marks the first grid row whose ItemNumber matches the typed text, ignoring case, as picked,
    ''' and copies that state to the master row with the same IndexKey.
    ''' </summary>
    Private Sub findPickItem()
        ' The guard checks dtLines, not the grid, so no search runs while the sales-order lines
        ' table is empty.
        If dtLines.Rows.Count = 0 Then Exit Sub

        Dim d As String
        Dim i As Integer
        Dim f As String
        Dim j As Integer
        Dim h1 As String
        Try
            f = ""

            d = txtNewPickItem.Text
            For i = 0 To dgvPickList.Rows.Count - 1
                f = dgvPickList.Rows(i).Cells("ItemNumber").Value
                If String.Compare(d, f, True) = 0 Then
                    dgvPickList.Rows(i).Cells("Picked").Value = "Yes"
                    ' The grid row's IndexKeyCopy links it to its master row, so both tables show
                    ' the same Picked state.
                    For j = 0 To dtLinesPB.Rows.Count - 1
                        If dtLinesPB.Rows(j)("IndexKey") = CInt(dgvPickList.Rows(i).Cells("IndexKeyCopy").Value) Then
                            dtLinesPB.Rows(j)("Picked") = "Yes"
                            Exit For
                        End If
                    Next
                    ' Only the first matching grid row is marked; later rows with the same item
                    ' number stay unchanged.
                    Exit Sub

                End If
            Next i
            ' Reached only when no grid row matches the typed item number.
            MsgBox("Record not found ", MsgBoxStyle.Exclamation, "Find")
        Catch ex As Exception
            h1 = Title + " , Error  - unable to select item  "
            ErrorMsgWrite.WriteMsg(h1, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Asks the remote shipping service how much of the quantity can be picked for this job and
    ''' item. It returns True when the reply is at least Qty, and False when it is below Qty or the
    ''' call throws. For example, Qty 5 with a reply of 3 gives False.
    ''' </summary>
    Private Function verPick(ByVal JobNo As String, ByVal ItemNumber As String, ByVal Qty As Integer) As Boolean
        Dim objRemObject As rem_gen.Ishipping
        Dim i As Integer
        Dim h1 As String

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' Activator.GetObject returns a remoting proxy for the URI; the network call happens
            ' on the vPick invocation.
            objRemObject = CType(Activator.GetObject(GetType(rem_gen.Ishipping), locationURI), rem_gen.Ishipping)
            i = objRemObject.vPick(JobNo, ItemNumber, Qty, My.Settings.UserID, m_UserS)
            If Qty > i Then
                verPick = False
            Else
                verPick = True
            End If
        Catch ex As Exception
            h1 = Title + " , Error  - unable to vpick "
            ErrorMsgWrite.WriteMsg(h1, ex.Message, True)

        End Try

    End Function
    ''' <summary>
    ''' Shows the pick dialog for the selected row and applies the chosen option. Option 1 confirms
    ''' the pick, 2 removes the line, 3 marks it unpicked and 4 cancels. It returns False on a
    ''' failed confirmation or a cancel, and True otherwise, including after an exception is logged.
    ''' </summary>
    Private Function editPickNote() As Boolean
        Dim frmDLG As frmShippingPickDLG
        Dim i As Integer
        Dim IndexKey As Integer
        Dim r As Integer
        Dim h1 As String
        Dim rr As Integer
        Dim j As Integer
        Try
            frmDLG = New frmShippingPickDLG

            IndexKey = dgvPickList.SelectedRows(0).Cells("IndexKeyCopy").Value
            frmDLG.lblLocation.Text = "Location: " + dgvPickList.SelectedRows(0).Cells("Location").Value
            frmDLG.lblItem.Text = "Item: " + dgvPickList.SelectedRows(0).Cells("ItemNumber").Value

            ' The dialog opens with the row's current stock quantity; the user's quantity comes
            ' back in txtQty.
            frmDLG.Qty = CInt(dgvPickList.SelectedRows(0).Cells("StockQty").Value)
            frmDLG.ShowDialog()

            If frmDLG.DialogResult = System.Windows.Forms.DialogResult.OK Then
                i = frmDLG.optionSel
                If i = 1 Then
                    ' Verification sends the row's existing StockQty, not the quantity typed in
                    ' the dialog.
                    If verPick(dgvPickList.SelectedRows(0).Cells("WorkOrderID").Value, dgvPickList.SelectedRows(0).Cells("ItemNumber").Value, dgvPickList.SelectedRows(0).Cells("StockQty").Value) = False Then

                        dgvPickList.SelectedRows(0).Cells("Picked").Value = "No"
                        dgvPickList.SelectedRows(0).Cells("Picked").ErrorText = "Pick item record no longer exists"

                        For j = 0 To dtLinesPB.Rows.Count - 1
                            If dtLinesPB.Rows(j)("IndexKey") = IndexKey Then
                                dtLinesPB.Rows(j)("Picked") = "No"
                                dtLinesPB.Rows(j)("StockQty") = CInt(frmDLG.txtQty.Text)

                                Exit For
                            End If
                        Next
                        ' Committing here clears the edits' pending state before the early return;
                        ' the dialog is still disposed in Finally.
                        dtShip.AcceptChanges()
                        dtLinesPB.AcceptChanges()

                        Return False

                    Else
                        dgvPickList.SelectedRows(0).Cells("Picked").Value = "Yes"
                        ' A smaller or equal entry updates the quantity in the grid and in the
                        ' master row and marks the master row picked. For example, with StockQty
                        ' 10, entering 6 stores 6, while entering 12 leaves 10 and changes only
                        ' the grid's Picked cell.
                        If CInt(frmDLG.txtQty.Text) <= dgvPickList.SelectedRows(0).Cells("StockQty").Value Then
                            dgvPickList.SelectedRows(0).Cells("StockQty").Value = CInt(frmDLG.txtQty.Text)

                            For j = 0 To dtLinesPB.Rows.Count - 1
                                If dtLinesPB.Rows(j)("IndexKey") = IndexKey Then
                                    dtLinesPB.Rows(j)("Picked") = "Yes"
                                    dtLinesPB.Rows(j)("StockQty") = CInt(frmDLG.txtQty.Text)
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                ElseIf i = 2 Then
                    ' Finds the master row index that removeFromPickList needs, in the same way as
                    ' the remove button.
                    For rr = 0 To dtLinesPB.Rows.Count - 1
                        If dtLinesPB.Rows(rr)("IndexKey") = IndexKey Then
                            Exit For
                        End If
                    Next
                    removeFromPickList(IndexKey, rr)
                ElseIf i = 3 Then
                    dgvPickList.SelectedRows(0).Cells("Picked").Value = "No"
                    For j = 0 To dtLinesPB.Rows.Count - 1
                        If dtLinesPB.Rows(j)("IndexKey") = IndexKey Then
                            dtLinesPB.Rows(j)("Picked") = "No"

                            Exit For
                        End If
                    Next
                ElseIf i = 4 Then
                    'cancel update
                    Return False
                End If

                ' AcceptChanges leaves every edited row Unchanged in both tables after any option
                ' except cancel.
                dtShip.AcceptChanges()
                dtLinesPB.AcceptChanges()


                setPickCaption()

            End If
            frmDLG.Close()


        Catch ex As Exception
            h1 = Title + " , Error  - unable to edit pick list  "
            ErrorMsgWrite.WriteMsg(h1, ex.Message, True)

        Finally
            If frmDLG IsNot Nothing Then frmDLG.Dispose()
        End Try
        ' Reached after a logged exception as well, so errors still report True.
        editPickNote = True
    End Function
    ''' <summary>
    ''' Requires a selected grid row and p equal to the master-table index of the same line. The
    ''' grid row is removed first, then the master row.
    ''' </summary>
    Private Sub removeFromPickList(ByVal IndexKey As Integer, ByVal p As Integer)
        Dim CustomerID As Integer
        Dim AddressID As Integer

        CustomerID = dgvPickList.SelectedRows(0).Cells("AccountID").Value
        AddressID = dgvPickList.SelectedRows(0).Cells("AddressID").Value
        ' Removing a row from the bound grid deletes its dtShip row, and AcceptChanges then drops
        ' it from the table.
        dgvPickList.Rows.RemoveAt(dgvPickList.SelectedRows(0).Index)
        dtShip.AcceptChanges()

        ' Delete followed by AcceptChanges removes the row from the collection, which shifts every
        ' later master index down by one.
        dtLinesPB.Rows(p).Delete()
        dtLinesPB.AcceptChanges()
    End Sub


    ''' <summary>
    ''' Calls the same remote method as verPick but with the opposite test. It returns True when the
    ''' reply is no more than Qty. For example, Qty 5 with a reply of 3 gives True and a reply of 7
    ''' gives False. An exception is logged and gives False.
    ''' </summary>
    Private Function vPick(ByVal JobNo As String, ByVal ItemNumber As String, ByVal Qty As Integer) As Boolean
        Dim objRemObject As rem_gen.Ishipping
        Dim i As Integer
        Dim h1 As String
        Try


            objRemObject = CType(Activator.GetObject(GetType(rem_gen.Ishipping), locationURI), rem_gen.Ishipping)
            i = objRemObject.vPick(JobNo, ItemNumber, Qty, My.Settings.UserID, m_UserS)
            If Qty < i Then
                vPick = False
            Else
                vPick = True
            End If
        Catch ex As Exception
            h1 = Title + " , Error  - unable to verify pick "
            ErrorMsgWrite.WriteMsg(h1, ex.Message, True)

        End Try
    End Function
    ''' <summary>
    ''' Deletes the first master pick row with this IndexKey; callers receive the Integer default of
    ''' 0.
    ''' </summary>
    Private Function deletePickList(ByVal IndexKey As Integer) As Integer
        Dim p As Integer
        For p = 0 To dtLinesPB.Rows.Count - 1
            ' The loop must exit right after AcceptChanges, because the row collection has just
            ' shrunk and its indexes have shifted.
            If dtLinesPB.Rows(p)("IndexKey") = IndexKey Then
                dtLinesPB.Rows(p).Delete()
                dtLinesPB.AcceptChanges()
                Exit For
            End If
        Next
    End Function
    ''' <summary>
    ''' Deletes the first dtLines row whose WorkOrderID matches, exiting at once for the same
    ''' shrinking-index reason. Callers receive 0.
    ''' </summary>
    Private Function deleteShippingLoad(ByVal WorkOrderID As String, ByVal AddressID As Integer) As Integer
        Dim i As Integer
        For i = 0 To dtLines.Rows.Count - 1
            If dtLines.Rows(i)("WorkOrderID") = WorkOrderID Then
                dtLines.Rows(i).Delete()
                dtLines.AcceptChanges()
                Exit For
            End If
        Next


    End Function

End Class
