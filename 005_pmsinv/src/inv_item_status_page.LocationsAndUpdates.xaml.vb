' Backs the stock-location, item-update, delete and stock-analysis parts of the inventory item
' status page, always acting on the item selected in DataGridView1. Data comes from a remote
' IInventoryForm proxy obtained at locationURI and is kept in two datasets: dsDetails, whose table
' 0 row 0 holds the item header and table 1 its locations, and dsAssy, whose tables 0 to 2 hold
' the analysed item, its child items and its similar items. loadLocations sums the location rows
' into sf and sa, and btnDeleteItem_Click later reads those totals to refuse deleting an item that
' still has stock. Most handlers open a modal dialog, passing the item number, the user ID and
' m_UserS, and some reload the page when it closes with OK.
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports System.Windows.Controls.Primitives
Imports System.Windows.Markup
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.ComponentModel
Imports Microsoft.Win32
Imports SharedFunctions
Imports pmsPrintFunctions
Imports Siberix
Imports Siberix.Utils
Imports Siberix.PDF
Imports Neodynamic.WinControls.BarcodeProfessional
Imports System.Windows.Forms
Imports Commons
Imports rem_services


Partial Public Class inv_item_status_page
    Inherits System.Windows.Controls.Page



    ''' <summary>
    ''' Normalises the location rows of dsDetails table 1, totals their stock, binds them to
    ''' dgStoreLocations and writes a summary caption. Any exception is logged with the page title
    ''' rather than thrown to the caller.
    ''' </summary>
    Private Sub loadLocations()
        Dim errorMsg As String = ""
        Try
            ' The totals are rebuilt from zero on every call, so after a reload they reflect only
            ' the rows now in table 1.
            sa = 0
            sf = 0
            Dim irowCount As Integer

            For irowCount = 0 To dsDetails.Tables(1).Rows.Count - 1
                ' A null cell becomes the text "n.a." and is then left out of the total. For
                ' example, Stock values 10, null and 4 turn the middle cell into "n.a." and give
                ' sf = 14.
                If IsDBNull(dsDetails.Tables(1).Rows(irowCount)("Stock")) Then
                    dsDetails.Tables(1).Rows(irowCount)("Stock") = "n.a."
                End If
                If Not (dsDetails.Tables(1).Rows(irowCount)("Stock") = "n.a.") Then
                    sf = dsDetails.Tables(1).Rows(irowCount)("Stock") + sf
                End If

                If IsDBNull(dsDetails.Tables(1).Rows(irowCount)("Reserved")) Then
                    dsDetails.Tables(1).Rows(irowCount)("Reserved") = "n.a."
                End If
                If Not (dsDetails.Tables(1).Rows(irowCount)("Reserved") = "n.a.") Then
                    sa = dsDetails.Tables(1).Rows(irowCount)("Reserved") + sa
                End If

                ' Columns 4 and 5 are addressed by position, and their null cells are filled with
                ' "n.a" without a trailing dot.
                If IsDBNull(dsDetails.Tables(1).Rows(irowCount)(4)) Then
                    dsDetails.Tables(1).Rows(irowCount)(4) = "n.a"
                End If
                If IsDBNull(dsDetails.Tables(1).Rows(irowCount)(5)) Then
                    dsDetails.Tables(1).Rows(irowCount)(5) = "n.a"
                End If
            Next

            dsDetails.Tables(1).Columns("WorkOrderID").ColumnMapping = MappingType.Hidden

            ' The grid columns are built only on the first call, because
            ' setIndexStyle_dgStoreLocations clears this flag after adding them.
            If dgvLocationsStyles = True Then
                setIndexStyle_dgStoreLocations()
            End If

            dgStoreLocations.DataSource = dsDetails.Tables(1)

            ' Sales Order is the header's Req plus the reserved total. For example, Req 5 and sa 3
            ' show "Sales Order: 8". The line reads row 0 of table 0, so an empty header table
            ' sends control to the Catch.
            txtCaptionText.Text = ("Free Stock: " + sf.ToString) + ("    Reserved Stock: " + sa.ToString) + ("    Back Order: " + dsDetails.Tables(0).Rows(0)("OnOrder").ToString) + ("    Sales Order: " + (dsDetails.Tables(0).Rows(0)("Req") + sa).ToString)

            ' An empty location table overwrites the summary just written.
            If dsDetails.Tables(1).Rows.Count = 0 Then
                txtCaptionText.Text = "No stock locations"
            End If
        Catch ex As Exception
            Dim errorMessage As String
            errorMessage = Me.Title + " , " + "Error  - unable to read stock data "
            ErrorMsgWrite.WriteMsg(errorMessage, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Turns dgStoreLocations into a read-only, full-row-select grid with fixed colours and seven
    ''' hand-built columns, each bound by DataPropertyName to a column of dsDetails table 1.
    ''' </summary>
    Private Sub setIndexStyle_dgStoreLocations()
        With dgStoreLocations
            .EditMode = DataGridViewEditMode.EditOnEnter
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False

            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black

            .BackgroundColor = System.Drawing.SystemColors.Window
            .ForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue

            ' With auto-generation off, only the seven columns added below are shown, whatever
            ' other columns table 1 carries.
            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ReadOnly = True

            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue

            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver

            Dim textColumnW As New DataGridViewTextBoxColumn
            textColumnW.Name = "Warehouse"
            textColumnW.HeaderText = "Warehouse"
            textColumnW.DataPropertyName = "Warehouse"
            .Columns.Add(textColumnW)

            Dim textColumnL As New DataGridViewTextBoxColumn
            textColumnL.Name = "Location"
            textColumnL.HeaderText = "Location"
            ' In Fill mode, width is shared in proportion to FillWeight, and the columns left
            ' unset keep the default of 100. The seven weights sum to 750, so Location gets
            ' 200/750, about 27% of the width, and Code about 7%.
            textColumnL.FillWeight = 200
            textColumnL.DataPropertyName = "Location"
            .Columns.Add(textColumnL)

            Dim textColumnLC As New DataGridViewTextBoxColumn
            textColumnLC.Name = "LocationCode"
            textColumnLC.HeaderText = "Code"
            textColumnLC.FillWeight = 50
            textColumnLC.DataPropertyName = "LocationCode"
            .Columns.Add(textColumnLC)

            ' These column Names are the keys getJobAllocation uses to read JobNo, Location and
            ' Reserved from the selected row, so renaming one breaks that lookup.
            Dim textColumnS As New DataGridViewTextBoxColumn
            textColumnS.Name = "Stock"
            textColumnS.HeaderText = "Stock Available"
            textColumnS.DataPropertyName = "Stock"
            .Columns.Add(textColumnS)

            Dim textColumnR As New DataGridViewTextBoxColumn
            textColumnR.Name = "Reserved"
            textColumnR.HeaderText = "Stock Allocated"
            textColumnR.DataPropertyName = "Reserved"
            .Columns.Add(textColumnR)

            Dim textColumnLR As New DataGridViewTextBoxColumn
            textColumnLR.Name = "LotReference"
            textColumnLR.HeaderText = "LotReference"
            textColumnLR.DataPropertyName = "LotReference"
            .Columns.Add(textColumnLR)

            Dim textColumnJ As New DataGridViewTextBoxColumn
            textColumnJ.Name = "JobNo"
            textColumnJ.HeaderText = "Reserved to JobNo"
            textColumnJ.DataPropertyName = "JobNo"
            .Columns.Add(textColumnJ)

            ' Cleared here so that a later loadLocations does not add the same seven columns a
            ' second time.
            dgvLocationsStyles = False
        End With
    End Sub

    Private Sub dgStoreLocations_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles dgStoreLocations.DoubleClick
        getJobAllocation()
    End Sub

    ''' <summary>
    ''' Opens the stock allocation dialog for the selected location row and, if it reports a change,
    ''' reloads the item and its locations.
    ''' </summary>
    Private Sub getJobAllocation()

        ' Both grids need a selection, because the dialog is given the item number from
        ' DataGridView1 and the job, location and quantity from dgStoreLocations.
        If dgStoreLocations.Rows.Count = 0 Then Exit Sub
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub

        Try
            ' Only rows reserved to a job open the release dialog. Unreserved rows hold "n.a." as
            ' their JobNo from the server.
            If dgStoreLocations.SelectedRows(0).Cells("JobNo").Value = "n.a." Then
                Exit Sub
            End If

            ' Using disposes the form on every exit path, including the Exit Sub taken when it
            ' reports Cancel.
            Using myForm As frmInvASMgt = New frmInvASMgt
            myForm.UserID = My.Settings.UserID
            myForm.UserS = m_UserS
            ' The dialog gets a copy of the attributes cache, so nothing it changes reaches this
            ' page's cache.
            myForm.dsValueRangeCache = dsAttributesCache.Copy ' keep a local copy only
            myForm.ItemNumber = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
            myForm.JobNo = dgStoreLocations.SelectedRows(0).Cells("JobNo").Value
            myForm.StoreLocation = dgStoreLocations.SelectedRows(0).Cells("Location").Value
            myForm.Qtya = dgStoreLocations.SelectedRows(0).Cells("Reserved").Value

            myForm.ShowDialog()

            If myForm.DialogResult = Windows.Forms.DialogResult.OK Then
                If myForm.Cancel = True Then
                    Exit Sub
                End If

                ' loadDetails runs first so that loadLocations rebuilds the grid and the totals
                ' from refreshed data.
                loadDetails()
                loadLocations()

            End If
            End Using

        Catch ex As Exception
            Dim errorMessage As String
            errorMessage = Me.Title + " , " + "Error  - unable to deallocate stock "
            ErrorMsgWrite.WriteMsg(errorMessage, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Shows which items use the selected item. If the user picks one in the dialog, the page moves
    ''' to that item.
    ''' </summary>
    Private Sub btnWhereUsed_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim myForm As frmInvWhereUsed = New frmInvWhereUsed
        myForm.UserID = My.Settings.UserID
        myForm.UserS = m_UserS
        myForm.ItemNumber = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
        myForm.LevelsID = DataGridView1.SelectedRows(0).Cells("LevelsID").Value
        myForm.Text = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value + " is used in "
        myForm.ShowDialog()
        If myForm.DialogResult = Windows.Forms.DialogResult.OK Then
            If myForm.find = True Then
                ' The filter goes back to its first entry. lf is 0 while the search box text is
                ' set and 1 again before findItem runs the search.
                cmbItemFilter.SelectedIndex = 0
                lf = 0
                cmbSearchIndex.Text = myForm.findItem
                lf = 1
                findItem(cmbSearchIndex.Text)
            End If
        End If
        myForm.Dispose()
    End Sub

    ''' <summary>
    ''' Opens the location editor for the selected item, filling both item boxes with its number.
    ''' The dialog result is not used.
    ''' </summary>
    Private Sub btnViewLocations_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If DataGridView1.Rows.Count = 0 Then Exit Sub
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub

        Dim idialog As New inv_locations_edit_dlg
        idialog.txtNewItem.Text = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
        idialog.txtNewItemLoc.Text = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
        idialog.UserS = m_UserS
        If idialog.ShowDialog = Windows.Forms.DialogResult.OK Then
        End If

    End Sub

    ''' <summary>
    ''' Puts a "modified" error marker on the edited cell in the columns that btnSaveUpdates_Click
    ''' sends to the server. btnSaveUpdates_Click clears these markers after a successful update.
    ''' </summary>
    Private Sub DataGridView1_CellValidating(ByVal sender As Object, ByVal e As DataGridViewCellValidatingEventArgs) Handles DataGridView1.CellValidating
        If DataGridView1.Columns(e.ColumnIndex).Name = "BuildBuyID" Then
            DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = "modified"
        ElseIf DataGridView1.Columns(e.ColumnIndex).Name = "LevelsID" Then
            DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = "modified"
        ElseIf DataGridView1.Columns(e.ColumnIndex).Name = "ItemTypeID" Then
        ElseIf DataGridView1.Columns(e.ColumnIndex).Name = "ItemMaterialID" Then
            DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = "modified"
        ElseIf DataGridView1.Columns(e.ColumnIndex).Name = "ItemDesc" Then
            DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = "modified"
        ElseIf DataGridView1.Columns(e.ColumnIndex).Name = "SupplierDesc" Then
            DataGridView1.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = "modified"
        End If
    End Sub
    ''' <summary>
    ''' Checks the detail text boxes, writes the values into dsDetails row 0, sends them with the
    ''' selected row's grid values to the server, then clears the edit markers and commits the
    ''' dataset.
    ''' </summary>
    Private Sub btnSaveUpdates_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        If dsDetails.Tables.Count = 0 Then Exit Sub
        If dsDetails.Tables(0).Rows.Count = 0 Then Exit Sub

        Dim olevel As Integer
        Dim oqty As Integer

        ' Every check runs before the exit test, so all invalid boxes turn yellow in one click,
        ' not just the first.
        Dim b As Boolean = True
        If Not txtWeight.Text = "" Then
            If verifyDecimal.valid(txtWeight.Text) = False Then
                txtWeight.ToolTip = "Weight must be in a ##.00 format"
                txtWeight.Background = Media.Brushes.Yellow
                b = False
            End If
        End If

        If Not txtReOrderLevel.Text = "" Then
            If WholeNumber.valid(txtReOrderLevel.Text) = False Then
                txtReOrderLevel.ToolTip = "Re Order Level must be a whole number"
                txtReOrderLevel.Background = Media.Brushes.Yellow
                b = False
            End If
        End If
        If Not txtReOrderQty.Text = "" Then
            If WholeNumber.valid(txtReOrderQty.Text) = False Then
                txtReOrderQty.ToolTip = "Re Order Qty must be a whole number"
                txtReOrderQty.Background = Media.Brushes.Yellow
                b = False
            End If
        End If
        ' Unlike the other fields, the base unit has no empty-text exemption, so it must hold a
        ' valid whole number.
        If WholeNumber.valid(txtBaseUnit.Text) = False Then
            txtBaseUnit.ToolTip = "Base Unit must be a whole number"
            txtBaseUnit.Background = Media.Brushes.Yellow
            b = False
        End If

        If b = False Then Exit Sub

        ' An empty box gives 0, because Nothing is 0 for an Integer. A positive number is taken as
        ' is, and zero or a negative value leaves the default 0. For example, "" gives 0 and "12"
        ' gives 12.
        If txtReOrderLevel.Text = "" Then
            olevel = Nothing
        ElseIf txtReOrderLevel.Text > 0 Then
            olevel = txtReOrderLevel.Text
        End If
        If txtReOrderQty.Text = "" Then
            oqty = Nothing
        ElseIf txtReOrderQty.Text > 0 Then
            oqty = txtReOrderQty.Text
        End If

        Try
            If b = True Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                ' The remote proxy is fetched again on each call from locationURI rather than kept
                ' in a field.
                Dim s As rem_gen.IInventoryForm = _
                 CType(System.Activator.GetObject( _
                GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)

                ' Row 0 is changed before the server call. If updateDetails throws, these edits
                ' stay in dsDetails without AcceptChanges, and the error is logged.
                dsDetails.Tables(0).Rows(0)("UnitDesc") = txtBaseUnitDesc.Text
                dsDetails.Tables(0).Rows(0)("ReOrderLevel") = olevel
                dsDetails.Tables(0).Rows(0)("ReOrderQty") = oqty
                dsDetails.Tables(0).Rows(0)("Unit") = txtBaseUnit.Text
                Dim mweight As Decimal
                ' An empty weight is stored and sent as 0. Any other text has already passed
                ' verifyDecimal before CDec runs.
                If txtWeight.Text = "" Then
                    mweight = 0
                Else
                    mweight = CDec(txtWeight.Text)
                End If
                dsDetails.Tables(0).Rows(0)("Weight") = mweight

                Dim mNonstock As Integer
                If chkServiceItem.IsChecked = True Then
                    mNonstock = 1
                Else
                    mNonstock = 0
                End If
                With DataGridView1.SelectedRows(0)
                    ' Description, supplier text, build or buy, level, type and material come from
                    ' the grid row. Unit, weight, reorder values and the non-stock flag come from
                    ' the text boxes and the check box.
                    s.updateDetails(DataGridView1.SelectedRows(0).Cells("ItemNumber").Value _
                                    , .Cells("ItemDesc").Value _
                                    , .Cells("SupplierDesc").Value _
                                    , .Cells("BuildBuyID").Value _
                                    , txtBaseUnitDesc.Text _
                                    , mweight _
                                    , olevel _
                                    , oqty _
                                    , txtBaseUnit.Text _
                                    , .Cells("LevelsID").Value _
                                    , mNonstock _
                                    , .Cells("ItemTypeID").Value _
                                    , .Cells("ItemMaterialID").Value _
                                    , My.Settings.UserID _
                                    , m_UserS)

                    ' Each edited column ends with an empty ErrorText, which removes the markers
                    ' set in DataGridView1_CellValidating.
                    .Cells("ItemDesc").ErrorText = "-"
                    .Cells("ItemDesc").ErrorText = ""
                    .Cells("SupplierDesc").ErrorText = "-"
                    .Cells("SupplierDesc").ErrorText = ""
                    .Cells("BuildBuyID").ErrorText = "-"
                    .Cells("BuildBuyID").ErrorText = ""
                    .Cells("LevelsID").ErrorText = "-"
                    .Cells("LevelsID").ErrorText = ""
                    .Cells("ItemTypeID").ErrorText = "-"
                    .Cells("ItemTypeID").ErrorText = ""
                    .Cells("ItemMaterialID").ErrorText = "-"
                    .Cells("ItemMaterialID").ErrorText = ""
                End With

                ' AcceptChanges marks the stored values as unchanged before indexBindings and
                ' toolTips refresh the page from them.
                dsDetails.Tables(0).Rows(0)("NonStock") = mNonstock
                dsDetails.AcceptChanges()
                indexBindings()

                toolTips()

                txtCaptionText.Text = "Updated"
            End If
        Catch ex As Exception
            Dim errorMessage As String
            errorMessage = Me.Title + " , " + "Error  - unable to update Inventory changes "
            ErrorMsgWrite.WriteMsg(errorMessage, ex.Message, True)
        End Try
        ' The cursor is reset outside the Try, so it returns to normal after a failed update too.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default


    End Sub
    ''' <summary>
    ''' Deletes the selected item on the server and from the grid, but only when it has no located
    ''' stock and nothing on order.
    ''' </summary>
    Private Sub btnDeleteItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub

        Dim yes As String = System.Windows.Forms.MessageBox.Show("Ok to delete Item?", "Inventory Status", MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

        ' Only the OK answer goes on. Cancel, or closing the box, leaves the item in place.
        If yes = MsgBoxResult.Ok Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim ok As Boolean = True
            ' sa and sf are the totals from the last loadLocations run. For example, sf 0 and sa 2
            ' block the delete, as does any OnOrder above 0. A blocked delete returns without a
            ' message and leaves the caption as it was.
            If sa + sf > 0 Then ok = False
            If dsDetails.Tables.Count > 0 Then
                If dsDetails.Tables(0).Rows.Count > 0 Then
                    If dsDetails.Tables(0).Rows(0)("OnOrder") > 0 Then ok = False
                End If

            End If
            If ok = True Then
                Try
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                    ' The number is captured first because the grid row is removed before the
                    ' caption is written.
                    Dim newID As String = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value

                    Dim s As rem_gen.IInventoryForm = _
                     CType(System.Activator.GetObject( _
                    GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)
                    s.deleteItem(DataGridView1.SelectedRows(0).Cells("ItemNumber").Value, My.Settings.UserID, m_UserS)
                    ' Removing the row moves the selection, and the page is rebuilt below for the
                    ' row now selected.
                    DataGridView1.Rows.RemoveAt(DataGridView1.SelectedRows(0).Index)

                    ' The three caches are emptied before indexBindings and loadPage refill the
                    ' page for the new selection.
                    imageCache = ""
                    logCache = ""
                    orderCache = ""

                    indexBindings()

                    ' The tab that is open is reloaded by its Name.
                    Dim newItem As TabItem = CType(TabControl1.SelectedItem, TabItem)
                    loadPage(newItem.Name.ToString)

                    txtCaptionText.Text = "Item " + newID + " deleted"
                Catch ex As Exception
                    Dim errorMessage As String
                    errorMessage = Me.Title + " , " + "Error  - unable to delete item "
                    ErrorMsgWrite.WriteMsg(errorMessage, ex.Message, True)
                End Try
            End If
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End If
    End Sub
    ''' <summary>
    ''' Opens the selling price dialog for the selected item, with its add button and separator
    ''' hidden and the unit price label showing the currency symbol from the settings.
    ''' </summary>
    Private Sub lnkSalesPricesModify_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim idialog As New frmInvPricesDLG
        idialog.btnAddNewItem.Visible = False
        idialog.ToolStripSeparator6.Visible = False
        ' The dialog works on a copy of the attributes cache, so its edits stay out of this page's
        ' dataset.
        idialog.dsSalesPricing = dsAttributesCache.Copy ' keep a local copy only
        idialog.ItemNumber = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
        idialog.Text = "Item selling prices for " + DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
        idialog.UserID = My.Settings.UserID
        idialog.UserS = m_UserS

        idialog.lblUnitPrice.Text = "Unit Price " + My.Settings.CurrencySymbol

        idialog.loadUserPer(153)
        idialog.ShowDialog()
        If idialog.DialogResult = Windows.Forms.DialogResult.OK Then
        End If

        idialog.Dispose()
    End Sub
    ''' <summary>
    ''' Opens the usage chart dialog for the selected item's number and description. This is a WPF
    ''' dialog, so its result is a nullable Boolean, and it is not used.
    ''' </summary>
    Private Sub lnkCompletedOrders_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        Dim idialog As New inv_item_usage_page_chart_dlg
        idialog.UserS = m_UserS
        idialog.m_ItemNumber = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
        idialog.m_ItemDescription = DataGridView1.SelectedRows(0).Cells("ItemDesc").Value
        idialog.ShowDialog()
        If idialog.DialogResult = True Then
        End If

    End Sub

    ''' <summary>
    ''' Opens the similar and linked items form for the selected item, with the similar-item table
    ''' from the stock analysis.
    ''' </summary>
    Private Sub lnkSimilar_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim myForm As frmInvSimilarLinked = New frmInvSimilarLinked
        myForm.UserS = m_UserS
        myForm.UserID = My.Settings.UserID
        myForm.loadUserPer(118)
        myForm.ItemNumber = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
        ' The form gets dsAssy table 2 itself, not a Copy, so any change it makes lands in dsAssy.
        ' dsAssy must already hold a third table, and this handler has no Try around the access.
        myForm.dtSimilar = dsAssy.Tables(2)
        myForm.ShowDialog()
        If myForm.DialogResult = Windows.Forms.DialogResult.OK Then
        End If
        myForm.Dispose()
    End Sub

    ''' <summary>
    ''' SelectionChanged is a bubbling routed event. Marking it handled stops it reaching ancestor
    ''' selectors, such as a containing TabControl, whose own SelectionChanged handlers would
    ''' otherwise receive it.
    ''' </summary>
    Private Sub cmbSimilarItems_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Shows the stock analysis for the selected item and calls the server only when dsAssy holds
    ''' another item's data. Opening the same item twice in a row binds the cached tables the second
    ''' time.
    ''' </summary>
    Private Sub saCheckifLoaded()
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub

        If dsAssy.Tables.Count > 0 Then
            If dsAssy.Tables(0).Rows.Count > 0 Then
                ' The cache key is the ItemNumber in row 0 of dsAssy table 0. An empty table 0
                ' always forces a reload.
                If DataGridView1.SelectedRows(0).Cells("ItemNumber").Value = dsAssy.Tables(0).Rows(0)("ItemNumber") Then
                    readloadStockAnalysis()
                    Exit Sub
                End If
            End If
        End If
        loadStockAnalysis()
        readloadStockAnalysis()
    End Sub
    ''' <summary>
    ''' Replaces dsAssy with a copy of the server's stock analysis for the selected item.
    ''' </summary>
    Private Sub loadStockAnalysis()
        ' Cleared before the call, so after a failed call the grids bind to empty tables instead
        ' of another item's data.
        dsAssy.Clear()
        Try
            If DataGridView1.SelectedRows.Count = 0 Then Exit Sub

            Dim s As rem_gen.IInventoryForm = _
                CType(System.Activator.GetObject( _
            GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)
            ' A copy is stored, so later changes to dsAssy do not touch the object the proxy
            ' returned.
            dsAssy = s.stockAnalysis(DataGridView1.SelectedRows(0).Cells("ItemNumber").Value, My.Settings.UserID, m_UserS).Copy
            If dsAssy.Tables.Count = 0 Then Exit Sub
        Catch ex As Exception
            Dim errorMessage As String
            errorMessage = Me.Title + " , " + "Error  - unable to load Item Stock Analysis data "
            ErrorMsgWrite.WriteMsg(errorMessage, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Binds dgvChildItems to the child items in table 1, runs AssyValue, and fills cmbSimilarItems
    ''' from table 2. A missing table ends in the logged Catch.
    ''' </summary>
    Private Sub readloadStockAnalysis()
        Try
            setStyle_dgvChildItems()
            dgvChildItems.DataSource = dsAssy.Tables(1)

            AssyValue()

            cmbSimilarItems.DisplayMemberPath = "Similar"
            cmbSimilarItems.ItemsSource = dsAssy.Tables(2).DefaultView
            ' The first similar item is preselected only if one exists, because setting
            ' SelectedIndex 0 on an empty list is not possible.
            If dsAssy.Tables(2).Rows.Count > 0 Then cmbSimilarItems.SelectedIndex = 0
        Catch ex As Exception
            Dim errorMessage As String
            errorMessage = Me.Title + " , " + "Error  - unable to read Item Stock Analysis data "
            ErrorMsgWrite.WriteMsg(errorMessage, ex.Message, True)
        End Try
    End Sub

End Class
