' Item entry, account maintenance and tab loading for the sales order entry page, working on
' shared page state such as the account index table dtIndex, the address table dtLocations, the
' price table dtItemPricing and the order lines table dtLines. Adding an item goes through
' verifyandLoad or one of the search dialogs, then ContractTest, which fetches or reuses contract
' prices, then loadNewItem, which builds a preview line at the top of dtLines. The caches
' itemPriceCache and addressIDCache let repeated calls skip server round trips until a dialog or
' an account change resets them. Handlers that test lf do nothing while it is 0.
Imports System.Data.SqlClient
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Forms
Imports SharedFunctions

Partial Public Class soe_entry_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Opens the attributes dialog for the account selected in cmbAccountIDs, whose index is also
    ''' the dtIndex row. The dialog gets copies of the attribute and details data sets, so its edits
    ''' do not reach the page's own sets. On OK with a new account ID, the page searches for that
    ''' account and clears the current lines. Otherwise the dialog values are written back into the
    ''' dtIndex row.
    ''' </summary>
    Private Sub btnCustomerAttributes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim row As Integer = cmbAccountIDs.SelectedIndex
        If row < 0 Then Exit Sub

        Dim d As New cu_admin_attribute_dlg_win
        d.UserS = m_UserS
        d.AccountID = dtIndex.Rows(row)("AccountID")
        d.AccountName = dtIndex.Rows(row)("AccountName")
        d.strTypeID = detailsSectionLoad("type", dtIndex.Rows(row)("CustomerTypeID"))
        d.strRegionID = detailsSectionLoad("region", dtIndex.Rows(row)("RegionID"))
        d.Title = "Customer Attributes: " + dtIndex.Rows(row)("AccountName") + "  AccountID: " + dtIndex.Rows(row)("AccountID").ToString()
        d.intShipMethodID = dtIndex.Rows(row)("ShipMethodID")
        d.strStatusID = detailsSectionLoad("status", dtIndex.Rows(row)("CustomerStatusID"))
        d.txtTaxNo.Text = dtIndex.Rows(row)("CustVatNo")
        d.intTaxCodeID = dtIndex.Rows(row)("TaxCodeID")
        d.txtDiscount.Text = dtIndex.Rows(row)("Discount")
        ' Credit limit is shown with the "##.00" pattern, so 1500 becomes "1500.00" and 0.5
        ' becomes ".50".
        d.txtCreditLimit.Text = Format(dtIndex.Rows(row)("CreditLimit"), "##.00")
        d.dsoeAttributesCache = dsoeAttributesCache.Copy
        d.dsDetails = dsCustDetails.Copy()
        d.ShowDialog()
        If d.DialogResult = True Then
            ' A positive AccountIDNew means the dialog produced a different account, so the page
            ' switches to it instead of updating the old row.
            If d.AccountIDNew > 0 Then
                chkSearchBy.IsChecked = False
                findIndex(d.AccountIDNew.ToString)
                clearData()
                Exit Sub
            End If
            dtIndex.Rows(row)("CustomerTypeID") = d.cmbType.SelectedValue
            dtIndex.Rows(row)("RegionID") = d.cmbRegion.SelectedValue
            dtIndex.Rows(row)("ShipMethodID") = d.cmbDefaultShipMethod.SelectedValue
            dtIndex.Rows(row)("CustomerStatusID") = d.cmbStatus.SelectedValue
            dtIndex.Rows(row)("CustVatNo") = d.txtTaxNo.Text
            dtIndex.Rows(row)("Discount") = d.txtDiscount.Text
            dtIndex.Rows(row)("CreditLimit") = d.txtCreditLimit.Text
            dtIndex.Rows(row)("TaxCodeID") = d.intTaxCodeID
            ' AcceptChanges marks the edited row as unchanged, so these local edits do not show up
            ' as pending changes in dtIndex.
            dtIndex.AcceptChanges()
            indexBinding()
        End If
    End Sub

    ''' <summary>
    ''' Resets the item state for a new account. Emptying itemPriceCache makes the next ContractTest
    ''' fetch prices from the server even for the same item number.
    ''' </summary>
    Private Sub clearData()
        itemPriceCache = ""
        dtItemPricing.Clear()
        dtLines.Clear()
        setLineEditTextPositions()
    End Sub
    ''' <summary>
    ''' Opens the contracts dialog for the selected account. After OK, contract prices may have
    ''' changed, so the price cache is emptied and the next item lookup requeries prices.
    ''' </summary>
    Private Sub btnEditContracts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim row As Integer = cmbAccountIDs.SelectedIndex
        If row < 0 Then Exit Sub

        Dim d As New frmcuContractsDLG
        d.UserID = My.Settings.UserID
        d.UserS = m_UserS
        d.AccountID = dtIndex.Rows(row)("AccountID")
        d.Text = "Customer Contracts: " + dtIndex.Rows(row)("AccountName")
        d.dgCurrentContracts.CaptionText = "Current Contracts"
        d.CurrencySymbol = dtIndex.Rows(row)("CurrencySymbol")

        d.ShowDialog()
        If d.DialogResult = Windows.Forms.DialogResult.OK Then
            itemPriceCache = ""
        End If
        d.Dispose()
    End Sub
    ''' <summary>
    ''' Opens the address editor with the current address type position and a copy of dtLocations.
    ''' After OK, addressIDCache is set to 0, so locations() cannot match the account ID and reloads
    ''' addresses from the server.
    ''' </summary>
    Private Sub btnModifyAddresses_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtIndex.Rows.Count = 0 Then Exit Sub
        Dim row As Integer = cmbAccountIDs.SelectedIndex
        If row < 0 Then Exit Sub

        Using d As New frmAdrDetailsDLG
        d.UserID = My.Settings.UserID
        d.UserS = m_UserS
        d.AccountID = dtIndex.Rows(row)("AccountID")
        If cmbAddressType.SelectedIndex >= 0 Then d.Pos = cmbAddressType.SelectedIndex
        d.AccountName = dtIndex.Rows(row)("AccountName")
        d.EntityType = 3  '3 = accounts
        If dtLocations.Rows.Count > 0 Then d.dtAddresses = dtLocations.Copy

        d.ShowDialog()
        If d.DialogResult = Windows.Forms.DialogResult.OK Then
            If dtIndex.Rows.Count = 0 Then Exit Sub
            addressIDCache = 0
            locations()
        End If
        End Using
    End Sub
    ''' <summary>
    ''' Switching tabs loads that tab's data through loadPage, keyed by the tab's Name.
    ''' </summary>
    Private Sub TabControl1_SelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If lf = 0 Then Exit Sub

        Dim selectedTab As TabItem = TabControl1.SelectedItem
        loadPage(selectedTab.Name.ToString)
    End Sub
    ''' <summary>
    ''' The PDF labels are hidden first and shown again only for the current orders tab. The index
    ''' is rebound before the tab-specific load, and addresses are refreshed afterwards for every
    ''' tab, including TabPageOrderPreview, which has no load of its own.
    ''' </summary>
    Private Sub loadPage(ByVal tabname As String)
        If lf = 0 Then Exit Sub

        lblPDFfilename.Visibility = Windows.Visibility.Collapsed
        lblpdfFilepath.Visibility = Windows.Visibility.Collapsed
        indexBinding()

        Select Case tabname
            Case "TabPageOrderPreview"
            Case "TabPageQuote"
                quotationsIndex()
                IndexCaption()
                loadQuotationItems()
            Case "TabPageCurrentOrders"
                lblPDFfilename.Visibility = Windows.Visibility.Visible
                lblpdfFilepath.Visibility = Windows.Visibility.Visible
                loadAckLines()
            Case "TabPageOrderHistory"
                loadMonthlySales()
            Case "TabPageContactLog"
                loadMonthlyContact()
        End Select
        locations()
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Fills cmbAddressType with the selected account's addresses and preselects the "Receiving"
    ''' address when there is one, otherwise the first address.
    ''' </summary>
    Private Sub locations()
        Try

            'used in preview tab (orders) and quotes table
            Dim row As Integer = cmbAccountIDs.SelectedIndex
            If row < 0 Then Exit Sub
            ' Addresses reload only when the account changes or the cache is reset. The cache is set after a successful
            ' load, so a failed load is tried again next time.
            If addressIDCache = dtIndex.Rows(row)("AccountID") Then Exit Sub

            addressesDB(dtIndex.Rows(row)("AccountID"))        'load to dtLocations
            cmbAddressType.SelectedValuePath = "AddressID"
            cmbAddressType.DisplayMemberPath = "AddressType"
            cmbAddressType.ItemsSource = dtLocations.DefaultView
            ' The combo is bound to DefaultView in table row order, so the match found through the
            ' sorted view must be mapped back to its table row index. For example, if "Receiving"
            ' is table row 2 but sorts first, Find returns 0 and IndexOf gives 2, the combo index
            ' to select.
            Dim dv As New DataView(dtLocations)
            dv.Sort = "AddressType"

            Dim rcvIdx As Integer = dv.Find("Receiving")
            cmbAddressType.SelectedIndex = If(rcvIdx < 0, -1, dtLocations.Rows.IndexOf(dv(rcvIdx).Row))
            ' With no Receiving address and at least one address, the first listed address is
            ' selected. With no addresses, the index stays -1.
            If cmbAddressType.SelectedIndex < 0 And cmbAddressType.Items.Count > 0 Then cmbAddressType.SelectedIndex = 0

            addressIDCache = dtIndex.Rows(row)("AccountID")

        Catch ex As Exception
            Dim msg As String = Title + " , Error  - unable to load Addresses "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Marking the routed event handled stops it from bubbling to selection handlers on parent
    ''' elements.
    ''' </summary>
    Private Sub cmbAddressType_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        e.Handled = True
    End Sub
    ''' <summary>
    ''' dtLocations is replaced by a copy of the server result, so bindings to the old table object
    ''' must be set again, as locations() does right after calling this.
    ''' </summary>
    Private Sub addressesDB(ByVal id As Integer)  ' load to dtLocations table
        dtLocations.Clear()
        Dim addresses As New Addresses
        dtLocations = addresses.loadAddress(id, 3, My.Settings.UserID, m_UserS).Copy
    End Sub
    ''' <summary>
    ''' Loads the selected account's prices for ItemNo into dtItemPricing and shows them in
    ''' dgPriceDetails. It returns True when prices were shown, when none exist, or when the item is
    ''' already cached. It returns False only when no account is selected or the remote call fails,
    ''' and callers then stop loading the item.
    ''' </summary>
    Private Function ContractTest(ByVal ItemNo As String) As Boolean
        Try

            '*** 3. Select and Confirm Contract Pricing
            If itemPriceCache = ItemNo Then Return True
            ' The remote object is a proxy at locationURI, obtained fresh on each call through
            ' Activator.GetObject.
            Dim io As rem_gen.IorderEntry = CType(System.Activator.GetObject(GetType(rem_gen.IorderEntry), locationURI), rem_gen.IorderEntry)
            Dim row As Integer = cmbAccountIDs.SelectedIndex
            If row < 0 Then Return False
            dtItemPricing = (io.oeContractTest(dtIndex.Rows(row)("AccountID"), ItemNo, My.Settings.UserID, m_UserS)).Copy()
            ' The cache is set before the grid is filled, so a repeat call for the same item
            ' returns at once even if the price table was empty.
            itemPriceCache = ItemNo

            If dtItemPricing.Rows.Count = 0 Then
                dgPriceDetails.DataSource = Nothing
                dgPriceDetails.CaptionText = "ItemNo: " + ItemNo + " - No Sale Prices "
                dgPriceDetails.CaptionForeColor = System.Drawing.Color.DarkRed
                Return True
            End If
            dgPriceDetails.CaptionForeColor = System.Drawing.Color.DarkBlue
            dgPriceDetails.DataSource = dtItemPricing
            ' The caption shows the item, the account's currency symbol and the number of price
            ' rows, such as "ItemNo: X  Prices: ( £ ) 3".
            dgPriceDetails.CaptionText = "ItemNo: " + ItemNo + "  Prices: ( " + dtIndex.Rows(row)("CurrencySymbol") + " ) " + dtItemPricing.Rows.Count.ToString

            Return True
        Catch ex As Exception
            Dim msg As String = Title + " , Error  - unable to get price details "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the item typed into cmbNewItem, and does nothing when the box is empty.
    ''' </summary>
    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If cmbNewItem.Text = "" Then Exit Sub
        verifyandLoad(cmbNewItem.Text, False)
    End Sub

    ''' <summary>
    ''' Opens the inventory search dialog. A chosen item is checked for prices and then loaded
    ''' through verifyandLoad, which verifies the number again on the server. The Finally block
    ''' disposes the dialog and restores the cursor even on early exits.
    ''' </summary>
    Private Sub btnViewAdditionalSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim d As New frmInvSearch1
        Try
        d.UserID = My.Settings.UserID
        d.UserS = m_UserS

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        d.ShowDialog()
        If d.DialogResult = Windows.Forms.DialogResult.OK Then
            If d.Cancel Then Exit Sub
            If Not ContractTest(d.findItem) Then Exit Sub
            verifyandLoad(d.findItem, False)
        End If

        cmbNewItem.Focus()
        Finally
            d.Dispose()
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Opens the item selection dialog seeded with the current text. On OK, it loads the chosen
    ''' item directly from the dialog's fields after the price check, without a server verification.
    ''' </summary>
    Private Sub btnAddNewItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        Dim d As New frmSelectItemIndexOEDialog
        Try
        d.UserID = My.Settings.UserID
        d.UserS = m_UserS

        d.cmbItemNo.Text = cmbNewItem.Text
        d.ShowDialog()

        If d.DialogResult = Windows.Forms.DialogResult.OK Then
            If d.cancel Then Exit Sub
            If Not ContractTest(d.ItemNo) Then Exit Sub

            loadNewItem(d.ItemNo, d.ItemDesc, d.Unit, d.UnitDesc, d.CheckBoxDiscontinued.Checked, d.TaxCodeID, d.NonStock)
        End If

        cmbNewItem.Focus()
        Finally
            d.Dispose()
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Validates edited preview cells by column name. A rejected value sets e.Cancel, so the user
    ''' cannot leave the cell. Accepted quantity, discount and price edits recompute the order
    ''' total.
    ''' </summary>
    Private Sub dgvPreview_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvPreview.CellValidating
        dgvPreview.Rows(e.RowIndex).ErrorText = ""
        If dgvPreview.Columns(e.ColumnIndex).Name = "OrderQty" Then
            Dim qty As Integer
            ' Rejects text that is not an integer and negative numbers. For example, "abc" and
            ' "-3" cancel the edit, while "0" passes.
            If Not Integer.TryParse(e.FormattedValue.ToString, qty) OrElse qty < 0 Then
                dgvPreview.CurrentCell.ErrorText = "Qty must be a number"
                e.Cancel = True
            Else
                dgvPreview.CurrentCell.ErrorText = "--"
                dgvPreview.CurrentCell.ErrorText = ""
                findTotalValue()
                Dim qtyavailable As Integer = getstock(dgvPreview.Rows(e.RowIndex).Cells("ItemNumber").Value)
                ' A shortage does not reject the quantity. With 3 in free stock and 5 ordered, the
                ' edit is kept and the cell shows a backorder warning.
                If qtyavailable < qty Then
                    dgvPreview.Rows(e.RowIndex).Cells("OrderQty").ErrorText = "Insufficient free stock: " + qtyavailable.ToString + " - backorder required"
                End If
            End If
        ElseIf dgvPreview.Columns(e.ColumnIndex).Name = "ItemDiscount" Then
            If Not verifyDecimalPercentage.valid(e.FormattedValue.ToString) Then
                dgvPreview.CurrentCell.ErrorText = "Discount must be in a  ##.00 format"
                e.Cancel = True
            Else
                dgvPreview.CurrentCell.ErrorText = "--"
                dgvPreview.CurrentCell.ErrorText = ""
                findTotalValue()
            End If
        ElseIf dgvPreview.Columns(e.ColumnIndex).Name = "UnitPrice" Then
            If Not IsNumeric(e.FormattedValue.ToString) Then
                dgvPreview.CurrentCell.ErrorText = "Price must be in a  ##.00 format"
                e.Cancel = True
            Else
                dgvPreview.CurrentCell.ErrorText = "--"
                dgvPreview.CurrentCell.ErrorText = ""
                findTotalValue()
            End If
        ElseIf dgvPreview.Columns(e.ColumnIndex).Name = "OrderType" Then
            ' OrderType must match an entry in the attributes cache. The matching OrderTypeID is
            ' copied into the row's hidden ID cell. An unmatched value shows "Invalid value" but
            ' does not cancel the edit.
            For index As Integer = 0 To dsoeAttributesCache.Tables(0).Rows.Count - 1
                If e.FormattedValue.ToString = dsoeAttributesCache.Tables(0).Rows(index)("OrderType") Then
                    dgvPreview.CurrentRow.Cells("OrderTypeID").Value = dsoeAttributesCache.Tables(0).Rows(index)("OrderTypeID")
                    dgvPreview.CurrentCell.ErrorText = "--"
                    dgvPreview.CurrentCell.ErrorText = ""
                    Exit Sub
                End If
            Next
            dgvPreview.CurrentCell.ErrorText = "Invalid value"
        End If
    End Sub

    Private Sub cmbLineOrderType_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Picking an entry from the recent items list loads that item right away.
    ''' </summary>
    Private Sub cmbNewItem_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        If e.AddedItems.Count > 0 Then verifyandLoad(e.AddedItems.Item(0).ToString, False)
        e.Handled = True
    End Sub

    Private Sub cmbNewItem_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)

        ' Return loads the typed item, and so does Escape. The event is marked handled only when a
        ' load was attempted.
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Return Then
            If cmbNewItem.Text = "" Then Exit Sub
            verifyandLoad(cmbNewItem.Text, False)
            cmbNewItem.Focus()
            e.Handled = True
        End If

    End Sub
    ''' <summary>
    ''' Loads an item by number. On an exact server match, it is loaded after the price check. With
    ''' no match, findItem lets the user pick from a search result and the pick is verified again.
    ''' An item is loaded only when verification returns exactly one row.
    ''' </summary>
    Private Sub verifyandLoad(ByVal ItemNo As String, ByVal fromIndex As Boolean)
        Try
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

            Dim io As rem_gen.IitemIndex = CType(System.Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI), rem_gen.IitemIndex)

            Dim dt As New DataTable
            dt = io.verifyItemNumber(ItemNo, My.Settings.UserID, m_UserS).Copy

            If dt.Rows.Count = 0 Then
                ' lf is held at 0 while the text is replaced, so handlers here that check lf exit
                ' early. It is set back to 1 afterwards.
                lf = 0
                cmbNewItem.Text = findItem(ItemNo)
                lf = 1
                If cmbNewItem.Text = "" Then Exit Sub

                dt = io.verifyItemNumber(cmbNewItem.Text, My.Settings.UserID, m_UserS).Copy
            End If

            If dt.Rows.Count = 1 Then

                If Not ContractTest(dt.Rows(0)("ItemNumber")) Then Exit Sub

                loadNewItem(dt.Rows(0)("ItemNumber"), dt.Rows(0)("ItemDesc"), dt.Rows(0)("Units"), dt.Rows(0)("UnitDesc"), dt.Rows(0)("Discontinued"), dt.Rows(0)("ItemTaxCodeID"), dt.Rows(0)("NonStock"))
            End If

        Catch ex As Exception
            Dim msg As String = Title + " , Error  - unable to verify item "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        Finally
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        End Try
        cmbNewItem.Focus()
    End Sub

    ''' <summary>
    ''' Searches the item index for findString and lets the user choose a result in frmFindItem. It
    ''' returns the first column of the chosen row. It returns "" when nothing matches, the dialog
    ''' is not confirmed, no row is current, or the search fails.
    ''' </summary>
    Public Function findItem(ByVal findString As String) As String
        Try
            Dim io As rem_gen.IitemIndex = CType(System.Activator.GetObject(GetType(rem_gen.IitemIndex), locationURI), rem_gen.IitemIndex)
            Dim dt As New DataTable
            dt = io.loadItemIndex(My.Settings.UserID, m_UserS, findString, "", "", 0, 1, 0, 1).Copy
            If dt.Rows.Count > 0 Then
                Using d As New frmFindItem
                d.DataGrid1.DataSource = dt
                ' Exit Try leaves the Using block, which disposes the dialog, and falls through to
                ' the final Return "".
                If d.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Try
                Dim currentRow As Integer = d.DataGrid1.CurrentRowIndex
                If currentRow < 0 Then Return ""
                Return d.DataGrid1.Item(currentRow, 0)
                End Using
            Else
                MessageBox.Show("Item not found.", "Inventory Search", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return ""
            End If
        Catch ex As Exception
            Dim msg As String = Title + " , Error  - unable to find item "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Return ""
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Clicking a price row applies it to the selected preview line: its contract number and unit
    ''' price. When the line's quantity is under the price's minimum quantity, the quantity is
    ''' raised. For example, a qty of 2 with MinQty 10 becomes 10, and the note "Old qty is 2" is
    ''' added.
    ''' </summary>
    Private Sub dgPriceDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgPriceDetails.Click
        Dim selectedRow As Integer = -1
        If dgvPreview.SelectedRows.Count > 0 Then selectedRow = dgvPreview.SelectedRows(0).Index
        If selectedRow < 0 Then Exit Sub

        Dim row As Integer = dgPriceDetails.CurrentRowIndex
        If row < 0 Then Exit Sub

        dgvPreview.SelectedRows(0).Cells("ContractNo").Value = dtItemPricing.Rows(row)("ContractNo")

        If dgvPreview.SelectedRows(0).Cells("OrderQty").Value < dtItemPricing.Rows(row)("MinQty") Then
            Dim oldqty As Integer = dgvPreview.SelectedRows(0).Cells("OrderQty").Value
            dgvPreview.SelectedRows(0).Cells("OrderQty").Value = dtItemPricing.Rows(row)("MinQty")
            dgvPreview.SelectedRows(0).Cells("OrderQty").ErrorText = "Qty break increase. Old qty is " + oldqty.ToString
        End If
        dgvPreview.SelectedRows(0).Cells("UnitPrice").ErrorText = "-"
        dgvPreview.SelectedRows(0).Cells("UnitPrice").ErrorText = ""
        dgvPreview.SelectedRows(0).Cells("UnitPrice").Value = dtItemPricing.Rows(row)("UnitPrice")
        setLineEditTextPositions()
        findTotalValue()
        ' The grid's current row is set back to the clicked row after the line edits.
        dgPriceDetails.CurrentRowIndex = row
    End Sub
    ''' <summary>
    ''' Builds a new order line for the item and inserts it at the top of dtLines. The line cannot
    ''' be built without a customer address; in that case the confirm button is disabled and nothing
    ''' is added. The line takes its discount from the account, price fields from the row chosen by
    ''' contractIndex, and an order type picked from the attributes cache.
    ''' </summary>
    Private Sub loadNewItem(ByVal ItemNo As String, ByVal NewItemDesc As String, ByVal Unit As Integer, ByVal UnitDesc As String, _
                            ByVal discontinued As Boolean, ByVal taxcodeid As Integer, ByVal NonStock As Boolean)

        If dtLocations.Rows.Count = 0 Then
            MessageBox.Show("An item cannot be loaded without a customer address", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            btnConfirmWorkOrder.IsEnabled = False
            Exit Sub
        End If
        btnConfirmWorkOrder.IsEnabled = True

        Try
            cE = 1

            Dim dv As New DataView(dsoeAttributesCache.Tables(0))
            dv.Sort = "OrderType"
            ' The order type defaults to "SalesOrder", or to the first entry when that type is
            ' absent. A Contract price type later switches it to "Contract", and a non-stock item
            ' overrides both with "Service".
            cmbLineOrderType.SelectedIndex = orderTypeRow(dv, "SalesOrder")
            If cmbLineOrderType.SelectedIndex < 0 Then cmbLineOrderType.SelectedIndex = 0

            cE = 0

            Dim makeline As DataRow = dtLines.NewRow
            cE = 1

            ' The account discount is rounded to 2 places with Decimal.Round, which rounds halves
            ' to even, so 2.345 becomes 2.34.
            makeline.Item("ItemDiscount") = Decimal.Round(CDec(dtIndex.Rows(cmbAccountIDs.SelectedIndex)("Discount")), 2)

            makeline.Item("ItemNumber") = ItemNo
            makeline.Item("Description") = NewItemDesc
            Dim row As Integer = contractIndex()
            If row >= 0 Then
                dgPriceDetails.CurrentRowIndex = row
                makeline.Item("ContractNo") = dtItemPricing.Rows(row)("ContractNo")
                makeline.Item("OrderQty") = dtItemPricing.Rows(row)("MinQty")
                makeline.Item("UnitPrice") = Format(dtItemPricing.Rows(row)("UnitPrice"), "##.00")
                makeline.Item("PriceType") = dtItemPricing.Rows(row)("PriceType")
                makeline.Item("LeadTime") = dtItemPricing.Rows(row)("LeadTime")

                If dtItemPricing.Rows(row)("PriceType") = "Contract" Then
                    Dim dvc As New DataView(dsoeAttributesCache.Tables(0))
                    dvc.Sort = "OrderType"
                    cmbLineOrderType.SelectedIndex = orderTypeRow(dvc, "Contract")
                End If
            Else
                makeline.Item("ContractNo") = ""
                makeline.Item("OrderQty") = 1
                makeline.Item("UnitPrice") = Format(0, "##.00")
                makeline.Item("PriceType") = "n.a."
                makeline.Item("LeadTime") = 1
            End If

            If NonStock = True Then
                Dim dvsv As New DataView(dsoeAttributesCache.Tables(0))
                dvsv.Sort = "OrderType"
                cmbLineOrderType.SelectedIndex = orderTypeRow(dvsv, "Service")
            End If

            Dim qtyavailable As Integer = getstock(ItemNo)
            ' The stock check uses the line's starting quantity, which is the contract minimum
            ' when a price row was used, and marks a shortage as a column error without blocking
            ' the line.
            If qtyavailable < makeline.Item("OrderQty") Then
                makeline.SetColumnError("OrderQty", "Insufficient stock: " + qtyavailable.ToString + " - balance to be backordered")
            End If
            ' The order type text is read from the cache row at the combo's index, which relies on
            ' the combo listing that table in row order.
            makeline.Item("OrderType") = dsoeAttributesCache.Tables(0).Rows(cmbLineOrderType.SelectedIndex)("OrderType")
            makeline.Item("OrderTypeID") = cmbLineOrderType.SelectedValue
            makeline.Item("UnitQty") = Unit
            makeline.Item("UnitDescription") = UnitDesc
            makeline.Item("WorkOrder") = "Preview"
            makeline.Item("Notes") = ""
            makeline.Item("TaxCodeID") = taxcodeid
            ' The line goes first in the table, and the grid's current cell moves to it, so later
            ' price clicks and edits apply to the new line.
            dtLines.Rows.InsertAt(makeline, 0)
            If discontinued = True Then
                dtLines.Rows(0).SetColumnError("ItemNumber", "Discontinued")
            End If
            dgvPreview.CurrentCell = dgvPreview.Rows(0).Cells(0)


            setLineEditTextPositions()
            findTotalValue()
            ' The item moves to the top of the recent items list, and any older copy is removed so
            ' each number appears once.
            If ItemNo > "" Then
                If cmbNewItem.Items.Contains(ItemNo) Then
                    cmbNewItem.Items.Remove(ItemNo)
                End If
                cmbNewItem.Items.Insert(0, ItemNo)
            End If
            cE = 0
        Catch ex As Exception
            Dim msg As String = Title + " , Error  - unable to load Item Preview data "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try

    End Sub
    ''' <summary>
    ''' Picks the price row for a new line: the first row with a non-empty contract number, else row
    ''' 0, or -1 when there are no price rows. For example, with contract numbers "" and "C12", the
    ''' result is 1.
    ''' </summary>
    Private Function contractIndex() As Integer
        If dtItemPricing.Rows.Count = 0 Then Return -1
        For index As Integer = 0 To dtItemPricing.Rows.Count - 1
            If dtItemPricing.Rows(index)("ContractNo") > "" Then Return index
        Next
        Return 0
    End Function
    ''' <summary>
    ''' The row of the named order type in dsoeAttributesCache.Tables(0), found through dv (sorted on
    ''' OrderType). cmbLineOrderType lists that table in row order, so the row is its index; -1 when
    ''' there is no such order type.
    ''' </summary>
    Private Function orderTypeRow(ByVal dv As DataView, ByVal orderType As String) As Integer
        Dim i As Integer = dv.Find(orderType)
        Return If(i < 0, -1, dsoeAttributesCache.Tables(0).Rows.IndexOf(dv(i).Row))
    End Function
End Class
