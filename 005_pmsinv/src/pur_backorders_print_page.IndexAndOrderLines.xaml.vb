' Looks up suppliers and stages their open order lines for printing. findIndex asks a remote
' supplier service, obtained through Activator.GetObject at locationURI, for matching accounts. It
' stores them in dtIndex, lists them in cmbAccountIDs and then calls loadPage, which picks its
' work from the selected tab's Name. rlines fills dtLoad, bound to dgvPrint, from a remote
' purchasing service, and resets dtPreview to an empty copy of dtLoad's columns; addOrderLines
' moves one checked grid line at a time into dtPreview. cmbAccountIDs.SelectedIndex is used
' throughout as the row number in dtIndex, so the combo's item order must stay the same as
' dtIndex's row order.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Data.OleDb
Imports System.Data
Partial Public Class pur_backorders_print_page
    Inherits System.Windows.Controls.Page

#Region "  Index"
    ''' <summary>
    ''' Escape and Enter both run a search on the typed text; marking the key handled stops it from
    ''' routing further.
    ''' </summary>
    Private Sub cmbSearchIndex_Keydown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Enter Then
            findIndex(cmbSearchIndex.Text)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Picking an entry from the search history runs that search again; while lf is 0 it returns at
    ''' once, which stops findIndex's own history edits from starting a second search.
    ''' </summary>
    Private Sub cmbSearchIndex_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If
        If e.AddedItems.Count > 0 Then
            findIndex(e.AddedItems.Item(0).ToString)
        End If
        e.Handled = True
    End Sub
    ''' <summary>
    ''' A new supplier choice rebinds through indexBinding and reloads whichever tab is showing;
    ''' while findIndex is refilling the combo, lf is 0 and this returns, so the reload happens once
    ''' at the end of findIndex instead.
    ''' </summary>
    Private Sub cmbAccountIDs_SelectionChanged(sender As Object, e As RoutedEventArgs)
        If lf = 0 Then
            Exit Sub
        End If
        indexBinding()
        Dim tabTag As TabItem = DirectCast(TabControl1.SelectedItem, TabItem)
        loadPage(tabTag.Name.ToString)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' The Go button searches with the combo's text, not with the selected item.
    ''' </summary>
    Private Sub btnGo_Click(sender As Object, e As EventArgs)
        findIndex(cmbAccountIDs.Text)
    End Sub
    Private Sub cmbAccountIDs_Keydown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Enter Then
            findIndex(cmbAccountIDs.Text)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' With chkSearchBy checked, any text is sent with mode 1; unchecked, the text must pass
    ''' IsNumeric and is sent with mode 0. If IsChecked is Nothing, neither branch runs, dt stays
    ''' empty and "Account not found." is shown.
    ''' </summary>
    Private Sub findIndex(FindString As String)
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        Try
            Dim c As rem_gen.IadminSupplier = DirectCast(Activator.GetObject(GetType(rem_gen.IadminSupplier), locationURI), rem_gen.IadminSupplier)
            Dim dt As New DataTable
            If chkSearchBy.IsChecked Then  'value=1  Name=0
                dt = c.indexFind(1, FindString, 1, My.Settings.UserID, m_UserS).Copy
            Else
                If chkSearchBy.IsChecked = False Then
                    If IsNumeric(FindString) = False Then
                        Forms.MessageBox.Show("Value must be a whole number", "Index Search", Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Asterisk)
                        Exit Sub
                    End If
                    dt = c.indexFind(0, FindString, 1, My.Settings.UserID, m_UserS).Copy
                End If
            End If
            ' dtIndex is replaced only on a hit, so a search with no match leaves the earlier
            ' supplier list and selection in place.
            If dt.Rows.Count > 0 Then
                dtIndex.Clear()
                dtIndex = dt.Copy
                lf = 0
                ' Keeps the history free of repeats with the newest search on top: with history
                ' "A","B", searching "B" gives "B","A".
                If cmbSearchIndex.Items.Contains(FindString) Then
                    cmbSearchIndex.Items.Remove(FindString)
                End If
                cmbSearchIndex.Items.Insert(0, FindString)
                cmbSearchIndex.Text = ""
                cmbAccountIDs.Items.Clear()
                ' Item r is "AccountID  -  AccountName" from dtIndex row r, which keeps the index
                ' match that the other handlers rely on.
                For r = 0 To dtIndex.Rows.Count - 1
                    cmbAccountIDs.Items.Add(dtIndex.Rows(r).Item("AccountID").ToString + "  -  " + dtIndex.Rows(r).Item("AccountName"))
                Next
                ' The selection is set while lf is still 0, so cmbAccountIDs_SelectionChanged, if
                ' raised, returns early; lf is then set to 1 and the binding and page load are
                ' done once, explicitly.
                If cmbAccountIDs.Items.Count > 0 Then cmbAccountIDs.SelectedIndex = 0
                lf = 1
                indexBinding()
                Dim tabTag As TabItem = DirectCast(TabControl1.SelectedItem, TabItem)
                loadPage(tabTag.Name.ToString)
            Else
                Forms.MessageBox.Show("Account not found.", Title, Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Asterisk)
            End If
        Catch ex As Exception
            Dim strerrormsg As String
            strerrormsg = Title + " , Error  - unable to find value "
            ErrorMsgWrite.WriteMsg(strerrormsg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Steps back through the supplier list; on the first item the move is handed to loadNext with
    ''' 0, and with nothing selected (index -1) nothing happens.
    ''' </summary>
    Private Sub btnIndexPrevious_Click(sender As Object, e As EventArgs)
        If cmbAccountIDs.SelectedIndex > 0 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex - 1
        Else
            If cmbAccountIDs.SelectedIndex = 0 Then
                loadNext(0)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Steps forward; on the last item the move is handed to loadNext with 1. With an empty list,
    ''' SelectedIndex -1 equals Count - 1 (0 - 1), so loadNext(1) is also called then.
    ''' </summary>
    Private Sub btnIndexNext_Click(sender As Object, e As EventArgs)
        If cmbAccountIDs.SelectedIndex < cmbAccountIDs.Items.Count - 1 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex + 1
        Else
            If cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1 Then
                loadNext(1)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Opens the address dialog for the supplier in dtIndex at the combo's index, passing
    ''' EntityType 2.
    ''' </summary>
    Private Sub btnModifyAddresses_Click(sender As Object, e As EventArgs)
        If dtIndex.Rows.Count = 0 Then
            Exit Sub
        End If
        Dim rowCnt As Integer = cmbAccountIDs.SelectedIndex  'use combo index in case grid is sorted
        If rowCnt < 0 Then
            Exit Sub
        End If
        Dim frm As New frmAdrDetailsDLG
        frm.UserID = My.Settings.UserID
        frm.UserS = m_UserS
        frm.AccountID = dtIndex.Rows(rowCnt).Item("AccountID")
        frm.AccountName = dtIndex.Rows(rowCnt).Item("AccountName")
        frm.EntityType = 2
        frm.ShowDialog()
        If frm.DialogResult = Forms.DialogResult.OK Then
        End If
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' Opens the contracts dialog for the current supplier with no item preset and with its add and
    ''' search buttons left visible.
    ''' </summary>
    Private Sub bntModifyPurchasePrice_Click(sender As Object, e As EventArgs)
        editContracts("", "", 0, False)
    End Sub
    ''' <summary>
    ''' With doubleclick True the dialog's add, search and separator controls are hidden, and on OK
    ''' the chosen contract is written back into the selected print line, but only when the dialog's
    ''' currentItem matches that line's ItemNumber.
    ''' </summary>
    Private Sub editContracts(ByVal newItem As String, ByVal itemDesc As String, ByVal Unit As Int32, doubleclick As Boolean)
        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim rowCnt As Integer = cmbAccountIDs.SelectedIndex  'use combo index in case grid is sorted
        If rowCnt < 0 Then Exit Sub
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        Dim frm As New frmsuContractsDLG
        frm.UserID = My.Settings.UserID
        If doubleclick = True Then
            frm.btnAddNewItem.Visible = False
            frm.btnAdditionalSearch.Visible = False
            frm.ToolStripSeparator4.Visible = False
        End If
        frm.m_ItemNumber = newItem
        frm.m_ItemDesc = itemDesc
        frm.m_Unit = Unit
        frm.UserS = m_UserS
        frm.AccountID = dtIndex.Rows(rowCnt).Item("AccountID")
        frm.Text = "Supplier Prices / Contracts: " + dtIndex.Rows(rowCnt).Item("AccountName")
        frm.dgCurrentContracts.CaptionText = "Current Contracts"
        frm.CurrencySymbol = dtIndex.Rows(rowCnt).Item("CurrencySymbol")
        If frm.ShowDialog() = Forms.DialogResult.OK Then
            If doubleclick = True Then
                Try
                    ' Exit Try leaves the block without touching the grid when no row is selected.
                    If dgvPrint.SelectedRows.Count = 0 Then Exit Try
                    If frm.currentItem = dgvPrint.SelectedRows(0).Cells("ItemNumber").Value Then
                        ' Placing the placeholder text and then an empty string leaves the cell's
                        ' own ErrorText empty; addOrderLines refuses any line that still reports
                        ' cell error text.
                        dgvPrint.SelectedRows(0).Cells("UnitPrice").Value = frm.txtUnitPricePurch.Text
                        dgvPrint.SelectedRows(0).Cells("UnitPrice").ErrorText = "-"
                        dgvPrint.SelectedRows(0).Cells("UnitPrice").ErrorText = ""
                        ' The Supplier name column is shown only in the all-suppliers view, so it
                        ' is updated only then, while Source is always set to the current
                        ' supplier's AccountID.
                        If chkViewAllSuppliers.IsChecked Then
                            dgvPrint.SelectedRows(0).Cells("Supplier").Value = dtIndex.Rows(rowCnt).Item("AccountName")
                            dgvPrint.SelectedRows(0).Cells("Supplier").ErrorText = "-"
                            dgvPrint.SelectedRows(0).Cells("Supplier").ErrorText = ""
                        End If
                        dgvPrint.SelectedRows(0).Cells("Source").Value = dtIndex.Rows(rowCnt).Item("AccountID")
                        dgvPrint.SelectedRows(0).Cells("ContractNo").Value = frm.txtSelectedContractNo.Text
                        setTextPositionsLoading()
                    End If
                Catch ex As Exception
                    Dim strErr As String = Title + " , Error  - unable to set new default supplier "
                    ErrorMsgWrite.WriteMsg(strErr, ex.Message, True)
                End Try
            End If
        End If
        frm.Dispose()
    End Sub
#End Region
#Region "Tabs"
    ''' <summary>
    ''' Every tab change reloads through loadPage, keyed on the TabItem's Name.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(sender As Object, e As RoutedEventArgs)
        Dim tabTag As TabItem = DirectCast(TabControl1.SelectedItem, Windows.Controls.TabItem)
        loadPage(tabTag.Name.ToString)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Nothing loads until lf is not 0. The release tab fetches lines only while dtPreview is
    ''' empty, so staged lines and the current grid survive tab switches; the preview tab binds
    ''' dtPreview; the printed-orders tab calls loadReleasedLines. Any other tab name only hides the
    ''' reference label.
    ''' </summary>
    Private Sub loadPage(tabname As String)
        If lf = 0 Then Exit Sub
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        lblPurchaseReference.Visibility = Visibility.Collapsed
        If tabname = "TabPageReleaseLines" Then
            fullPath = ""
            If dtPreview.Rows.Count = 0 Then
                rlines()
            End If
            setTextPositionsLoading()
        ElseIf tabname = "TabPagePreviewLines" Then
            dgvPreview.DataSource = dtPreview
            lblPurchaseReference.Visibility = Visibility.Visible
            setTextPositionsPreview()
        ElseIf tabname = "TabPagePrintedOrders" Then
            loadReleasedLines()   'tabpage3
        End If
        Forms.Cursor.Current = Forms.Cursors.Default
    End Sub
#End Region
#Region "Loading Lines"
    ''' <summary>
    ''' OrderQty must parse as a non-negative Int32 ("5" passes, "-1" and "2.5" fail); UnitPrice is
    ''' checked by verifyDecimal.valid. Failures only set ErrorText, and e.Cancel is not set, so the
    ''' edit is not held back.
    ''' </summary>
    Private Sub dgvPrint_CellValidating(sender As Object, e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvPrint.CellValidating
        dgvPrint.Rows(e.RowIndex).ErrorText = ""
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        If dgvPrint.Columns(e.ColumnIndex).Name = "OrderQty" Then
            Dim int As Int32
            If Int32.TryParse(e.FormattedValue.ToString, int) = False OrElse int < 0 Then
                dgvPrint.CurrentCell.ErrorText = "Qty must be a number"
            Else
                dgvPrint.CurrentCell.ErrorText = "--"
                dgvPrint.CurrentCell.ErrorText = ""
            End If
        ElseIf dgvPrint.Columns(e.ColumnIndex).Name = "UnitPrice" Then
            If SharedFunctions.verifyDecimal.valid(e.FormattedValue.ToString) = False Then
                dgvPrint.CurrentCell.ErrorText = "Price must be in a  ##.00 format"
            Else
                dgvPrint.CurrentCell.ErrorText = "--"
                dgvPrint.CurrentCell.ErrorText = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Changing the supplier filter empties the staged preview, which also makes loadPage call
    ''' rlines again for the release tab.
    ''' </summary>
    Private Sub chkViewAllSuppliers_Click(sender As Object, e As EventArgs)
        clearPreview()
        Dim tabTag As TabItem = DirectCast(TabControl1.SelectedItem, TabItem)
        loadPage(tabTag.Name.ToString)
    End Sub
    Private Sub clearPreview()
        dtPreview.Clear()
        setTextPositionsPreview()
    End Sub
    ''' <summary>
    ''' Reads order lines for the supplier at the combo's index, or for every supplier (target 0)
    ''' when chkViewAllSuppliers is checked, then flags problem rows and binds the result to
    ''' dgvPrint.
    ''' </summary>
    Private Sub rlines()  'tabpage1 
        Dim iRow As Int32
        Dim iTargetID As Int32
        Dim rowIndex As Integer = cmbAccountIDs.SelectedIndex  'use combo index in case grid is sorted
        If rowIndex < 0 Then Exit Sub
        If lf = 0 Then Exit Sub
        Try
            Dim prg As rem_gen.IpurchasingOrders = DirectCast(Activator.GetObject(GetType(rem_gen.IpurchasingOrders), locationURI), rem_gen.IpurchasingOrders)
            If chkViewAllSuppliers.IsChecked = True Then
                iTargetID = 0
            Else
                iTargetID = dtIndex.Rows(rowIndex).Item("AccountID")
            End If
            dtLoad = prg.OrderLinesload(iTargetID, 0, My.Settings.UserID, m_UserS).Copy
            dtLoad.Columns("Source").ColumnMapping = System.Data.MappingType.Hidden
            dtLoad.Columns("AckDate").ColumnMapping = System.Data.MappingType.Hidden
            dtLoad.Columns("Status").ColumnMapping = System.Data.MappingType.Hidden
            dtLoad.Columns("UnitDescription").ColumnMapping = System.Data.MappingType.Hidden
            dtLoad.Columns("NonStock").ColumnMapping = System.Data.MappingType.Hidden
            dtLoad.Columns("ItemOrderSourceID").ColumnMapping = System.Data.MappingType.Hidden
            If chkViewAllSuppliers.IsChecked = True Then
                dgvPrint.Columns("Supplier").Visible = True
            Else
                dgvPrint.Columns("Supplier").Visible = False
            End If
            ' Errors are set on the DataRows before binding, so they show at once and make
            ' dtLoad.HasErrors true, which blocks adding all lines.
            For iRow = 0 To dtLoad.Rows.Count - 1
                checkForErrors(iRow)
            Next
            dgvPrint.DataSource = dtLoad
            dtPreview.Clear()
            setCaptionText()
            ' Clone copies the columns without rows, so dtPreview gets exactly the columns that
            ' addOrderLines fills by name.
            dtPreview = dtLoad.Clone
        Catch ex As Exception
            Dim strerrormsg As String
            strerrormsg = Title + " , Error  - unable to load order lines to print "
            ErrorMsgWrite.WriteMsg(strerrormsg, ex.Message, True)
            ' On failure the row counter is not refreshed, and dtLoad and dtPreview may still hold
            ' the earlier load.
            Exit Sub
        End Try
        setTextPositionsLoading()
    End Sub
    ''' <summary>
    ''' Clears the row's old errors, then flags a null UnitPrice, an OrderQty of 0 and a Source of
    ''' "0" (the last shown on the Supplier column). If a check throws, it returns False, keeping
    ''' the errors already set.
    ''' </summary>
    Private Function checkForErrors(i As Int32) As Boolean
        dtLoad.Rows(i).ClearErrors()
        Try
            If IsDBNull(dtLoad.Rows(i).Item("UnitPrice")) Then
                dtLoad.Rows(i).SetColumnError("UnitPrice", "Order line has no price")
            End If
            If dtLoad.Rows(i).Item("OrderQty") = 0 Then
                dtLoad.Rows(i).SetColumnError("OrderQty", "Qty is zero")
            End If
            If dtLoad.Rows(i).Item("Source") = "0" Then
                dtLoad.Rows(i).SetColumnError("Supplier", "Supplier not defined - double click to assign this supplier")
            End If
        Catch
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Clicking and sorting both refresh the row counter, since either can change which row is
    ''' selected and its position.
    ''' </summary>
    Private Sub dgvPrint_Click(sender As Object, e As EventArgs) Handles dgvPrint.Click
        setTextPositionsLoading()
    End Sub
    Private Sub dgvPrint_Sorted(sender As Object, e As EventArgs) Handles dgvPrint.Sorted
        setTextPositionsLoading()
    End Sub
    ''' <summary>
    ''' Double-clicking a line opens the contracts dialog for that item in double-click mode, so a
    ''' supplier price can be assigned to the line.
    ''' </summary>
    Private Sub dgvPrint_DoubleClick(sender As Object, e As EventArgs) Handles dgvPrint.DoubleClick
        If dgvPrint.SelectedRows.Count = 0 Then Exit Sub
        editContracts(dgvPrint.SelectedRows(0).Cells("ItemNumber").Value, dgvPrint.SelectedRows(0).Cells("Description").Value, dgvPrint.SelectedRows(0).Cells("UnitQty").Value, True)
    End Sub
    Private Sub btnRemovePrint_Click(sender As Object, e As EventArgs)
        If dgvPrint.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        ' Deleting the bound row marks its DataRow deleted, and AcceptChanges then removes it, so
        ' dtLoad.Rows.Count and HasErrors match the grid.
        dgvPrint.Rows.RemoveAt(dgvPrint.SelectedRows(0).Index)
        dtLoad.AcceptChanges()
        setTextPositionsLoading()
    End Sub
    ''' <summary>
    ''' The caption turns red when dtLoad has no rows left to print.
    ''' </summary>
    Private Sub setCaptionText()
        If dtLoad.Rows.Count > 0 Then
            txtCaptionText.Text = "Select"
            txtCaptionText.Foreground = Windows.Media.Brushes.Black
        Else
            txtCaptionText.Text = "No order lines need to be printed"
            txtCaptionText.Foreground = Windows.Media.Brushes.Red
        End If
    End Sub
    Private Sub btnPreviousPrint_Click(sender As Object, e As EventArgs)
        If dtLoad.Rows.Count = 0 Then
            Exit Sub
        End If
        ' Moving the current cell to column 1 of the row above changes the selected row; on the
        ' first row nothing happens.
        If dgvPrint.SelectedRows.Count > 0 AndAlso dgvPrint.SelectedRows(0).Index > 0 Then
            dgvPrint.CurrentCell = dgvPrint.Rows(dgvPrint.CurrentCell.RowIndex - 1).Cells(1)
            setTextPositionsLoading()
        End If
    End Sub
    Private Sub btnNextPrint_Click(sender As Object, e As EventArgs)
        moveOrderItemNext()
    End Sub
    ''' <summary>
    ''' Moves down one line in the same way; on the last row or with no selection nothing happens.
    ''' </summary>
    Private Sub moveOrderItemNext()
        If dtLoad.Rows.Count = 0 Then Exit Sub
        If dgvPrint.SelectedRows.Count > 0 AndAlso dgvPrint.SelectedRows(0).Index < dgvPrint.Rows.Count - 1 Then
            dgvPrint.CurrentCell = dgvPrint.Rows(dgvPrint.CurrentCell.RowIndex + 1).Cells(1)
            setTextPositionsLoading()
        End If
    End Sub
    Private Sub setTextPositionsLoading()
        Dim intRow As Integer
        Try
            intRow = -1
            lblPrintRow.ToolTip = "Print orders index"
            If dgvPrint.SelectedRows.Count > 0 Then
                intRow = dgvPrint.SelectedRows(0).Index
            End If
            ' Shows a 1-based position: with row index 2 of 12 selected, "Row 3 of 12"; with no
            ' selection, "Row 0 of 12", and the tooltip stays at its default.
            lblPrintRow.Text = "Row " + (intRow + 1).ToString + " of " + dgvPrint.Rows.Count.ToString
            setCaptionText()
            If intRow < 0 Then Exit Sub  'do not set tooltip
            ' A DBNull ItemNumber makes this concatenation throw, which is caught and logged
            ' below.
            lblPrintRow.ToolTip = "Selected item: " + dgvPrint.Rows(intRow).Cells("ItemNumber").Value
        Catch ex As Exception
            Dim strErr As String = Title + " , Error  - unable to read back order list"
            ErrorMsgWrite.WriteMsg(strErr, ex.Message, True)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Lets the user pick an alternate supplier price for the selected line, but only the supplier
    ''' currently chosen in cmbAccountIDs is accepted; picking another shows a message and changes
    ''' nothing.
    ''' </summary>
    Private Sub btnAlternateSuppliers_Click(sender As Object, e As EventArgs)
        Try
            If dgvPrint.SelectedRows.Count = 0 Then Exit Sub
            Using frm As New frmInvAltSuppliersDLG
            Forms.Cursor.Current = Forms.Cursors.WaitCursor
            frm.UserID = My.Settings.UserID
            frm.ItemNumber = dgvPrint.SelectedRows(0).Cells("ItemNumber").Value
            frm.ItemDesc = dgvPrint.SelectedRows(0).Cells("Description").Value
            frm.ShowDialog()
            If frm.DialogResult = Forms.DialogResult.OK Then
                If frm.Cancel = True Then Return
                Dim rowIndex As Integer = cmbAccountIDs.SelectedIndex
                ' With no supplier selected, index -1 makes this lookup throw, and the Catch below
                ' logs it.
                If frm.AccountID = dtIndex.Rows(rowIndex).Item("AccountID") Then
                    dgvPrint.SelectedRows(0).Cells("OrderQty").ErrorText = "-"
                    dgvPrint.SelectedRows(0).Cells("OrderQty").ErrorText = ""
                    ' An OrderQty below the dialog's MinQty is flagged on the cell, which keeps
                    ' addOrderLines from staging the line until the error text is cleared.
                    If dgvPrint.SelectedRows(0).Cells("OrderQty").Value < frm.MinQty Then
                        dgvPrint.SelectedRows(0).Cells("OrderQty").ErrorText = "Order Qty less than Min Order Qty"
                    End If
                    dgvPrint.SelectedRows(0).Cells("UnitPrice").Value = frm.UnitPrice
                    dgvPrint.SelectedRows(0).Cells("UnitPrice").ErrorText = "-"
                    dgvPrint.SelectedRows(0).Cells("UnitPrice").ErrorText = ""
                    dgvPrint.SelectedRows(0).Cells("ContractNo").Value = frm.ContractNo
                    If chkViewAllSuppliers.IsChecked Then
                        dgvPrint.SelectedRows(0).Cells("Supplier").Value = frm.AccountName
                        dgvPrint.SelectedRows(0).Cells("Supplier").ErrorText = "-"
                        dgvPrint.SelectedRows(0).Cells("Supplier").ErrorText = ""
                    End If
                    dgvPrint.SelectedRows(0).Cells("Source").Value = frm.AccountID
                Else
                    Forms.MessageBox.Show("The current supplier cannot be changed", Title, Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Asterisk)
                    Return
                End If
                setTextPositionsLoading()
            End If
            End Using
        Catch ex As Exception
            Dim strerr As String = Title + " , Error  - unable to update supplier"
            ErrorMsgWrite.WriteMsg(strerr, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Opens stock allocation for a line, except stock-source lines (ItemOrderSourceID 1) and lines
    ''' with quantity 0. On OK the line takes the dialog's OrderQty, and a result of 0 is flagged.
    ''' The Finally resets the cursor and disposes the dialog on every path, including the early
    ''' returns.
    ''' </summary>
    Private Sub btnStockOrder_Click(sender As Object, e As EventArgs)
        If dgvPrint.SelectedRows.Count = 0 Then Exit Sub
        Forms.Cursor.Current = Forms.Cursors.WaitCursor
        Dim frm As New frmStockOrdersAllocationDLG
        Try
        frm.UserID = My.Settings.UserID
        frm.UserS = m_UserS
        If dgvPrint.SelectedRows(0).Cells("ItemOrderSourceID").Value = 1 Then
            Forms.MessageBox.Show("This is a stock order order.", Title, Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Asterisk)
            Return
        End If
        If dgvPrint.SelectedRows(0).Cells("OrderQty").Value = 0 Then Exit Sub
        frm.OrderQty = dgvPrint.SelectedRows(0).Cells("OrderQty").Value
        frm.ItemNumber = dgvPrint.SelectedRows(0).Cells("ItemNumber").Value
        frm.PurchaseOrder = dgvPrint.SelectedRows(0).Cells("PurchaseOrder").Value
        frm.Text = frm.Text + "   Purchase Order: " + dgvPrint.SelectedRows(0).Cells("PurchaseOrder").Value + "   OrderQty: " + dgvPrint.SelectedRows(0).Cells("OrderQty").Value.ToString
        frm.ShowDialog()
        If frm.DialogResult = Forms.DialogResult.OK Then
            dgvPrint.SelectedRows(0).Cells("OrderQty").Value = frm.OrderQty
            If dgvPrint.SelectedRows(0).Cells("OrderQty").Value = 0 Then
                dgvPrint.SelectedRows(0).Cells("OrderQty").ErrorText = "Qty is zero"
            End If
        End If
        Finally
            Forms.Cursor.Current = Forms.Cursors.Default
            frm.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Stages the selected line and then moves to the next one; if the line is refused, the
    ''' selection stays on it.
    ''' </summary>
    Private Sub btnLoadOrderLine_Click(sender As Object, e As EventArgs)
        If dgvPrint.Rows.Count = 0 Then Exit Sub
        If addOrderLines() = False Then Exit Sub
        moveOrderItemNext()
        Forms.Cursor.Current = Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Refuses while any dtLoad row has errors. Each pass stages whichever row is selected after
    ''' the last removal; the loop stops early when dtLoad runs out of rows or a line is refused.
    ''' </summary>
    Private Sub btnAddAllOrderLines_Click(sender As Object, e As EventArgs)
        If dgvPrint.Rows.Count = 0 Then Exit Sub
        If dtLoad.HasErrors = True Then
            Forms.MessageBox.Show("Error lines must be removed first", Title, Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Asterisk)
            Exit Sub
        End If
        Dim intRows As Integer = dtLoad.Rows.Count 'removing rows causes count to reduce
        For iRow As Integer = 0 To dtLoad.Rows.Count - 1
            If dtLoad.Rows.Count = 0 Then Exit Sub
            If addOrderLines() = False Then Exit Sub
        Next
    End Sub
    ''' <summary>
    ''' Returns True only after the line is copied into dtPreview and removed from dtLoad. With no
    ''' supplier selected, Exit Function returns the default False.
    ''' </summary>
    Private Function addOrderLines() As Boolean
        Try
            Dim rowIndex As Integer = cmbAccountIDs.SelectedIndex  'use combo index in case grid is sorted
            If rowIndex < 0 Then Exit Function
            ' Lines are checked in this order: any row or cell error text, then supplier match, then zero
            ' quantity. Each failure leaves the line in the print grid.
            If dgvPrint.SelectedRows(0).ErrorText > "" OrElse dgvPrint.SelectedRows(0).Cells.Cast(Of Forms.DataGridViewCell)().Any(Function(c) c.ErrorText > "") Then
                Forms.MessageBox.Show("Error must be cleared before loading into preview.", Title, Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Asterisk)
                Return False
            End If
            ' In the all-suppliers view this refuses lines belonging to any supplier other than
            ' the one selected in cmbAccountIDs.
            If dgvPrint.SelectedRows(0).Cells("Source").Value <> dtIndex.Rows(rowIndex).Item("AccountID") Then
                Forms.MessageBox.Show("Order lines supplier must match the selected supplier.", Title, Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Asterisk)
                Return False
            End If
            If dgvPrint.SelectedRows(0).Cells("OrderQty").Value = 0 Then
                dgvPrint.SelectedRows(0).Cells("OrderQty").ErrorText = "Order Qty is zero"
                Forms.MessageBox.Show("Order qty is zero.", Title, Forms.MessageBoxButtons.OK, Forms.MessageBoxIcon.Asterisk)
                Return False
            End If
            Dim row As DataRow
            row = dtPreview.NewRow
            row.Item("PurchaseOrder") = dgvPrint.SelectedRows(0).Cells("PurchaseOrder").Value
            row.Item("ItemNumber") = dgvPrint.SelectedRows(0).Cells("ItemNumber").Value
            row.Item("Description") = dgvPrint.SelectedRows(0).Cells("Description").Value
            row.Item("OrderQty") = dgvPrint.SelectedRows(0).Cells("OrderQty").Value
            row.Item("UnitPrice") = dgvPrint.SelectedRows(0).Cells("UnitPrice").Value
            row.Item("UnitQty") = dgvPrint.SelectedRows(0).Cells("UnitQty").Value
            row.Item("ContractNo") = dgvPrint.SelectedRows(0).Cells("ContractNo").Value
            row.Item("DateReq") = dgvPrint.SelectedRows(0).Cells("DateReq").Value
            row.Item("UnitDescription") = dgvPrint.SelectedRows(0).Cells("UnitDescription").Value
            ' Each staged line goes to the top, so staging A and then B leaves the preview in the
            ' order B, A.
            dtPreview.Rows.InsertAt(row, 0)
            dtPreview.AcceptChanges()
            ' Removing the grid row and calling AcceptChanges takes the line out of dtLoad, so it
            ' cannot be staged twice; addReqDate then runs on the updated tables.
            dgvPrint.Rows.RemoveAt(dgvPrint.SelectedRows(0).Index)
            dtLoad.AcceptChanges()
            addReqDate()
        Catch ex As Exception
            Dim strerr As String = Title + " , Error  - unable to load order line "
            ErrorMsgWrite.WriteMsg(strerr, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
#End Region

End Class
