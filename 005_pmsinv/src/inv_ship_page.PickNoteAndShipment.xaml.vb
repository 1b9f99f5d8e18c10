' Builds and prints the pick note for the selected customer and hands the picked lines to the
' shipping dialog for shipment. Lines are copied from dtLinesPB into dtShip, which feeds
' dgvPickList, where Picked is the only editable column. The print handler walks the grid rows
' page by page, and the shipment handler reads dtShip and dtPickListCustomers at the combo's
' SelectedIndex. After a successful shipment it removes the shipped pick and load entries and
' marks the sales order and customer rows as shipped. Tab changes and date changes both go through
' loadpage, which picks the loader for the visible tab.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Windows.Forms
Imports pmsPrintFunctions
Imports System.Printing
Imports System.Windows.Xps.Packaging
Imports System.Windows.Xps

Partial Public Class inv_ship_page
    Inherits System.Windows.Controls.Page


    ''' <summary>
    ''' Sales orders whose SalesOrderRef gets ": Shipped" appended once a shipment that contains
    ''' them completes.
    ''' </summary>
    Dim dtSalesOrders As DataTable

    ''' <summary>
    ''' Attribute cache passed to the shipping dialog as a copy, so changes made in the dialog do
    ''' not reach this page's cache.
    ''' </summary>
    Dim dsoeAttributesCache As DataSet

    ''' <summary>
    ''' Appends row i of dtLinesPB to dtShip field by field, storing the source IndexKey as
    ''' IndexKeyCopy, which is later used to delete the pick list entry. AcceptChanges runs after
    ''' every add, so each copied row is left in the Unchanged state rather than Added.
    ''' </summary>
    Private Sub createShipDatatable(ByVal i As Integer)
        Dim newRow As DataRow
        newRow = dtShip.NewRow()
        newRow("IndexKeyCopy") = dtLinesPB.Rows(i).Item("IndexKey")
        newRow("ItemDescription") = dtLinesPB.Rows(i).Item("ItemDescription")
        newRow("WorkOrderID") = dtLinesPB.Rows(i).Item("WorkOrderID")
        newRow("StockQty") = dtLinesPB.Rows(i).Item("StockQty")
        newRow("Warehouse") = dtLinesPB.Rows(i).Item("Warehouse")
        newRow("OrderQty") = dtLinesPB.Rows(i).Item("OrderQty")
        newRow("UnitQty") = dtLinesPB.Rows(i).Item("UnitQty")
        newRow("CustRef") = dtLinesPB.Rows(i).Item("CustRef")
        newRow("ContractNo") = dtLinesPB.Rows(i).Item("ContractNo")
        newRow("UnitDescription") = dtLinesPB.Rows(i).Item("UnitDescription")
        newRow("Location") = dtLinesPB.Rows(i).Item("Location")
        newRow("ItemNumber") = dtLinesPB.Rows(i).Item("ItemNumber")
        newRow("AccountID") = dtLinesPB.Rows(i).Item("AccountID")
        newRow("AddressID") = dtLinesPB.Rows(i).Item("AddressID")
        newRow("UnitPrice") = dtLinesPB.Rows(i).Item("UnitPrice")
        newRow("ItemDiscount") = dtLinesPB.Rows(i).Item("ItemDiscount")
        newRow("Picked") = dtLinesPB.Rows(i).Item("Picked")
        newRow("SalesOrderRef") = dtLinesPB.Rows(i).Item("SalesOrderRef")
        dtShip.Rows.Add(newRow)
        dtShip.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Sets ColumnMapping to Hidden on the key, price and reference columns of dtShip. This affects
    ''' how the DataTable is written as XML, not what the grid shows; the grid hides its own columns
    ''' through Visible.
    ''' </summary>
    Private Sub resetHiddenColumns()
        dtShip.Columns("IndexKeyCopy").ColumnMapping = MappingType.Hidden
        dtShip.Columns("IndexKey").ColumnMapping = MappingType.Hidden
        dtShip.Columns("OrderQty").ColumnMapping = MappingType.Hidden
        dtShip.Columns("UnitDescription").ColumnMapping = MappingType.Hidden
        dtShip.Columns("CustRef").ColumnMapping = MappingType.Hidden
        dtShip.Columns("ContractNo").ColumnMapping = MappingType.Hidden
        dtShip.Columns("AccountID").ColumnMapping = MappingType.Hidden
        dtShip.Columns("AddressID").ColumnMapping = MappingType.Hidden
        dtShip.Columns("UnitPrice").ColumnMapping = MappingType.Hidden
        dtShip.Columns("ItemDiscount").ColumnMapping = MappingType.Hidden
        dtShip.Columns("SalesOrderRef").ColumnMapping = MappingType.Hidden
    End Sub

    ''' <summary>
    ''' Defines the grid columns by hand because AutoGenerateColumns is off, so only these columns
    ''' appear. Each DataPropertyName must match a dtShip column, and each Name must match the names
    ''' pickNote_PrintPage tests for.
    ''' </summary>
    Private Sub dgvPickList_Style()

        With dgvPickList

            'editing
            .EditMode = DataGridViewEditMode.EditOnEnter

            'Quantity
            Dim cellStyle4 As New DataGridViewCellStyle()
            cellStyle4.Format = "N2"

            'properites
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' Rows come only from dtShip; users cannot add or delete them in the grid.
            .AllowUserToAddRows = False
            .ScrollBars = ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black

            .BackgroundColor = SystemColors.Window
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            .AutoGenerateColumns = False
            ' In Fill mode each FillWeight is a relative share of the width, not a percentage; for
            ' example, WorkOrderID at 85 against Description at 175 gets about half its width.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = False

            'row header
            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue

            'column header
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            'Define Column
            Dim column4 As New DataGridViewTextBoxColumn()
            column4.DataPropertyName = "WorkOrderID"
            column4.ReadOnly = True
            column4.Name = "WorkOrderID"
            column4.HeaderText = "WorkOrderID"
            column4.FillWeight = 85 ''Percent
            .Columns.Add(column4)

            'Define Column
            Dim column5 As New DataGridViewTextBoxColumn()
            column5.DataPropertyName = "ItemNumber"
            column5.Name = "ItemNumber"
            column5.ReadOnly = True
            column5.HeaderText = "ItemNumber"
            column5.FillWeight = 105 ''Percent
            .Columns.Add(column5)

            'Define Column
            Dim column8 As New DataGridViewTextBoxColumn()
            column8.DataPropertyName = "ItemDescription"
            column8.Name = "ItemDescription"
            column8.ReadOnly = True
            column8.HeaderText = "Description"
            column8.FillWeight = 175 ''Percent
            .Columns.Add(column8)

            'Define Column
            Dim column17 As New DataGridViewTextBoxColumn()
            column17.DataPropertyName = "Warehouse"
            column17.Name = "Warehouse"
            column17.ReadOnly = True
            column17.HeaderText = "Warehouse"
            column17.FillWeight = 100 ''Percent
            .Columns.Add(column17)

            'Define Column
            Dim column18 As New DataGridViewTextBoxColumn()
            column18.DataPropertyName = "Location"
            column18.Name = "Location"
            column18.ReadOnly = True
            column18.HeaderText = "Location"
            column18.FillWeight = 140 ''Percent
            .Columns.Add(column18)

            'Define Column
            Dim column6 As New DataGridViewTextBoxColumn()
            column6.DataPropertyName = "StockQty"
            column6.ReadOnly = True
            column6.Name = "StockQty" ''warehouse qty scheduled for pick
            column6.HeaderText = "Pick Qty"
            column6.FillWeight = 65 ''Percent
            .Columns.Add(column6)

            'Define Column
            Dim column7 As New DataGridViewComboBoxColumn()
            column7.Items.Add("Yes")
            column7.Items.Add("No")
            column7.DataPropertyName = "Picked"
            column7.ReadOnly = False
            column7.Name = "Picked"
            column7.HeaderText = "Picked"
            column7.FillWeight = 75 ''Percent
            .Columns.Add(column7)

            'Define Column
            Dim column9 As New DataGridViewTextBoxColumn()
            column9.DataPropertyName = "UnitQty"
            column9.Name = "UnitQty"
            column9.ReadOnly = True
            column9.HeaderText = "UnitQty"
            column9.FillWeight = 65 ''Percent
            .Columns.Add(column9)

            'Define Column hidden
            Dim column16 As New DataGridViewTextBoxColumn()
            column16.DataPropertyName = "IndexKeyCopy"
            column16.Name = "IndexKeyCopy"
            column16.Visible = False
            .Columns.Add(column16)

            'Define Column hidden
            Dim column2 As New DataGridViewTextBoxColumn()
            column2.DataPropertyName = "OrderQty"
            column2.Name = "OrderQty"
            column2.Visible = False
            .Columns.Add(column2)

            'Define Column hidden
            Dim column3 As New DataGridViewTextBoxColumn()
            column3.DataPropertyName = "UnitDescription"
            column3.Name = "UnitDescription"
            column3.Visible = False
            .Columns.Add(column3)

            'Define Column hidden
            Dim column1 As New DataGridViewTextBoxColumn()
            column1.DataPropertyName = "CustRef" ''hidden
            column1.Name = "CustRef"
            column1.Visible = False
            .Columns.Add(column1)

            'Define Column hidden
            Dim column10 As New DataGridViewTextBoxColumn()
            column10.DataPropertyName = "ContractNo"
            column10.Name = "ContractNo"
            column10.Visible = False
            .Columns.Add(column10)

            'Define Column hidden
            Dim column11 As New DataGridViewTextBoxColumn()
            column11.DataPropertyName = "AccountID"
            column11.Name = "AccountID"
            column11.Visible = False
            .Columns.Add(column11)

            'Define Column hidden
            Dim column12 As New DataGridViewTextBoxColumn()
            column12.DataPropertyName = "AddressID"
            column12.Name = "AddressID"
            column12.Visible = False
            .Columns.Add(column12)

            'Define Column hidden
            Dim column13 As New DataGridViewTextBoxColumn()
            column13.DataPropertyName = "UnitPrice"
            column13.Name = "UnitPrice"
            column13.Visible = False
            .Columns.Add(column13)

            'Define Column hidden
            Dim column14 As New DataGridViewTextBoxColumn()
            column14.DataPropertyName = "ItemDiscount"
            column14.Name = "ItemDiscount"
            column14.Visible = False
            .Columns.Add(column14)

            'Define Column hidden
            Dim column15 As New DataGridViewTextBoxColumn()
            column15.DataPropertyName = "SalesOrderRef"
            column15.Name = "SalesOrderRef"
            column15.Visible = False
            .Columns.Add(column15)

        End With

    End Sub

    ''' <summary>
    ''' Nothing is printed when dtLinesPB is empty, even though the pages themselves are drawn from
    ''' dgvPickList rows.
    ''' </summary>
    Private Sub PickNotePrint()
        If dtLinesPB.Rows.Count = 0 Then Return
        Dim MyPrintDoc As New PrintDocument()
        AddHandler MyPrintDoc.PrintPage, AddressOf pickNote_PrintPage

        MyPrintDoc.PrinterSettings.DefaultPageSettings.Landscape = False
        MyPrintDoc.DefaultPageSettings.Landscape = False

        MyPrintDoc.DocumentName = "Pick Note"
        Dim MyPrintDialog As PrintDialog
        MyPrintDialog = New PrintDialog()
        MyPrintDialog.AllowSomePages = True
        MyPrintDialog.Document = MyPrintDoc

        Dim MyDialogResult As DialogResult
        MyDialogResult = MyPrintDialog.ShowDialog()

        If (MyDialogResult = DialogResult.OK) Then
            ' pickNote_PrintPage compares lp with the grid row count and adds 1 to pc for each
            ' page, so both are zeroed before every print run.
            lp = 0
            pc = 0
            MyPrintDoc.Print()
        End If

    End Sub


    ''' <summary>
    ''' Draws one page. Every page gets the account name, the title, a header line, column headings,
    ''' as many rows as fit, and a footer. Rows resume from lp, and HasMorePages tells PrintDocument
    ''' to call this handler again for the next page.
    ''' </summary>
    Private Sub pickNote_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        'Font, and Brush are .NET classes.  printFont is our defined font for printing.
        ' System.Drawing.Printing.PrintPageEventArgs - Provides data for the PrintPage() 
        ' event that occurs when a page is printed.  supply data for the event.
        'Reference to the PrintPageEventArgs object named "e" is passed from .net
        'Byref is automatically supplied by Visual Basic (ByVal by default)

        '*****   fonts to be used

        Try

            Dim printFontTitle As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim printFontRow As New Font("Arial", 10)
            Dim printFontSmall As New Font("Arial", 7)


            Dim mLeftMargin, yPos As Single


            mLeftMargin = e.MarginBounds.Left
            yPos = e.MarginBounds.Top


            Dim sngFontHeightSmall, sngFontHeightRow As Single
            sngFontHeightSmall = printFontSmall.GetHeight(e.Graphics)
            sngFontHeightRow = printFontRow.GetHeight(e.Graphics)

            e.Graphics.DrawString(My.Settings.AccountName, printFontTitle, Brushes.Black, mLeftMargin, yPos)
            yPos += sngFontHeightRow
            yPos += sngFontHeightRow

            e.Graphics.DrawString("Pick Note", printFontRow, Brushes.Black, mLeftMargin, yPos)

            yPos += sngFontHeightRow
            yPos += sngFontHeightSmall

            'print report title and caption
            Dim i2 As Integer = 6
            Dim SalesOrderPrintLine As Integer

            ' With a single customer selected, the heading reads the PickNote and AccountName from
            ' dtPickListCustomers at the combo's SelectedIndex, so combo items and table rows must
            ' stay in the same order.
            If Not chkViewAllPickLists.IsChecked Then

                SalesOrderPrintLine = cmbStockPickCustomers.SelectedIndex

                e.Graphics.DrawString("No: " + dtPickListCustomers.Rows(SalesOrderPrintLine).Item("PickNote") + "   Customer: " + dtPickListCustomers.Rows(SalesOrderPrintLine).Item("AccountName"), printFontSmall, Brushes.Black, mLeftMargin, yPos)

                yPos += sngFontHeightRow

            Else
                e.Graphics.DrawString("All Pick Notes: " & "All Customers", printFontSmall, Brushes.Black, mLeftMargin, yPos)
                yPos += sngFontHeightRow
            End If


            ''print a line
            Dim MyPoint As Point
            Dim MyPoint2 As Point
            Dim MyColWidth As Integer

            MyPoint = New Point(e.MarginBounds.Left, yPos)
            MyPoint2 = New Point(e.MarginBounds.Right, yPos)

            e.Graphics.DrawLine(System.Drawing.Pens.Black, MyPoint, MyPoint2)

            yPos += sngFontHeightSmall

            ' The printable width is split into six base columns. For example, a 650-unit width
            ' gives CInt(650 / 6) = 108.
            MyColWidth = CInt((e.MarginBounds.Right - e.MarginBounds.Left) / i2)

            ' The offsets added after each heading repeat the rectangle widths used for the row
            ' cells below, keeping headings and values aligned. With 108 these are 78, 118, 128,
            ' 118 and 128, which puts StockQty at 570 from the left margin.
            e.Graphics.DrawString("WorkOrderID", printFontSmall, Brushes.Black, mLeftMargin, yPos)
            mLeftMargin += MyColWidth - 30

            e.Graphics.DrawString("ItemNumber", printFontSmall, Brushes.Black, mLeftMargin, yPos)
            mLeftMargin += MyColWidth + 10
            e.Graphics.DrawString("Description", printFontSmall, Brushes.Black, mLeftMargin, yPos)
            mLeftMargin += MyColWidth + 20

            e.Graphics.DrawString("Warehouse", printFontSmall, Brushes.Black, mLeftMargin, yPos)
            mLeftMargin += MyColWidth + 10
            e.Graphics.DrawString("Location", printFontSmall, Brushes.Black, mLeftMargin, yPos)
            mLeftMargin += MyColWidth + 20
            e.Graphics.DrawString("StockQty", printFontSmall, Brushes.Black, mLeftMargin, yPos)

            yPos += sngFontHeightSmall
            yPos += sngFontHeightSmall

            mLeftMargin = e.MarginBounds.Left

            ' Number of rows that fit above the footer, at two small-font heights per row. For
            ' example, Bottom 1050, yPos 200 and height 11 give CInt(830 / 22) = 38 rows.
            Dim x As Single = CInt((e.MarginBounds.Bottom - 20 - yPos) / (sngFontHeightSmall + sngFontHeightSmall))

            Dim cost, cast, TotalPrice As String
            Dim manHR, manCS As Single
            cost = ""
            cast = ""
            Dim sf As New StringFormat
            sf.Trimming = StringTrimming.EllipsisCharacter

            ' Stops either when the page is full or when lp reaches the last grid row. On the
            ' final page this leaves the rest of the page blank.
            Dim s As Integer = 0
            Do While s < x
                If lp = dgvPickList.Rows.Count() Then
                    Exit Do

                End If

                Dim v As Integer
                ' Cells print in the grid's column order while the headings use a fixed order, so
                ' reordering grid columns would misalign the printed rows.
                For v = 0 To dgvPickList.Columns.Count - 1


                    If dgvPickList.Columns(v).Name = "WorkOrderID" Then
                        ' Each cell is clipped to its rectangle, and the EllipsisCharacter
                        ' trimming shortens long text with an ellipsis instead of letting it
                        ' overlap the next column.
                        Dim RectF As New RectangleF(mLeftMargin, yPos, (MyColWidth - 30), sngFontHeightSmall)
                        e.Graphics.DrawString(dgvPickList.Rows(lp).Cells(v).Value.ToString, printFontSmall, Brushes.Black, RectF, sf)
                        mLeftMargin += RectF.Width
                    ElseIf dgvPickList.Columns(v).Name = "ItemNumber" Then
                        Dim RectF As New RectangleF(mLeftMargin, yPos, (MyColWidth + 10), sngFontHeightSmall)
                        e.Graphics.DrawString(dgvPickList.Rows(lp).Cells(v).Value.ToString, printFontSmall, Brushes.Black, RectF, sf)
                        mLeftMargin += RectF.Width
                    ElseIf dgvPickList.Columns(v).Name = "ItemDescription" Then
                        Dim RectF As New RectangleF(mLeftMargin, yPos, (MyColWidth + 20), sngFontHeightSmall)
                        e.Graphics.DrawString(dgvPickList.Rows(lp).Cells(v).Value.ToString, printFontSmall, Brushes.Black, RectF, sf)
                        mLeftMargin += RectF.Width
                    ElseIf dgvPickList.Columns(v).Name = "Warehouse" Then
                        Dim RectF As New RectangleF(mLeftMargin, yPos, (MyColWidth + 10), sngFontHeightSmall)
                        e.Graphics.DrawString(dgvPickList.Rows(lp).Cells(v).Value.ToString, printFontSmall, Brushes.Black, RectF, sf)
                        mLeftMargin += RectF.Width
                    ElseIf dgvPickList.Columns(v).Name = "Location" Then
                        Dim RectF As New RectangleF(mLeftMargin, yPos, (MyColWidth + 20), sngFontHeightSmall)
                        e.Graphics.DrawString(dgvPickList.Rows(lp).Cells(v).Value.ToString, printFontSmall, Brushes.Black, RectF, sf)
                        mLeftMargin += RectF.Width
                    ElseIf dgvPickList.Columns(v).Name = "StockQty" Then
                        ' StockQty is the last printed column, so it is drawn unclipped at a plain
                        ' point.
                        e.Graphics.DrawString(dgvPickList.Rows(lp).Cells(v).Value.ToString, printFontSmall, Brushes.Black, mLeftMargin, yPos)
                        mLeftMargin += 50

                    End If

                Next v


                yPos += sngFontHeightSmall
                yPos += sngFontHeightSmall
                mLeftMargin = e.MarginBounds.Left
                s += 1
                lp += 1
            Loop
            ' lp has already moved past the last printed row, so any rows still remaining request
            ' another page.
            If lp < dgvPickList.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            'print last lines
            Dim MyPoint3 As Point
            Dim MyPoint4 As Point

            MyPoint3 = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 10)
            MyPoint4 = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 10)

            e.Graphics.DrawLine(System.Drawing.Pens.Black, MyPoint3, MyPoint4)
            ' The footer draws the separator, page number, print time and user at the bottom
            ' margin of every page, including partly filled ones.
            pc += 1
            e.Graphics.DrawString("Page: " & pc.ToString, printFontSmall, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString("Date Printed: " & Now() & "  Printed by: " & My.Settings.UserName, printFontSmall, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            sf.Dispose()
            printFontTitle.Dispose()
            printFontRow.Dispose()
            printFontSmall.Dispose()
        Catch ex As Exception
            Dim msg As String = Me.Title + " , Error  - unable to print pick note  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)

        End Try

    End Sub

    ''' <summary>
    ''' Clears the source lines, the customer list and the ship table, and removes the combo items
    ''' separately so the combo indexes cannot outlive their rows.
    ''' </summary>
    Private Sub btnClearPickListPreview_Click(sender As System.Object, e As System.EventArgs)
        dtLinesPB.Clear()
        dtPickListCustomers.Clear()
        dtShip.Clear()
        cmbStockPickCustomers.Items.Clear()
    End Sub


    ''' <summary>
    ''' Ships the pick list of the selected customer. It refuses when nothing is picked, when all
    ''' pick lists are shown, when any line is still "No", or when no customer is selected. It then
    ''' passes copies of dtShip and the attribute cache, along with the customer's IDs, to
    ''' frmShippingDLG.
    ''' </summary>
    Private Sub bnCreateCustomerShipment_Click(sender As System.Object, e As System.EventArgs)
        Using dlg As New frmShippingDLG
        dlg.UserID = My.Settings.UserID
        dlg.UserS = m_UserS
        If dtShip.Rows.Count = 0 Then
            MsgBox("No orders have been picked for Shipment", MsgBoxStyle.OkOnly, Me.Title)
            Exit Sub
        End If

        If chkViewAllPickLists.IsChecked Then
            MsgBox("Customer pick list must be selected", MsgBoxStyle.OkOnly, Me.Title)
            Exit Sub
        End If


        Dim i As Integer
        Dim j As Integer
        ' Counts the lines marked "No"; a single unpicked line blocks the whole shipment.
        For i = 0 To dtShip.Rows.Count - 1 Step 1
            If dtShip.Rows(i)("Picked") = "No" Then
                j = j + 1
            End If
        Next
        If j > 0 Then
            MsgBox("Pick list has unpicked lines", MsgBoxStyle.OkOnly, Me.Title)
            Exit Sub
        End If


        Dim s As Integer = cmbStockPickCustomers.SelectedIndex
        If s < 0 Then
            Exit Sub
        End If

        dlg.Text = "Create Shipment for: " + dtPickListCustomers.Rows(s).Item("Customer")
        dlg.dsoeAttributesCache = dsoeAttributesCache.Copy()
        dlg.trnType = "std"
        dlg.ShipMethodID = CInt(dtPickListCustomers.Rows(s).Item("ShipMethodID"))
        dlg.AccountID = CInt(dtPickListCustomers.Rows(s).Item("AccountID"))
        dlg.AddressID = CInt(dtPickListCustomers.Rows(s).Item("AddressID"))
        dlg.AccountName = CStr(dtPickListCustomers.Rows(s).Item("AccountName"))
        ' The dialog gets a copy, so it cannot edit dtShip directly. The post-ship updates read
        ' the dialog's returned dtLines instead.
        dlg.dtLines = dtShip.Copy
        dlg.ShippingRefNo = CStr(dtPickListCustomers.Rows(s).Item("PickNote"))

        dlg.ShowDialog()

        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
            If dlg.Shipped Then
                Dim dtp As New DataTable
                dtp = dlg.dtLines.Copy()
                Dim u As Integer
                ' For each shipped line this deletes its pick list entry by IndexKeyCopy and its
                ' shipping load entry by WorkOrderID and AddressID, then tags the matching sales
                ' orders.
                For u = 0 To dtp.Rows.Count - 1 Step 1
                    ''update picklist table
                    deletePickList(CInt(dtp.Rows(u).Item("IndexKeyCopy")))

                    deleteShippingLoad(CStr(dtp.Rows(u).Item("WorkOrderID")), CInt(dtp.Rows(u).Item("AddressID")))
                    Dim v As Integer
                    For v = 0 To dtSalesOrders.Rows.Count - 1
                        ' The comparison ignores case. Once ": Shipped" is appended, the ref no
                        ' longer matches, so two lines from order "SO1" produce "SO1: Shipped"
                        ' only once.
                        If String.Compare(CStr(dtSalesOrders.Rows(v)("SalesOrderRef")), CStr(dtp.Rows(u)("SalesOrderRef")), True) = 0 Then
                            dtSalesOrders.Rows(v)("SalesOrderRef") = dtSalesOrders.Rows(v)("SalesOrderRef") + ": Shipped"
                        End If
                    Next v
                Next u

                ' The customer row stays in the table but is renamed and has its AccountID and
                ' AddressID zeroed. The combo item at the same index is rewritten to keep the two
                ' lists aligned.
                dtPickListCustomers.Rows(s).Item("Customer") = "Shipped " + dtPickListCustomers.Rows(s).Item("Customer")
                dtPickListCustomers.Rows(s).Item("AccountID") = 0
                dtPickListCustomers.Rows(s).Item("AddressID") = 0
                dtPickListCustomers.AcceptChanges()
                cmbStockPickCustomers.Items.Item(s) = dtPickListCustomers.Rows(s).Item("Customer")

                dtShip.Clear()
                txtPickedCaption.Text = "Shipping Reference: " + dlg.ReturnShippingReference.ToString + "  Shipped"

            End If
        End If
        End Using

    End Sub

#Region "menu navigation"

    ''' <summary>
    ''' Ignored while lf is 0. Otherwise the newly selected tab's Name picks the loader.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs)

        If lf = 0 Then Exit Sub

        Dim tabStr As String = DirectCast(e.AddedItems(0), System.Windows.Controls.TabItem).Name.ToString

        loadpage(tabStr)

    End Sub

    ''' <summary>
    ''' Runs the loader for the named tab between a wait cursor and the default cursor. Unknown
    ''' names load nothing.
    ''' </summary>
    Private Sub loadpage(ByVal tabname As String)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        If tabname = "TabPageShippingLoad" Then
            loadShippingSalesOrders()
            loadLines()

            setCaptionText()
            txtCaptionText.Text = "Sales Order Select"

        ElseIf tabname = "TabPageStockPick" Then
            filterPickList()
            txtCaptionText.Text = "Pick List Update and Ship"

        ElseIf tabname = "TabPageShipped" Then

            loadDailySales()
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Changing the picker value raises ValueChanged, which reloads the current tab, so these
    ''' buttons reload data only indirectly.
    ''' </summary>
    Private Sub btnPreviousShipped_Click(sender As System.Object, e As System.EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(-1)
    End Sub

    ''' <summary>
    ''' Reloads whichever tab is currently selected, not only the shipped tab.
    ''' </summary>
    Private Sub DateTimeDailySales_ValueChanged(sender As System.Object, e As System.EventArgs) Handles wfdateTimePicker.ValueChanged
        Dim tabitem As System.Windows.Controls.TabItem
        Dim tabstr As String

        tabitem = DirectCast(TabControl1.SelectedItem, System.Windows.Controls.TabItem)
        tabstr = tabitem.Name.ToString

        loadpage(tabstr)
    End Sub

    Private Sub btnNextShipped_Click(sender As System.Object, e As System.EventArgs)
        wfdateTimePicker.Value = wfdateTimePicker.Value.AddDays(1)
    End Sub

#End Region


End Class
