' Drives a supplier purchase-order print page: an account index picks the current supplier, and a
' grid of reorder lines for that supplier is loaded, checked and edited before being turned into
' order lines. Index lookups and reorder lines come from remoting proxies built with
' Activator.GetObject at locationURI; results are copied into dtIndex, which backs cmbAccountIDs
' row for row, so a combo index is also a dtIndex row index. The lf flag is set to 0 while combos
' are rebuilt, so selection handlers and loadPage ignore the events that rebuilding raises.
' Selecting an account rebinds its labels, clears the preview and reloads whichever tab is active
' through loadPage.
Imports pms_inv.pmsPrint
Imports Neodynamic.SDK.Barcode
Imports SharedFunctions
Imports System.ComponentModel
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class pur_sro_print_page
    Inherits System.Windows.Controls.Page


#Region " Index "
    ''' <summary>
    ''' Shows row position, balance and default ship method for the account selected in
    ''' cmbAccountIDs, then empties the preview. Returns True only when a selection exists and every
    ''' read succeeds. The balance uses "####.00", so 1234.5 shows as "1234.50" and 0.5 as ".50".
    ''' </summary>
    Private Function indexBinding() As Boolean

        ' Reset first so the label never shows the previous account's position when nothing is
        ' selected or a read fails.
        lblRowCount.Text = "Row 0 of 0"

        Dim index As Integer = cmbAccountIDs.SelectedIndex
        If index >= 0 Then
            Try
                lblRowCount.Text = "Row " + dtIndex.Rows(index).Item("Row").ToString + _
                " of " + dtIndex.Rows(index).Item("Count").ToString

                lblBalance.Text = "Balance: " + dtIndex.Rows(index).Item("Prefix") + " " + _
                                  dtIndex.Rows(index).Item("CurrencySymbol") + " " + _
                                  Format(dtIndex.Rows(index).Item("Bal"), "####.00")

                cmbDefaultShipMethod.SelectedValue = dtIndex.Rows(index).Item("ShipMethodID")
                'reset the screens 
                clearPreview()

            Catch ex As Exception
                Dim strF As String = Title + " , Error  - unable to read account index  "
                ErrorMsgWrite.WriteMsg(strF, ex.Message, True)
                Return False
            End Try
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Fetches the page of accounts next to the current one: dir 0 pages backward, anchored on the
    ''' first loaded row; dir 1 pages forward, anchored on the last. The anchor is sent as AccountID
    ''' (mode 0) or AccountName (mode 1), matching the search-by checkbox. An empty result leaves
    ''' dtIndex and the combo untouched.
    ''' </summary>
    Private Function loadNext(ByVal dir As Integer) As Boolean
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim iadmin = CType(Activator.GetObject(GetType(rem_gen.IadminSupplier), _
                            locationURI), rem_gen.IadminSupplier)

            Dim dtSource As New DataTable
            Dim index As Integer = cmbAccountIDs.SelectedIndex
            ' With no selection it leaves before any request and returns the default False.
            If index < 0 Then Exit Function
            If dir = 0 Then
                index = 0
            Else
                index = cmbAccountIDs.Items.Count - 1
            End If

            If Me.chkSearchBy.IsChecked = False Then
                dtSource = iadmin.indexNext(dtIndex.Rows(index).Item("AccountID"), _
                                           dir, 0, My.Settings.UserID, m_UserS).Copy
            ElseIf Me.chkSearchBy.IsChecked = True Then
                dtSource = iadmin.indexNext(dtIndex.Rows(index).Item("AccountName"), _
                                            dir, 1, My.Settings.UserID, m_UserS).Copy
            End If

            If dtSource.Rows.Count > 0 Then
                lf = 0
                dtIndex.Clear()
                ' Clone copies only the schema; rows are imported one by one below while the combo
                ' is filled in the same order, keeping the two aligned.
                dtIndex = dtSource.Clone

                Dim I As Integer
                Me.cmbAccountIDs.Items.Clear()
                For Each RowItem As DataRow In dtSource.Rows
                    dtIndex.ImportRow(RowItem)
                    Me.cmbAccountIDs.Items.Add(cmbStringFormat.getItem(I, RowItem("AccountID"), RowItem("AccountName"), ""))
                    I = I + 1
                Next

                ' lf goes back to 1 before the selection is set, so the selection below raises
                ' cmbAccountIDs_SelectionChanged and loads the new account.
                lf = 1

                ' Paging forward lands on the first new row and paging backward on the last, so
                ' the selection continues from where the old page ended.
                If dir = 1 Then
                    Me.cmbAccountIDs.SelectedIndex = 0
                ElseIf dir = 0 Then
                    Me.cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1
                End If

                dtIndex.AcceptChanges()
            End If

        Catch ex As Exception
            Dim strF As String = Title + " , Error  - unable to load index "
            ErrorMsgWrite.WriteMsg(strF, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    Private Sub btnIndexFind_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        findIndex(cmbSearchIndex.Text)
    End Sub
    ''' <summary>
    ''' Escape or Return in the search box runs the search and marks the key as handled.
    ''' </summary>
    Private Sub cmbSearchIndex_Keydown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Escape Or e.Key = System.Windows.Input.Key.Escape Or _
            e.Key = System.Windows.Input.Key.Return Then
            findIndex(cmbSearchIndex.Text)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Picking an earlier entry from the search history reruns that search. The lf guard skips the
    ''' events raised while findIndex reorders the history items.
    ''' </summary>
    Private Sub cmbSearchIndex_SelectionChanged(ByVal sender As System.Object, _
                                                ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If lf = 0 Then Exit Sub
        If e.AddedItems.Count > 0 Then
            findIndex(e.AddedItems(0).ToString)
        End If
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Responds to user selection only; while lf is 0 the combo is being refilled and the load is
    ''' done by the caller.
    ''' </summary>
    Private Sub cmbAccountIDs_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        If lf = 0 Then Exit Sub
        indexBinding()
        Dim tbit As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(tbit.Name.ToString)
        e.Handled = True
    End Sub
    Private Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        findIndex(cmbAccountIDs.Text)
    End Sub
    Private Sub cmbAccountIDs_Keydown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Escape Or e.Key = System.Windows.Input.Key.Escape Or _
            e.Key = System.Windows.Input.Key.Return Then

            findIndex(cmbAccountIDs.Text)
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Searches accounts by name (mode 1) or by ID (mode 0) and replaces dtIndex with the matches.
    ''' ID searches are refused unless the text is numeric. On a hit, the term moves to the top of
    ''' the history and the first match is selected and loaded. A miss shows a message and keeps the
    ''' current index.
    ''' </summary>
    Private Sub findIndex(ByVal FindString As String)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            Dim iadmin = CType(Activator.GetObject(GetType(rem_gen.IadminSupplier), locationURI), rem_gen.IadminSupplier)

            Dim dtSource As New DataTable

            If chkSearchBy.IsChecked = True Then
                'by name
                dtSource = iadmin.indexFind(1, FindString, 1, My.Settings.UserID, m_UserS).Copy
            ElseIf chkSearchBy.IsChecked = False Then
                'by id
                If Not IsNumeric(FindString) Then
                    System.Windows.Forms.MessageBox.Show("Value must be a whole number", "Index Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                dtSource = iadmin.indexFind(0, FindString, 1, My.Settings.UserID, m_UserS).Copy
            End If

            If dtSource.Rows.Count > 0 Then
                dtIndex.Clear()
                ' Unlike loadNext, the result is copied whole, schema and rows, so dtIndex rows
                ' map straight to the combo items built below.
                dtIndex = dtSource.Copy
                Dim i As Integer

                lf = 0
                'add to combo box and remove duplicates
                If cmbSearchIndex.Items.Contains(FindString) Then
                    cmbSearchIndex.Items.Remove(FindString)
                End If
                cmbSearchIndex.Items.Insert(0, FindString)
                cmbSearchIndex.Text = ""

                cmbAccountIDs.Items.Clear()
                For i = 0 To dtIndex.Rows.Count - 1
                    cmbAccountIDs.Items.Add(dtIndex.Rows(i).Item("AccountID").ToString _
                                            + "  -  " + dtIndex.Rows(i).Item("AccountName"))
                Next
                ' Selecting while lf is still 0 does not fire the load, so indexBinding and
                ' loadPage are called explicitly after lf is restored.
                If cmbAccountIDs.Items.Count > 0 Then cmbAccountIDs.SelectedIndex = 0
                lf = 1

                indexBinding()

                Dim tbit As TabItem = CType(TabControl1.SelectedItem, TabItem)
                loadPage(tbit.Name.ToString)

            Else
                System.Windows.Forms.MessageBox.Show("Account not found.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If


        Catch ex As Exception
            Dim strF As String = Title + " , Error  - unable to find value "
            ErrorMsgWrite.WriteMsg(strF, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Within the loaded page this only moves the selection, which triggers the normal load; at row
    ''' 0 it asks the server for the previous page.
    ''' </summary>
    Private Sub btnIndexPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If cmbAccountIDs.SelectedIndex > 0 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex - 1
        ElseIf cmbAccountIDs.SelectedIndex = 0 Then
            'get the previous dataset
            loadNext(0)
        End If
    End Sub

    ''' <summary>
    ''' With nothing selected and items present, -1 is below Count - 1, so the first item is
    ''' selected. With an empty combo both sides are -1, so loadNext(1) runs and leaves at its own
    ''' no-selection check.
    ''' </summary>
    Private Sub btnIndexNext_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If cmbAccountIDs.SelectedIndex < cmbAccountIDs.Items.Count - 1 Then
            cmbAccountIDs.SelectedIndex = cmbAccountIDs.SelectedIndex + 1
        ElseIf cmbAccountIDs.SelectedIndex = cmbAccountIDs.Items.Count - 1 Then
            'get next dataset
            loadNext(1)
        End If
    End Sub

    ''' <summary>
    ''' Opens the address editor for the selected account, passing entity type 2; the dialog result
    ''' does not change anything on this page.
    ''' </summary>
    Private Sub btnModifyAddresses_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim index As Integer = cmbAccountIDs.SelectedIndex
        If index < 0 Then Exit Sub

        Dim dlg As New frmAdrDetailsDLG
        dlg.UserID = My.Settings.UserID
        dlg.UserS = m_UserS
        dlg.AccountID = dtIndex.Rows(index).Item("AccountID")
        dlg.AccountName = dtIndex.Rows(index).Item("AccountName")
        dlg.EntityType = 2
        dlg.ShowDialog()
        If dlg.DialogResult = Windows.Forms.DialogResult.OK Then

        End If
        dlg.Dispose()
    End Sub
    Private Sub bntModifyPurchasePrice_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        editContracts("", "", 0, False)
    End Sub
    ''' <summary>
    ''' Opens the supplier price and contract dialog for the selected account. newItem, itemDesc and
    ''' Unit seed the dialog. When doubleclick is True the add and search buttons are hidden, and on
    ''' OK the chosen price, contract and supplier are written back to the selected print line.
    ''' </summary>
    Private Sub editContracts(ByVal newItem As String, ByVal itemDesc As String, ByVal Unit As Integer, ByVal doubleclick As Boolean)


        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim index As Integer = cmbAccountIDs.SelectedIndex
        If index < 0 Then Exit Sub

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim dlg As New frmsuContractsDLG
        dlg.UserID = My.Settings.UserID

        If doubleclick = True Then
            dlg.btnAddNewItem.Visible = False
            dlg.btnAdditionalSearch.Visible = False
            dlg.ToolStripSeparator4.Visible = False
        End If
        dlg.m_ItemNumber = newItem
        dlg.m_ItemDesc = itemDesc
        dlg.m_Unit = Unit

        dlg.UserS = m_UserS
        dlg.AccountID = dtIndex.Rows(index).Item("AccountID")

        dlg.Text = "Supplier Prices / Contracts: " + dtIndex.Rows(index).Item("AccountName")
        dlg.dgCurrentContracts.CaptionText = "Current Contracts"
        dlg.CurrencySymbol = dtIndex.Rows(index).Item("CurrencySymbol")

        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then

            If doubleclick = True Then

                Try
                    'update the current index
                    If dgvPrint.SelectedRows.Count = 0 Then Exit Try
                    ' Writing back only happens when the dialog still refers to the item on the
                    ' selected row, so a different item picked in the dialog cannot overwrite this
                    ' line.
                    If dlg.currentItem = dgvPrint.SelectedRows(0).Cells("ItemNumber").Value Then
                        dgvPrint.SelectedRows(0).Cells("UnitPrice").Value = dlg.txtUnitPricePurch.Text
                        ' Assigning a non-empty text before the empty one guarantees the final
                        ' assignment is a change, clearing the price error flagged by
                        ' checkForErrors. The same pattern is used on the Supplier cell and
                        ' elsewhere on this page.
                        dgvPrint.SelectedRows(0).Cells("UnitPrice").ErrorText = "-"
                        dgvPrint.SelectedRows(0).Cells("UnitPrice").ErrorText = ""
                        ' The Supplier column is visible only in the all-suppliers view, so its
                        ' text is updated only then; Source always receives the account ID.
                        If chkViewAllSuppliers.IsChecked = True Then
                            dgvPrint.SelectedRows(0).Cells("Supplier").Value = dtIndex.Rows(index).Item("AccountName")
                            dgvPrint.SelectedRows(0).Cells("Supplier").ErrorText = "-"
                            dgvPrint.SelectedRows(0).Cells("Supplier").ErrorText = ""
                        End If
                        dgvPrint.SelectedRows(0).Cells("Source").Value = dtIndex.Rows(index).Item("AccountID")
                        dgvPrint.SelectedRows(0).Cells("ContractNo").Value = dlg.txtSelectedContractNo.Text

                        setTextPositionsLoading()
                    End If
                Catch ex As Exception
                    Dim strF As String = Title + " , Error  - unable to set new default supplier "
                    ErrorMsgWrite.WriteMsg(strF, ex.Message, True)
                End Try
            End If
        End If
        dlg.Dispose()
    End Sub
#End Region

    Private Sub TabControl1_SelectionChanged(ByVal sender As Object, _
                                             ByVal e As System.Windows.RoutedEventArgs)
        Dim tbit As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(tbit.Name.ToString)

        e.Handled = True
    End Sub
    ''' <summary>
    ''' Loads the content for the tab named by tabname. Nothing runs while lf is 0, so index
    ''' rebuilds cannot trigger fetches midway.
    ''' </summary>
    Private Sub loadPage(ByVal tabname As String)
        If lf = 0 Then Exit Sub

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        lblPurchaseReference.Visibility = Visibility.Collapsed

        If tabname = "TabPageReleaseLines" Then
            fullPath = ""
            'load the release lines
            If dtPreview.Rows.Count = 0 Then
                rlines()
            End If
            setTextPositionsLoading()

        ElseIf tabname = "TabPagePreviewLines" Then
            dgvPreview.DataSource = dtPreview
            lblPurchaseReference.Visibility = Visibility.Visible
            setTextPositionsPreview()

        ElseIf tabname = "TabPagePrintedOrders" Then
            loadReleasedLines()
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Emptying the preview first makes loadPage refetch the release lines with the new supplier
    ''' filter.
    ''' </summary>
    Private Sub chkViewAllSuppliers_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        clearPreview()
        'reload screen
        Dim tbit As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(tbit.Name.ToString)
    End Sub
    Private Sub clearPreview()
        dtPreview.Clear()
        setTextPositionsPreview()
    End Sub

    ''' <summary>
    ''' Loads the reorder lines for the selected account, or for every supplier when the
    ''' all-suppliers box is checked (account 0). Each row is checked for missing data before the
    ''' caption is set. On failure it logs and returns before the row label is updated.
    ''' </summary>
    Private Sub rlines()
        Dim accountID As Integer
        Try
            Dim index As Integer = cmbAccountIDs.SelectedIndex
            If index < 0 Then Exit Sub
            If lf = 0 Then Exit Sub

            If chkViewAllSuppliers.IsChecked = True Then
                accountID = 0
            Else
                accountID = dtIndex.Rows(index).Item("AccountID")
            End If

            Dim istk = CType(Activator.GetObject(GetType(rem_gen.IinvStkReOrder), locationURI), rem_gen.IinvStkReOrder)
            dgvPrint.DataSource = istk.purchase(accountID, cmbLocationType.SelectedValue, My.Settings.UserID, m_UserS)

            ' The Supplier column is useful only when lines from several suppliers are mixed.
            If chkViewAllSuppliers.IsChecked = True Then
                dgvPrint.Columns("Supplier").Visible = True
            Else
                dgvPrint.Columns("Supplier").Visible = False
            End If

            Dim i As Integer
            For i = 0 To dgvPrint.Rows.Count - 1
                checkForErrors(i)
            Next

            dtPreview.Clear()
            setCaptionText()
        Catch ex As Exception
            Dim strF As String = Title + " , Error  - unable to load order lines to print "
            ErrorMsgWrite.WriteMsg(strF, ex.Message, True)
            Exit Sub
        End Try
        setTextPositionsLoading()
    End Sub
    ''' <summary>
    ''' Flags problems on row i: no unit price (DBNull), a zero reorder quantity, or a Source of
    ''' "0", meaning no supplier. The row error is reset first; any exception while reading or
    ''' comparing the cells returns False, skipping the remaining checks.
    ''' </summary>
    Private Function checkForErrors(ByVal i As Integer) As Boolean
        dgvPrint.Rows(i).ErrorText = "-"
        dgvPrint.Rows(i).ErrorText = ""
        Try
            If IsDBNull(dgvPrint.Rows(i).Cells("UnitPrice").Value) Then
                dgvPrint.Rows(i).Cells("UnitPrice").ErrorText = "Order line has no price"
            End If
            If dgvPrint.Rows(i).Cells("ReOrderQty").Value = 0 Then
                dgvPrint.Rows(i).Cells("ReOrderQty").ErrorText = "Qty is zero"
            End If
            If dgvPrint.Rows(i).Cells("Source").Value = "0" Then
                dgvPrint.Rows(i).Cells("Supplier").ErrorText = "Supplier not defined - double click to assign this supplier"
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    Private Sub dgvPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPrint.Click
        setTextPositionsLoading()
    End Sub
    Private Sub dgvPrint_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPrint.Sorted
        setTextPositionsLoading()
    End Sub
    ''' <summary>
    ''' Removes only the selected line from the grid, then refreshes the row counter.
    ''' </summary>
    Private Sub btnRemovePrint_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgvPrint.SelectedRows.Count = 0 Then Exit Sub
        dgvPrint.Rows.RemoveAt(dgvPrint.SelectedRows(0).Index)
        setTextPositionsLoading()
    End Sub
    Private Sub setCaptionText()
        If dgvPrint.Rows.Count > 0 Then
            txtCaptionText.Text = "Select"
            txtCaptionText.Foreground = System.Windows.Media.Brushes.Black
        Else
            txtCaptionText.Text = "No order lines need to be printed"
            txtCaptionText.Foreground = System.Windows.Media.Brushes.Red
        End If
    End Sub
    Private Sub btnPreviousPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgvPrint.Rows.Count = 0 Then Exit Sub
        ' Stops at the first row. The move goes through CurrentCell (second column) so the grid
        ' changes its current row and the counter is refreshed afterwards.
        If dgvPrint.SelectedRows.Count > 0 AndAlso dgvPrint.SelectedRows(0).Index > 0 Then
            dgvPrint.CurrentCell = dgvPrint.Rows(dgvPrint.CurrentCell.RowIndex - 1).Cells(1)
            setTextPositionsLoading()
        End If
    End Sub
    Private Sub btnNextPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        moveOrderItemNext()
    End Sub
    ''' <summary>
    ''' The forward counterpart of the previous-row button, also called after a line is added so the
    ''' user moves straight to the next line.
    ''' </summary>
    Private Sub moveOrderItemNext()
        If dgvPrint.Rows.Count = 0 Then Exit Sub
        If dgvPrint.SelectedRows.Count > 0 AndAlso dgvPrint.SelectedRows(0).Index < dgvPrint.Rows.Count - 1 Then
            dgvPrint.CurrentCell = dgvPrint.Rows(dgvPrint.CurrentCell.RowIndex + 1).Cells(1)
            setTextPositionsLoading()
        End If
    End Sub
    ''' <summary>
    ''' Writes "Row n of total" for the print grid; with no selection index stays -1, giving "Row 0
    ''' of N", and the caption and item tooltip are left as they are.
    ''' </summary>
    Private Sub setTextPositionsLoading()
        Try
            Dim index As Integer = -1
            lblPrintRow.ToolTip = "Print items index"
            If dgvPrint.SelectedRows.Count > 0 Then
                index = dgvPrint.SelectedRows(0).Index
            End If
            lblPrintRow.Text = "Row " + (index + 1).ToString + " of " + dgvPrint.Rows.Count.ToString
            If index < 0 Then Exit Sub

            setCaptionText()
            lblPrintRow.ToolTip = "Selected item: " + dgvPrint.Rows(index).Cells("ItemNumber").Value
        Catch ex As Exception
            Dim strF As String = Title + " , Error  - unable to read back order list"
            ErrorMsgWrite.WriteMsg(strF, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Lets the user pick an alternative supplier price for the selected item, but only accepts it
    ''' when the supplier chosen is the account currently selected in the index. The Finally block
    ''' disposes the dialog on every exit path, including the early Exit Sub lines.
    ''' </summary>
    Private Sub btnAlternateSuppliers_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dlg As frmInvAltSuppliersDLG = Nothing
        Try
            If dgvPrint.SelectedRows.Count = 0 Then Exit Sub

            dlg = New frmInvAltSuppliersDLG
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            dlg.UserID = My.Settings.UserID
            dlg.ItemNumber = dgvPrint.SelectedRows(0).Cells("ItemNumber").Value
            dlg.ItemDesc = dgvPrint.SelectedRows(0).Cells("Description").Value
            dlg.ShowDialog()
            If dlg.DialogResult = Windows.Forms.DialogResult.OK Then
                If dlg.Cancel Then Exit Sub

                Dim index As Integer = cmbAccountIDs.SelectedIndex
                If dlg.AccountID = dtIndex.Rows(index).Item("AccountID") Then
                    dgvPrint.SelectedRows(0).Cells("ReOrderQty").ErrorText = "-"
                    dgvPrint.SelectedRows(0).Cells("ReOrderQty").ErrorText = ""
                    ' Marks the line when its quantity is below the supplier's minimum; for
                    ' example, a quantity of 5 against a MinQty of 10 is flagged but still
                    ' accepted.
                    If dgvPrint.SelectedRows(0).Cells("ReOrderQty").Value < dlg.MinQty Then
                        dgvPrint.SelectedRows(0).Cells("ReOrderQty").ErrorText = "Order Qty less than Min Order Qty"
                    End If
                    dgvPrint.SelectedRows(0).Cells("UnitPrice").Value = dlg.UnitPrice
                    dgvPrint.SelectedRows(0).Cells("UnitPrice").ErrorText = "-"
                    dgvPrint.SelectedRows(0).Cells("UnitPrice").ErrorText = ""
                    dgvPrint.SelectedRows(0).Cells("ContractNo").Value = dlg.ContractNo
                    If chkViewAllSuppliers.IsChecked = True Then
                        dgvPrint.SelectedRows(0).Cells("Supplier").Value = dlg.AccountName
                        dgvPrint.SelectedRows(0).Cells("Supplier").ErrorText = "-"
                        dgvPrint.SelectedRows(0).Cells("Supplier").ErrorText = ""
                    End If
                    dgvPrint.SelectedRows(0).Cells("Source").Value = dlg.AccountID
                Else
                    System.Windows.Forms.MessageBox.Show("The current supplier cannot be changed", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                setTextPositionsLoading()
            End If
        Catch ex As Exception
            Dim strF As String = Title + " , Error  - unable to update supplier"
            ErrorMsgWrite.WriteMsg(strF, ex.Message, True)
        Finally
            If dlg IsNot Nothing Then dlg.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Marks invalid edits without setting e.Cancel, so the value is still committed and only the
    ''' error text signals the problem. Quantity and level must parse as non-negative integers: "12"
    ''' passes, while "-3" or "1.5" is flagged. Prices are checked with verifyDecimal.valid.
    ''' </summary>
    Private Sub dgvPrint_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvPrint.CellValidating
        dgvPrint.Rows(e.RowIndex).ErrorText = ""
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim qty As Integer
        If dgvPrint.Columns(e.ColumnIndex).Name = "ReOrderQty" Then
            If Not Integer.TryParse(e.FormattedValue.ToString, qty) OrElse qty < 0 Then
                dgvPrint.CurrentCell.ErrorText = "Qty must be a number"
            Else
                dgvPrint.CurrentCell.ErrorText = "--"
                dgvPrint.CurrentCell.ErrorText = ""
            End If
        ElseIf dgvPrint.Columns(e.ColumnIndex).Name = "ReOrderLevel" Then
            If Not Integer.TryParse(e.FormattedValue.ToString, qty) OrElse qty < 0 Then
                dgvPrint.CurrentCell.ErrorText = "Qty must be a number"
            Else
                dgvPrint.CurrentCell.ErrorText = "--"
                dgvPrint.CurrentCell.ErrorText = ""
            End If
        ElseIf dgvPrint.Columns(e.ColumnIndex).Name = "UnitPrice" Then
            If Not SharedFunctions.verifyDecimal.valid(e.FormattedValue.ToString) Then
                dgvPrint.CurrentCell.ErrorText = "Price must be in a  ##.00 format"
            Else
                dgvPrint.CurrentCell.ErrorText = "--"
                dgvPrint.CurrentCell.ErrorText = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds the selected line through addOrderLines and advances to the next row only when that
    ''' call returns True.
    ''' </summary>
    Private Sub btnLoadOrderLine_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgvPrint.Rows.Count = 0 Then Exit Sub
        If Not addOrderLines() Then Exit Sub
        moveOrderItemNext()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Calls addOrderLines once per row present at the start. VB evaluates the For bound only once,
    ''' so the Count check inside ends the loop if the grid empties during the pass; a False result
    ''' also stops it.
    ''' </summary>
    Private Sub btnAddAllOrderLines_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgvPrint.Rows.Count = 0 Then Exit Sub
        Dim i As Integer
        For i = 0 To dgvPrint.Rows.Count - 1
            If dgvPrint.Rows.Count = 0 Then Exit Sub
            If Not addOrderLines() Then Exit Sub
        Next
    End Sub
End Class
