' Drives the consignment-warehouse page: the warehouse picked in cmbSearchIndex selects a row of
' dtIndex, and that row's PlantID and ConsignmentCustomer feed every remote call made here. Tab or
' warehouse changes go through loadPage, which fills dtStatus from the remote inventory service
' and binds it to dgvStatus; the navigation buttons, the find box and grid clicks keep the row
' counter in step through setStatusTextposition. Dialog buttons edit warehouses, the linked
' customer account, its addresses and contracts, and location settings. Saving usage validates
' dtStatus, gets a new order number, prices each used row from dtContracts, posts the whole table
' through consIssue and then prints, saves a PDF or does both. The "Transactions_saved" caption is
' the shared marker that stops a second press from posting the same usage again.
Imports STOCKMASTERPRO
Imports STOCKMASTERPRO.ModDeclarations
Imports System.Windows
Imports System.Windows.Controls
Imports System.Text.RegularExpressions
Imports System.Data
Imports System.IO
Imports SharedFunctions
Imports rempms.IOprinting
Imports rempms.iasPDF
Imports pms_inv.ErrorMsgWrite
Partial Public Class inv_consignment_stock_page
    Inherits Page

    ''' <summary>
    ''' A new warehouse choice rebinds the index and then reloads whichever tab is showing, so the
    ''' visible page follows the new warehouse.
    ''' </summary>
    Private Sub cmbSearchIndex_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If lf = 0 Then Exit Sub
        indexBind()

        Dim selectedTab = CType(TabControl1.SelectedItem, TabItem)
        loadPage(selectedTab.Name.ToString())

        ' Marking the routed event handled stops it from bubbling to ancestor handlers that do not
        ' listen for handled events.
        e.Handled = True
    End Sub

    Private Sub TabControl1_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        Dim selectedTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
        loadPage(selectedTab.Name.ToString())
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Only two tab names load anything; any other tab name just sets and restores the wait cursor.
    ''' </summary>
    Private Sub loadPage(ByVal tabname As String)
        If lf = 0 Then Exit Sub
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If tabname = "TabPageWarehouseStatus" Then
            LoadLocations()
        ElseIf tabname = "TabPageHistory" Then
            loadHistory()
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Returns True after binding, or False after logging a failure. With no warehouse selected,
    ''' Exit Try jumps past the Return, so the function ends with the Boolean default False and the
    ''' grid is left untouched.
    ''' </summary>
    Private Function LoadLocations() As Boolean

        Try

            If cmbSearchIndex.SelectedIndex < 0 Then Exit Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim StockObj As rem_gen.IInventoryForm

            ' Activator.GetObject only builds a remoting proxy for the object at locationURI;
            ' nothing goes over the wire until loadLocations is invoked.
            StockObj = CType(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)
            dtStatus.Clear()
            ' The PlantID comes from the dtIndex row at the combo's index, so the combo items must
            ' stay in the same order as dtIndex rows. The cleared table is replaced by the one the
            ' service returns.
            dtStatus = StockObj.loadLocations(My.Settings.UserID, m_UserS, "", 1, 1, dtIndex.Rows(cmbSearchIndex.SelectedIndex).Item("PlantID"), 1)
            ' Hidden columns are left out of the bound grid's columns but stay in dtStatus, where
            ' btnSaveUsage_Click fills them before posting.
            dtStatus.Columns("UnitPrice").ColumnMapping = MappingType.Hidden
            dtStatus.Columns("ItemDiscount").ColumnMapping = MappingType.Hidden
            dtStatus.Columns("ContractNo").ColumnMapping = MappingType.Hidden
            dtStatus.Columns("ItemDiscount").ColumnMapping = MappingType.Hidden
            dtStatus.Columns("WorkOrderID").ColumnMapping = MappingType.Hidden
            dgvStatus.DataSource = dtStatus
            ' Flags any row whose stock is strictly below its reorder level. For example, Qty 3
            ' with ReOrderLevel 5 gets the re-stock error icon, while Qty 5 with level 5 does not.
            For i As Integer = 0 To dgvStatus.Rows.Count - 1
                If dgvStatus.Rows(i).Cells("Qty").Value < dgvStatus.Rows(i).Cells("ReOrderLevel").Value Then
                    dgvStatus.Rows(i).Cells("Qty").ErrorText = "Location must be re-stocked"
                End If
            Next i

            setStatusTextposition()

            Return True
        Catch ex As Exception

            Dim strMsg As String
            strMsg = Title + " , Error  - unable to load consignment warehouse status."
            WriteMsg(strMsg, ex.Message, True)
            Return False

        End Try


    End Function

    ''' <summary>
    ''' The dialog works on a copy of dtIndex, so its edits reach this page only through
    ''' loadPlantIndex after an OK result.
    ''' </summary>
    Private Sub btnNewWarehouse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim newPlant As New frmPlantSetUp

        newPlant.UserID = My.Settings.UserID
        newPlant.UserS = m_UserS
        newPlant.consWarehouse = True
        newPlant.Text = "Consignment Warehouse Management"
        newPlant.dtpltCache = dtIndex.Copy
        newPlant.cmbNewPlantType.SelectedIndex = 1

        Dim searchPosition As Integer
        searchPosition = Me.cmbSearchIndex.SelectedIndex

        newPlant.ShowDialog()

        If newPlant.DialogResult = Windows.Forms.DialogResult.OK Then
            loadPlantIndex()
            ' The old position is restored by number, not by PlantID, so it selects whichever
            ' warehouse now sits at that index of the reloaded list.
            Me.cmbSearchIndex.SelectedIndex = searchPosition
            indexBind()
            Dim selectedTab As TabItem = CType(TabControl1.SelectedItem, TabItem)
            loadPage(selectedTab.Name.ToString())

        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
        ' explicitly.
        newPlant.Dispose()


    End Sub

    ''' <summary>
    ''' Prefills the dialog with the warehouse's current customer when that value is above zero. On
    ''' OK, the chosen account is written to the plant record and then mirrored into dtIndex, so
    ''' later buttons see it without a reload.
    ''' </summary>
    Private Sub btnAssociateCustomer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Using associateAccountCust As New frmSelectCustGLAccountDialog
        Dim searchposition As Integer
        associateAccountCust.UserID = My.Settings.UserID
        associateAccountCust.UserS = m_UserS
        searchposition = Me.cmbSearchIndex.SelectedIndex

        If searchposition >= 0 Then
            If dtIndex.Rows(searchposition).Item("ConsignmentCustomer") > 0 Then
                associateAccountCust.cmbAccountID.Text = dtIndex.Rows(searchposition).Item("ConsignmentCustomer").ToString()
            End If
        End If

        associateAccountCust.ShowDialog()

        If associateAccountCust.DialogResult = Windows.Forms.DialogResult.OK Then
            ' Exit Sub inside the Using block still disposes the dialog.
            If associateAccountCust.cancel = True Then
                Exit Sub
            End If

            Try
                Dim AccountID As Integer
                Dim PlantObj As rem_gen.IPlant

                PlantObj = CType(Activator.GetObject(GetType(rem_gen.IPlant), locationURI), rem_gen.IPlant)
                AccountID = associateAccountCust.AccountID
                ' Everything except the PlantID, the AccountID and the user details is a fixed
                ' value here. With no warehouse selected, the Rows(-1) lookup throws inside the
                ' Try and ends in the logged error.
                PlantObj.PlantDetailsupdate(dtIndex.Rows(searchposition).Item("PlantID"), _
                                            "n.a.", 0, "", 0, "", "0.0", _
                                            Now, "0.0", Now, 1, AccountID, My.Settings.UserID, m_UserS)
                dtIndex.Rows(searchposition).Item("ConsignmentCustomer") = AccountID
                ' AcceptChanges marks the cached row unchanged, so the new customer is treated as
                ' the stored value and not as a pending edit.
                dtIndex.AcceptChanges()

                txtAccountID.Text = "Account ID:  " & AccountID.ToString
            Catch ex As Exception

                Dim strMsg As String
                strMsg = Title + " , Error  - unable to associate customer "
                WriteMsg(strMsg, ex.Message, True)

            End Try

        End If
        End Using

    End Sub
    ''' <summary>
    ''' Needs a selected warehouse with a non-zero ConsignmentCustomer. It opens the address dialog
    ''' for that account, and nothing on this page is refreshed after the dialog closes, whatever
    ''' its result.
    ''' </summary>
    Private Sub btnEditAddress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim searchposition As Integer
        searchposition = Me.cmbSearchIndex.SelectedIndex
        If searchposition < 0 Then Exit Sub
        If dtIndex.Rows(searchposition).Item("ConsignmentCustomer") = 0 Then
            System.Windows.Forms.MessageBox.Show("No customer has been associated with this warehouse", Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If


        Dim editCuSupAddress As New frmAdrDetailsDLG
        editCuSupAddress.UserID = My.Settings.UserID
        editCuSupAddress.UserS = m_UserS
        editCuSupAddress.AccountID = dtIndex.Rows(searchposition).Item("ConsignmentCustomer")
        editCuSupAddress.AccountName = ""
        editCuSupAddress.EntityType = 3
        editCuSupAddress.ShowDialog()

        If editCuSupAddress.DialogResult = Windows.Forms.DialogResult.OK Then

        End If
        editCuSupAddress.Dispose()

    End Sub

    ''' <summary>
    ''' Uses the same guard as the address button. It opens the contract dialog for the warehouse's
    ''' customer account, using the page's currency symbol, and reloads nothing afterwards.
    ''' </summary>
    Private Sub btnEditContracts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim searchposition As Integer
        searchposition = Me.cmbSearchIndex.SelectedIndex
        If searchposition < 0 Then Exit Sub
        If dtIndex.Rows(searchposition).Item("ConsignmentCustomer") = 0 Then
            System.Windows.Forms.MessageBox.Show("No customer has been associated with this warehouse", Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim editContract As New frmcuContractsDLG
        editContract.UserID = My.Settings.UserID
        editContract.AccountID = dtIndex.Rows(searchposition).Item("ConsignmentCustomer")
        editContract.Text = "Contracts for Customer Account:  " & dtIndex.Rows(searchposition).Item("ConsignmentCustomer").ToString()
        editContract.dgCurrentContracts.CaptionText = "Current Contracts"
        editContract.CurrencySymbol = My.Settings.CurrencySymbol
        editContract.ShowDialog()
        If editContract.DialogResult = Windows.Forms.DialogResult.OK Then

        End If
        editContract.Dispose()


    End Sub

    ''' <summary>
    ''' Hands the dialog a copy of dtIndex. The position is passed only when a warehouse is
    ''' selected; otherwise the dialog keeps its own default position.
    ''' </summary>
    Private Sub btnLocationsModify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


        Dim modifyLocations As New inv_locations_edit_dlg

        modifyLocations.UserS = m_UserS
        modifyLocations.dtpltCache = dtIndex.Copy

        If cmbSearchIndex.SelectedIndex >= 0 Then
            modifyLocations.position = cmbSearchIndex.SelectedIndex
        End If

        modifyLocations.cmbLocationType.SelectedIndex = 2

        modifyLocations.ShowDialog()

        If modifyLocations.DialogResult = Windows.Forms.DialogResult.OK Then
            'don't inforce any reindexing.
        End If


    End Sub
    ''' <summary>
    ''' Bounds are checked on the first selected row, but the move is made from CurrentCell's row.
    ''' With 10 rows, selected index 9 fails 9 &lt; 9, so the last row stays put.
    ''' </summary>
    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvStatus.SelectedRows.Count = 0 Then Exit Sub

        If dgvStatus.SelectedRows(0).Index < dgvStatus.Rows.Count - 1 Then
            dgvStatus.CurrentCell = dgvStatus.Rows(dgvStatus.CurrentCell.RowIndex + 1).Cells(0)
            setStatusTextposition()

        End If

    End Sub

    ''' <summary>
    ''' Mirror of btnNext_Click: row 0 cannot move up, and any other row moves to the row above the
    ''' current cell.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvStatus.SelectedRows.Count = 0 Then Exit Sub
        If dgvStatus.SelectedRows(0).Index > 0 Then
            dgvStatus.CurrentCell = dgvStatus.Rows(dgvStatus.CurrentCell.RowIndex - 1).Cells(0)
            setStatusTextposition()

        End If
    End Sub

    ''' <summary>
    ''' The box holds a 1-based row number that must pass WholeNumber.valid. For example, 5 scrolls
    ''' so that row index 4 is the first row shown and makes it current. Numbers larger than the row
    ''' count are ignored.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim gotoRow As Integer
        If Not WholeNumber.valid(txtCurrentRow.Text) = True Then
            Exit Sub
        End If

        gotoRow = CInt(txtCurrentRow.Text)
        If gotoRow > dgvStatus.Rows.Count Then Exit Sub
        dgvStatus.FirstDisplayedScrollingRowIndex = gotoRow - 1
        dgvStatus.CurrentCell = dgvStatus.Rows(gotoRow - 1).Cells(0)
        setStatusTextposition()

    End Sub

    ''' <summary>
    ''' Reports the first selected row as a 1-based position. Selected index 2 of 10 rows shows "Row
    ''' 3 of 10", and no selection gives -1, which shows as "Row 0 of 10".
    ''' </summary>
    Private Sub setStatusTextposition()
        Dim currentRow As Integer

        Try
            currentRow = -1
            If dgvStatus.SelectedRows.Count > 0 Then
                currentRow = dgvStatus.SelectedRows(0).Index
            End If
            lblRowPreview.Text = "Row " & (currentRow + 1).ToString & " of " & dgvStatus.Rows.Count.ToString
            txtCurrentRow.Text = (currentRow + 1).ToString

        Catch ex As Exception

            Dim strMsg As String
            strMsg = Title + " , Error  - unable to read stock status positions  "
            WriteMsg(strMsg, ex.Message, True)

        End Try
    End Sub

    Private Sub dgvStatus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvStatus.Click
        setStatusTextposition()

    End Sub

    ''' <summary>
    ''' Never sets e.Cancel, so every edit is accepted; the cell only receives an error marker.
    ''' Valid values are marked "not saved" because nothing is persisted until the update or save
    ''' buttons run.
    ''' </summary>
    Private Sub dgvStatus_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvStatus.CellValidating
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Dim i As Integer
        If dgvStatus.Columns(e.ColumnIndex).Name = "ReOrderQty" Then
            If Not Integer.TryParse(e.FormattedValue.ToString(), i) OrElse i < 0 Then
                dgvStatus.CurrentCell.ErrorText = "Qty must be a number"
            Else
                dgvStatus.CurrentCell.ErrorText = "not saved"
            End If
        ElseIf dgvStatus.Columns(e.ColumnIndex).Name = "ReOrderLevel" Then
            If Not Integer.TryParse(e.FormattedValue.ToString(), i) OrElse i < 0 Then
                dgvStatus.CurrentCell.ErrorText = "Qty must be a number"
            Else
                dgvStatus.CurrentCell.ErrorText = "not saved"
            End If
        ElseIf dgvStatus.Columns(e.ColumnIndex).Name = "Used" Then
            If Not Integer.TryParse(e.FormattedValue.ToString(), i) OrElse i < 0 Then
                dgvStatus.CurrentCell.ErrorText = "Qty must be a number"
                Exit Sub
            End If
            ' Used is compared with the row's Qty. For example, Qty 4 with Used 6 is flagged as
            ' exceeded, while Used 4 is accepted as unsaved usage.
            If e.FormattedValue > (dgvStatus.Rows.Item(e.RowIndex).Cells("Qty").Value) Then
                dgvStatus.CurrentCell.ErrorText = "Stock qty exceeded"
            Else
                dgvStatus.CurrentCell.ErrorText = "usage not saved"
            End If
        End If

    End Sub


    ''' <summary>
    ''' Works on the first selected row only. Both trigger values must pass WholeNumber.valid before
    ''' ItemNumber, Location, level and quantity are sent to the stores service.
    ''' </summary>
    Private Sub btnUpdateReOrderLevels_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvStatus.SelectedRows.Count = 0 Then Exit Sub

        If Not WholeNumber.valid(dgvStatus.SelectedRows(0).Cells("ReOrderLevel").Value) Then
            dgvStatus.SelectedRows(0).Cells("ReOrderLevel").ErrorText = "Reorder level must be a whole number e.g. 1,2,3 .."
            Exit Sub
        End If
        If Not WholeNumber.valid(dgvStatus.SelectedRows(0).Cells("ReOrderQty").Value) Then
            dgvStatus.SelectedRows(0).Cells("ReOrderQty").ErrorText = "Reorder qty must be a whole number e.g. 1,2,3 .."
            Exit Sub
        End If
        Try

            Dim StoreObj As rem_gen.IStores
            StoreObj = CType(Activator.GetObject(GetType(rem_gen.IStores), locationURI), rem_gen.IStores)
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            StoreObj.ReOrderUpdate(dgvStatus.SelectedRows(0).Cells("ItemNumber").Value, _
                                   dgvStatus.SelectedRows(0).Cells("Location").Value, _
                                   dgvStatus.SelectedRows(0).Cells("ReOrderLevel").Value, _
                                   dgvStatus.SelectedRows(0).Cells("ReOrderQty").Value, _
                                   My.Settings.UserID, m_UserS)
            ' On success, clearing both error texts removes the "not saved" markers left by
            ' CellValidating.
            dgvStatus.SelectedRows(0).Cells("ReOrderLevel").ErrorText = "-"
            dgvStatus.SelectedRows(0).Cells("ReOrderLevel").ErrorText = ""
            dgvStatus.SelectedRows(0).Cells("ReOrderQty").ErrorText = "-"
            dgvStatus.SelectedRows(0).Cells("ReOrderQty").ErrorText = ""

        Catch ex As Exception

            Dim strMsg As String
            strMsg = Title + " , Error  - unable to update item-location reorder triggers "
            WriteMsg(strMsg, ex.Message, True)

        End Try

    End Sub

    ''' <summary>
    ''' Reads the whole chosen file as one string and does nothing when no warehouses are loaded.
    ''' </summary>
    Private Sub mnuMnuItemQty_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim strMsg As String

        If dtIndex.Rows.Count = 0 Then Exit Sub
        'Retrieve input data 
        Dim sr As StreamReader
        Dim fDialog As New System.Windows.Forms.OpenFileDialog()
        fDialog.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
        fDialog.FilterIndex = 2
        If fDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Try

                sr = New StreamReader(fDialog.OpenFile())

                If sr Is Nothing Then

                    System.Windows.Forms.MessageBox.Show("No data loaded ", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    Exit Sub

                End If
                Dim strLine As String
                strLine = sr.ReadToEnd
                sr.Close()

                Dim strPattern As String = ""
                ' With Multiline, each line must hold exactly three comma-separated fields. For
                ' example, "A100,BIN1,5" matches, while "A100,BIN1" and lines with four fields are
                ' skipped without notice.
                strPattern = "^([^,]*),([^,]*),([^,]*)$"

                Dim col As MatchCollection
                col = Regex.Matches(strLine, strPattern, _
                                              RegexOptions.Multiline)
                If col.Count = 0 Then
                    System.Windows.Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    Exit Sub

                Else


                    Dim m As Match
                    Dim i, j As Integer

                    j = 0

                    Dim dtTemp As New DataTable
                    ' The clone has dtStatus's schema and no rows. LoadDataRow fills columns by
                    ' position, so the file's fields land in dtStatus's leading columns in order,
                    ' and a value that cannot convert to its column type throws into the logged
                    ' read error.
                    dtTemp = dtStatus.Clone
                    dtTemp.BeginLoadData()
                    For Each m In col

                        Dim row As Object() = { _
                                   m.Groups(1).Value, _
                                   m.Groups(2).Value, _
                                   m.Groups(3).Value, _
                                   m.Groups(4).Value}

                        dtTemp.LoadDataRow(row, False)

                    Next
                    dtTemp.EndLoadData()

                    For i = 0 To dtTemp.Rows.Count - 1
                        For j = 0 To dtStatus.Rows.Count - 1

                            If (dtTemp.AsEnumerable.ElementAtOrDefault(i).Item("ItemNumber") = dtStatus.Rows(j).Item("ItemNumber")) And _
                            (dtTemp.AsEnumerable.ElementAtOrDefault(i).Item("Location") = dtStatus.Rows(j).Item("Location")) Then

                            End If
                        Next
                    Next

                End If

            Catch ex As Exception

                strMsg = Title + "  Unable to read file. Check if used by another application   "
                WriteMsg(strMsg, ex.Message, True)

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Only stops this routed selection event from bubbling to ancestor handlers.
    ''' </summary>
    Private Sub cmbPrintAcrobat_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Same as the print selector: it only stops the routed event from bubbling.
    ''' </summary>
    Private Sub NumericPrintCopies_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Posts the usage in dtStatus as a consignment issue after the user confirms. It then produces
    ''' the chosen print or PDF output.
    ''' </summary>
    Private Sub btnSaveUsage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtStatus.Rows.Count = 0 Then Exit Sub
        Dim res As String
        res = CStr(System.Windows.Forms.MessageBox.Show("Save Preview Lines ? ", "Issue Consignment Stock", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question))

        Dim i, j, k, l, m, n As Integer

        If res = vbOK Then
            'save the data to pms 

            If dtIndex.Rows(cmbSearchIndex.SelectedIndex).Item("ConsignmentCustomer") = 0 Then
                System.Windows.Forms.MessageBox.Show("A valid customer must be associated with this warehouse", "Issue Consignment Stock", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Exit Sub

            End If

            ' First pass over all rows: j counts rows whose Used exceeds Qty and flags them on the
            ' DataRow, which the bound grid shows; k sums all usage. For example, Used 2/Qty 5 and
            ' Used 0/Qty 3 give k = 2 and j = 0, so the save goes on.
            For i = 0 To dtStatus.Rows.Count - 1

                If dtStatus.Rows(i).Item("Used") > dtStatus.Rows(i).Item("Qty") Then

                    dtStatus.Rows(i).SetColumnError("Used", "Stock qty exceeded")
                    j = j + 1
                End If
                k = k + dtStatus.Rows(i).Item("Used")
            Next i
            If k = 0 Then
                System.Windows.Forms.MessageBox.Show("No stock usage entries have been made", "Issue Consignment Stock", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Exit Sub
            End If
            If j > 0 Then
                System.Windows.Forms.MessageBox.Show("Stock Qty exceeded", "Issue Consignment Stock", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                txtCaptionText.Text = "Stock Qty exceeded"
                Exit Sub
            End If

            ' The PDF folder is checked before anything is posted, so a missing folder never
            ' leaves a posted issue without its document.
            If My.Computer.FileSystem.DirectoryExists(filePath) = False Then
                System.Windows.Forms.MessageBox.Show("The file path where PDF documents are saved must be specified.", "Issue Consignment Stock", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                Exit Sub
            End If

            Dim strMsg As String
            If txtReference.Text = "" Then

            End If
            'save data
            'load account address like details 

            If addressData() = False Then
                Exit Sub
            End If

            ' Both loaders run before any remote call; a False from either stops the save with
            ' nothing sent.
            If loadContracts(dtIndex.Rows(cmbSearchIndex.SelectedIndex).Item("ConsignmentCustomer")) = False Then
                Exit Sub
            End If
            Dim SQLString As String
            ' After a successful post the caption holds "Transactions_saved". Pressing again then
            ' skips posting and only repeats the print or PDF step, so the same usage is not
            ' issued twice.
            If txtCaptionText.Text <> "Transactions_saved" Then
                SQLString = "Consignment"
                Try

                    Dim orderObj As rem_gen.IorderEntry

                    orderObj = CType(Activator.GetObject(GetType(rem_gen.IorderEntry), locationURI), rem_gen.IorderEntry)
                    Try
                        ' The new order number is stored in SalesOrderID and used to build every
                        ' line's WorkOrderID; if this call fails, nothing is posted.
                        SalesOrderID = orderObj.oeWorkOrderget(My.Settings.AccountID, My.Settings.UserID, m_UserS)
                    Catch ex As Exception

                        strMsg = Title + " , Error  - unable to create new sales ref "
                        WriteMsg(strMsg, ex.Message, True)
                        Exit Sub
                    End Try

                    ' Second pass, over rows with usage only: m counts them. Each row gets a
                    ' WorkOrderID built from the order number and its 1-based row number, so order
                    ' 1234 at row index 2 becomes "1234C3". The first dtContracts row with the
                    ' same ItemNumber supplies UnitPrice and ContractNo, and l counts those
                    ' matches.
                    For i = 0 To dtStatus.Rows.Count - 1


                        If dtStatus.Rows(i).Item("Used") > 0 Then
                            m = m + 1

                            dtStatus.Rows(i).Item("WorkOrderID") = SalesOrderID.ToString & "C" & (i + 1).ToString
                            dtStatus.Rows(i).Item("ItemDiscount") = 0.0 ' so that contract price can be takenf from sales price util file.

                            'retrieve the contract price and administration info
                            For n = 0 To dtContracts.Rows.Count - 1
                                If dtStatus.Rows(i).Item("ItemNumber") = dtContracts.Rows(n).Item("ItemNumber") Then
                                    l = l + 1
                                    dtStatus.Rows(i).Item("UnitPrice") = dtContracts.Rows(n).Item("UnitPrice")
                                    dtStatus.Rows(i).Item("ContractNo") = dtContracts.Rows(n).Item("ContractNo")
                                    Exit For

                                End If
                            Next n

                        End If
                    Next i
                    ' m above l means at least one used item found no contract row. If the user
                    ' continues, that row keeps whatever UnitPrice and ContractNo dtStatus already
                    ' held.
                    If m > l Then
                        res = CStr(System.Windows.Forms.MessageBox.Show("Not every item has a contract price", "Issue Consignment Stock", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question))
                        If res = vbCancel Then
                            Exit Sub
                        End If

                    End If
                    ' Commits the pricing edits, so every row is sent in the Unchanged state with
                    ' its current values.
                    dtStatus.AcceptChanges()

                    ' The whole table goes to the service, including rows with zero usage,
                    ' together with the reference text, the warehouse's customer and the AddressID
                    ' of the dtCadr row at cmbAddressType's index.
                    orderObj.consIssue(dtStatus, txtReference.Text, "Consignment", dtIndex.Rows(cmbSearchIndex.SelectedIndex).Item("ConsignmentCustomer"), _
                                       -99, 8, 6, dtCadr.Rows(cmbAddressType.SelectedIndex).Item("AddressID"), _
                                       My.Settings.UserID, m_UserS)

                    txtCaptionText.Text = "Transactions_saved"

                    'add sales orders issues and pass back the orderIDs
                Catch ex As Exception

                    strMsg = Title + " , Error  - unable to issue consignment stock  "
                    WriteMsg(strMsg, ex.Message, True)

                    Exit Sub
                End Try
            End If
            ' Index 0 prints, 1 saves a PDF, and 2 does both. For option 2, the print result is
            ' ignored, so the PDF is still attempted after a failed print.
            If cmbPrintAcrobat.SelectedIndex = 0 Then
                If printSN() = False Then
                    Exit Sub
                End If
            ElseIf cmbPrintAcrobat.SelectedIndex = 1 Then
                If SaveAsPDF() = False Then
                    Exit Sub
                End If
            ElseIf cmbPrintAcrobat.SelectedIndex = 2 Then
                printSN()
                If SaveAsPDF() = False Then
                    Exit Sub
                End If
            End If


        End If


    End Sub


End Class
