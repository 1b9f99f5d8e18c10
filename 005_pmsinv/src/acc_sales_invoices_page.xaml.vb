' Computes the taxes, address line, account balance and line-item navigation for a sales invoice
' page, working over shared tables: dtShippingIndex, whose current row is picked by
' bindingIndex.Position; dtPreview, the invoice lines; dtCodes, the tax code master; dtCustCodes,
' the account's extra codes; and dtInvoiceTaxCodes, the computed tax lines. getTaxes rebuilds
' dtInvoiceTaxCodes from scratch, and addTaxCode and isTaxCodeLoaded append or merge rows into it.
' totalTax then sums that table. loadAccountBalance fills dtCustCodes, which getTaxes reads, so it
' has to run first when the account changes. The grid handlers keep the row-position label and
' text box in step with the selected line, and valid edits to discount or price rerun linesTotals.
Partial Public Class acc_sales_invoices_page
    Inherits System.Windows.Controls.Page

    'Multiple tax codes

    Private Function getAddress() As Integer
        ' k is declared outside the loops because its value after them is read below to tell a
        ' found address from a missing one.
        Dim k, i As Integer
        i = bindingIndex.Position

        Dim NewAddress As Boolean = True
        Dim addr As Addresses
        ' Looks in the cached address table first; Exit For leaves k on the match, otherwise k
        ' ends at Rows.Count.
        For k = 0 To (semail.dtCadr.Rows.Count - 1)
            If semail.dtCadr.Rows(k)("AddressID") = dtShippingIndex.Rows(i)("AddressID") Then
                NewAddress = False
                Exit For
            End If
        Next
        ' On a miss the cache is replaced by the account's addresses from Addresses.loadAddress,
        ' and the same search is repeated on the new rows.
        If NewAddress Then
            semail.dtCadr.Clear()
            addr = New Addresses
            semail.dtCadr = addr.loadAddress(dtShippingIndex.Rows(i)("AccountID"), 3, My.Settings.UserID, m_UserS)
            For k = 0 To (semail.dtCadr.Rows.Count - 1)
                If semail.dtCadr.Rows(k)("AddressID") = dtShippingIndex.Rows(i)("AddressID") Then
                    Exit For
                End If
            Next
        End If

        ' A search with no match ends with k equal to Rows.Count (for example k = 4 for four rows,
        ' or k = 0 for an empty table), so no row can be indexed.
        If k = semail.dtCadr.Rows.Count Then
            lblAddress.Text = "No address data"
            Exit Function
        End If

        If semail.dtCadr.Rows.Count > 0 Then
            ' Joins columns 1 to 5 by position, not name, with two spaces between them, so the
            ' address table's column order matters here.
            lblAddress.Text = semail.dtCadr.Rows(k)(1) + "  " + semail.dtCadr.Rows(k)(2) + "  " + semail.dtCadr.Rows(k)(3) + "  " + semail.dtCadr.Rows(k)(4) + "  " + semail.dtCadr.Rows(k)(5)
        Else
            lblAddress.Text = "No address data"
        End If

    End Function
    ''' <summary>
    ''' Marking the routed event handled stops it from reaching handlers further up the element
    ''' tree.
    ''' </summary>
    Private Sub cmbAddTaxes_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    Private Sub cmbDefaultCodes_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Returns the rounded sum of dtInvoiceTaxCodes after rebuilding it. An exception is logged,
    ''' and the tax rows built up to that point are still totalled.
    ''' </summary>
    Private Function getTaxes() As Decimal
        Try
            Dim accum_taxes, taxable_value As Decimal
            Dim item_discount As Decimal
            For k As Integer = 0 To (dtPreview.Rows.Count - 1)
                ' A line whose item code is missing from dtCodes is reported and reset to 0, so it
                ' joins the customer-taxed pool summed just below.
                If dtPreview.Rows(k)("ItemTaxCodeID") > 0 AndAlso taxCodeRowIndex(dtPreview.Rows(k)("ItemTaxCodeID")) = -1 Then
                    System.Windows.Forms.MessageBox.Show("Item " + dtPreview.Rows(k)("ItemNumber") + " has an invalid taxcode", Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
                    dtPreview.Rows(k)("ItemTaxCodeID") = 0
                End If
                ' Nets lines without an item code, for example price 10, quantity 3 and discount 5
                ' give 30 − 1.5 = 28.5 added to taxable_value.
                If dtPreview.Rows(k)("ItemTaxCodeID") = 0 Then
                    item_discount = (dtPreview.Rows(k)("UnitPrice") * dtPreview.Rows(k)("OrderQty") * dtPreview.Rows(k)("ItemDiscount")) / 100
                    taxable_value = taxable_value + (dtPreview.Rows(k)("UnitPrice") * dtPreview.Rows(k)("OrderQty")) - item_discount
                End If
            Next
            ' The table is cleared before the position check. With no account selected it stays
            ' empty and the early Exit Function returns 0.
            dtInvoiceTaxCodes.Clear()  'initially clear taxes table
            Dim idx As Integer = bindingIndex.Position

            If idx < 0 Then Exit Function
            ' taxCodeRowIndex returns -1 when the code has no row in dtCodes, which is handled
            ' just below.
            Dim codeRow As Integer = taxCodeRowIndex(dtShippingIndex.Rows(idx)("TaxCodeID"))

            If codeRow = -1 Then
                System.Windows.Forms.MessageBox.Show("Default customer tax code not found", Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Exit Function
            End If

            Dim tot_taxable_value As Decimal
            ' Shipping charges join the base only when the default code taxes shipping. A
            ' non-numeric charges box makes CDec throw, which lands in the Catch.
            If dtCodes.Rows(codeRow)("TaxShipping") Then
                tot_taxable_value = taxable_value + CDec(txtShipmentCharges.Text)
            Else
                tot_taxable_value = taxable_value
            End If

            Dim addrow As DataRow
            addrow = dtInvoiceTaxCodes.NewRow
            'make the main code first in the list

            addrow("ReCalc") = 1
            addrow("Standard") = 1
            addrow("TaxCode") = dtCodes.Rows(codeRow)("TaxCode")
            addrow("TaxCodeID") = dtCodes.Rows(codeRow)("TaxCodeID")
            addrow("TaxRate") = dtCodes.Rows(codeRow)("TaxRate")
            ' Tax is the rate times the base over 100, for example 15 × 128.5 / 100 = 19.275, kept
            ' to four places. This label uses N4 while other rows use "####.00".
            addrow("Tax") = Decimal.Round(CDec(dtCodes.Rows(codeRow)("TaxRate") * tot_taxable_value / 100), 4)
            addrow("Accum") = 0
            addrow("TaxShipping") = dtCodes.Rows(codeRow)("TaxShipping")
            addrow("Total") = dtCodes.Rows(codeRow)("TaxCode") + "  Tax: " + CDec(dtCodes.Rows(codeRow)("TaxRate") * tot_taxable_value / 100).ToString("N4")
            ' Inserting at index 0 keeps the account's default code as the first tax line. It is
            ' the only row here created with ReCalc 1 and Standard 1.
            dtInvoiceTaxCodes.Rows.InsertAt(addrow, 0)
            dtInvoiceTaxCodes.AcceptChanges()
            ' The base is reset on each pass. An Accum code adds the taxes of the earlier account
            ' codes, for example 5% then an Accum 2% on 100 gives 5 and 2% of 105 = 2.1.
            For k As Integer = 0 To (dtCustCodes.Rows.Count - 1) 'cycle the account's tax codes
                tot_taxable_value = taxable_value
                If dtCustCodes.Rows(k)("TaxShipping") Then tot_taxable_value = taxable_value + CDec(txtShipmentCharges.Text)
                If CBool(dtCustCodes.Rows(k)("Accum")) Then
                    tot_taxable_value = tot_taxable_value + accum_taxes
                End If
                ' ReCalc 1 derives tax from the code's rate; each amount returned by addTaxCode is
                ' added to accum_taxes for later Accum codes.
                If dtCustCodes.Rows(k)("ReCalc") = 1 Then
                    accum_taxes = addTaxCode(tot_taxable_value, dtCustCodes.Rows(k)("TaxCodeID"), CBool(dtCustCodes.Rows(k)("TaxShipping")), _
                                           CBool(dtCustCodes.Rows(k)("Accum")), dtCustCodes.Rows(k)("Standard")) + accum_taxes
                Else
                    ' When ReCalc is not 1, the row's stored Tax is charged as entered.
                    accum_taxes = addTaxCode(CDec(dtCustCodes.Rows(k)("Tax")), dtCustCodes.Rows(k)("TaxCodeID"), CBool(dtCustCodes.Rows(k)("TaxShipping")), _
                                            CBool(dtCustCodes.Rows(k)("Accum")), dtCustCodes.Rows(k)("Standard"), True) + accum_taxes
                End If
            Next
            ' item tax codes
            For k As Integer = 0 To (dtPreview.Rows.Count - 1)
                ' Each line with an item code is taxed on its own net value. isTaxCodeLoaded adds
                ' it to a row with the same code, Standard 99 and ReCalc 1 if one exists,
                ' otherwise a new Item row is appended.
                If dtPreview.Rows(k)("ItemTaxCodeID") > 0 Then
                    item_discount = (dtPreview.Rows(k)("UnitPrice") * dtPreview.Rows(k)("OrderQty") * dtPreview.Rows(k)("ItemDiscount")) / 100

                    tot_taxable_value = dtPreview.Rows(k)("UnitPrice") * dtPreview.Rows(k)("OrderQty") - (item_discount)
                    If Not isTaxCodeLoaded(tot_taxable_value, dtPreview.Rows(k)("ItemTaxCodeID"), 99) Then

                        ' Item taxes never include shipping or accumulation, and their amounts are
                        ' not added to accum_taxes.
                        addTaxCode(tot_taxable_value, dtPreview.Rows(k)("ItemTaxCodeID"), False, False, 99)
                    End If
                End If
            Next
            ' The status label shows whether any line carries its own item tax code.
            setStatusFlg(isSingleRate())
        Catch ex As Exception
            Dim str_err As String = Title + " , Error " + " - unable to calculate taxes"
            ErrorMsgWrite.WriteMsg(str_err, ex.Message, True)
        End Try
        ' Sits after the Try so that a caught exception still returns the sum of the rows already
        ' added.
        Return Decimal.Round(totalTax(), 4)
    End Function

    ''' <summary>
    ''' Adds the Tax column over every row of dtInvoiceTaxCodes, including default, account and item
    ''' rows.
    ''' </summary>
    Private Function totalTax() As Decimal
        Dim tot_tax As Decimal
        For k As Integer = 0 To (dtInvoiceTaxCodes.Rows.Count - 1)
            tot_tax = dtInvoiceTaxCodes.Rows(k)("Tax") + tot_tax
        Next
        Return Decimal.Round(tot_tax, 4)
    End Function
    ''' <summary>
    ''' Merges val's tax at the code's rate into the first matching row and rebuilds its label to
    ''' two decimals. It returns False when no row has that code with the given Standard and ReCalc
    ''' 1.
    ''' </summary>
    Private Function isTaxCodeLoaded(ByVal val As Decimal, ByVal taxcodeID As Integer, ByVal standard As Integer) As Boolean
        Dim code_val As Decimal
        Dim itemCode As Integer
        For k As Integer = 0 To (dtInvoiceTaxCodes.Rows.Count - 1)
            If dtInvoiceTaxCodes.Rows(k)("TaxCodeID") = taxcodeID And dtInvoiceTaxCodes.Rows(k)("Standard") = standard And dtInvoiceTaxCodes.Rows(k)("ReCalc") = 1 Then
                itemCode = taxCodeRowIndex(taxcodeID)
                code_val = Decimal.Round(CDec(dtCodes.Rows(itemCode)("TaxRate") * val / 100), 4)
                dtInvoiceTaxCodes.Rows(k)("Tax") = dtInvoiceTaxCodes.Rows(k)("Tax") + code_val
                dtInvoiceTaxCodes.Rows(k)("Total") = dtInvoiceTaxCodes.Rows(k)("TaxCode") + " Tax: " + Format(dtInvoiceTaxCodes.Rows(k)("Tax"), "####.00")
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Appends one tax row and returns its amount rounded to four places. With asEntered, val is
    ''' used as the amount itself, for example 12.34567 becomes 12.3457. Otherwise it is rate × val
    ''' / 100.
    ''' </summary>
    Private Function addTaxCode(ByVal val As Decimal, ByVal taxCodeID As Integer, ByVal taxShipping As Boolean, ByVal accum As Boolean, ByVal standard As Integer, Optional ByVal asEntered As Boolean = False) As Decimal
        Dim addrow As DataRow
        Dim code_val As Decimal
        Dim itemCode As Integer = taxCodeRowIndex(taxCodeID)
        ' With asEntered, val is the tax amount itself and is charged as entered.
        code_val = If(asEntered, Decimal.Round(val, 4), Decimal.Round(CDec(dtCodes.Rows(itemCode)("TaxRate") * val / 100), 4))
        addrow = dtInvoiceTaxCodes.NewRow
        addrow("Standard") = standard
        addrow("Accum") = accum
        addrow("TaxShipping") = taxShipping
        addrow("TaxCodeID") = dtCodes.Rows(itemCode)("TaxCodeID")
        addrow("TaxRate") = dtCodes.Rows(itemCode)("TaxRate")
        ' Appended rows carry ReCalc 0, so isTaxCodeLoaded never merges into them.
        addrow("ReCalc") = 0
        addrow("Tax") = code_val
        ' Standard 99 gets an "Item " prefix on the code and label, 299 gets "Add ", and any other
        ' value gets no prefix.
        If standard = 99 Then
            addrow("Total") = "Item " + dtCodes.Rows(itemCode)("TaxCode") + " Tax: " + Format(code_val, "####.00")
            addrow("TaxCode") = "Item " + dtCodes.Rows(itemCode)("TaxCode")

        ElseIf standard = 299 Then
            addrow("Total") = "Add " + dtCodes.Rows(itemCode)("TaxCode") + " Tax: " + Format(code_val, "####.00")
            addrow("TaxCode") = "Add " + dtCodes.Rows(itemCode)("TaxCode")
        Else
            addrow("Total") = dtCodes.Rows(itemCode)("TaxCode") + " Tax: " + Format(code_val, "####.00")
            addrow("TaxCode") = dtCodes.Rows(itemCode)("TaxCode")
        End If
        dtInvoiceTaxCodes.Rows.Add(addrow)
        dtInvoiceTaxCodes.AcceptChanges()
        ' Resets the additional-taxes combo to its first entry whenever a row is added; its
        ' SelectionChanged handler only marks the event handled.
        If cmbAddTaxes.Items.Count > 0 Then cmbAddTaxes.SelectedIndex = 0
        Return code_val
    End Function
    ''' <summary>
    ''' True when no invoice line has an item tax code, so only customer codes apply.
    ''' </summary>
    Private Function isSingleRate() As Boolean
        Dim i As Integer = bindingIndex.Position
        If i < 0 Then
            Return Nothing
        End If
        Dim code As Integer = dtShippingIndex.Rows(i)("TaxCodeID")
        For k As Integer = 0 To (dtPreview.Rows.Count - 1)
            If dtPreview.Rows(k)("ItemTaxCodeID") > 0 Then Return False
        Next
        Return True

    End Function
    Private Sub setStatusFlg(ByVal status As Boolean)
        If status Then            'first tax is a single code the account tax
            lblTaxStatus.Text = "Customer Codes"


        Else                                                       ' traxcode item
            lblTaxStatus.Text = "Item Codes Apply"
        End If

    End Sub
    ''' <summary>
    ''' Tax on the shipping charges at the given rate when shipping row k is flagged TaxShipping,
    ''' for example charges 20 at 15% give 3.0000.
    ''' </summary>
    Private Function shipTax(ByVal rate As Decimal, ByVal k As Integer) As Decimal
        If dtShippingIndex.Rows(k)("TaxShipping") = True Then
            Dim ship_tax As Decimal = (CDec(txtShipmentCharges.Text) * rate) / 100.0
            Return Decimal.Round(ship_tax, 4)


        End If
    End Function
    ''' <summary>
    ''' Resetting every line's item code to 0 moves all lines into the pool that getTaxes taxes with
    ''' customer codes. It exits untouched if no account is selected, no codes exist, or the
    ''' account's code is not in dtCodes.
    ''' </summary>
    Private Sub chkUseCustomerTaxOnly_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If chkUseCustomerTaxOnly.IsChecked = True Then
            Dim row, k, rate_row As Integer
            row = bindingIndex.Position
            If row < 0 Then Exit Sub
            If dtCodes.Rows.Count = 0 Then
                MsgBox("No tax codes available", , Title)
                Exit Sub
            End If
            Dim code As Integer = dtShippingIndex.Rows(row)("TaxCodeID")
            rate_row = taxCodeRowIndex(code)
            If rate_row < 0 Then Exit Sub
            dtInvoiceTaxCodes.Clear()

            Dim tax_code_name As String = dtCodes.Rows(rate_row)("TaxCode")
            Dim tax_code_rate As Decimal = dtCodes.Rows(rate_row)("TaxRate")

            For k = 0 To dtPreview.Rows.Count - 1
                dtPreview.Rows(k)("ItemTaxCodeID") = 0
                dtPreview.Rows(k)("ItemTaxCode") = " - "
                dtPreview.Rows(k)("ItemTaxRate") = 0.0
            Next
            dtPreview.AcceptChanges()
            linesTotals()
        End If
    End Sub
    ''' <summary>
    ''' Sums each line's price × quantity × discount / 100, rounded to four places.
    ''' </summary>
    Private Function returnTotalDiscount() As Decimal
        Dim val As Decimal
        Dim k As Integer
        For k = 0 To dtPreview.Rows.Count - 1
            val = val + (dtPreview.Rows(k)("UnitPrice") * CDec(dtPreview.Rows(k)("OrderQty")) * (CDec(dtPreview.Rows(k)("ItemDiscount")) / 100.0))
        Next
        Return Decimal.Round(val, 4)
    End Function
    ''' <summary>
    ''' Table 1 row 0 of the returned dataset gives the balance prefix and amount, and table 0 holds
    ''' the account's extra tax codes, copied into dtCustCodes. A missing row in table 1 throws and
    ''' is logged.
    ''' </summary>
    Private Sub loadAccountBalance()
        Try
            Dim i As Integer = bindingIndex.Position
            If i < 0 Then Exit Sub
            Dim getdata As New glGetData
            Dim prefix As String
            dsBalance.Clear()
            dsBalance = getdata.AdditionalTaxesBalance(dtShippingIndex.Rows(i)("AccountID"), 3, My.Settings.UserID, m_UserS).Copy
            prefix = dsBalance.Tables(1).Rows(0)("Prefix")
            Balance = Decimal.Round(CDec(dsBalance.Tables(1).Rows(0)("Bal")), 4)
            lblBalance.Text = "Balance: " + prefix + " " + dtShippingIndex.Rows(i)("CurrencySymbol") + " " + Balance.ToString(strRoundDec)
            ' The label shows the unsigned amount with its prefix, but Balance is stored negative
            ' when the prefix is "Dr".
            If prefix = "Dr" Then Balance = -(Balance)
            dtCustCodes.Clear()
            dtCustCodes = dsBalance.Tables(0).Copy
        Catch ex As Exception
            Dim str_err As String = Title + " , Error " + " - unable to get customer balance "
            ErrorMsgWrite.WriteMsg(str_err, ex.Message, True)
        End Try
    End Sub
    Private Sub dgvPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPreview.Click
        If dtPreview.Rows.Count = 0 Then Exit Sub
        setLineEditTextPositions()
    End Sub
    Private Sub dgvPreview_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPreview.Sorted
        setLineEditTextPositions()
    End Sub
    Private Sub btnFindPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The box holds a 1-based row number; it is checked as a whole number before the implicit
        ' conversion, then shifted down by one to index the grid.
        If SharedFunctions.WholeNumber.valid(txtCurrentRowPreview.Text) Then
            Dim i As Integer = txtCurrentRowPreview.Text
            If i <= dgvPreview.Rows.Count Then
                dgvPreview.FirstDisplayedScrollingRowIndex = (i - 1)
                dgvPreview.CurrentCell = dgvPreview.Rows((i - 1)).Cells(0)
                setLineEditTextPositions()
            End If
        End If
    End Sub
    Private Sub btnPreviousPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'dataGridView amd bindingsource or directly
        If dgvPreview.SelectedRows.Count > 0 Then

            ' Steps back only when the selection is past the first row, moving from CurrentCell's
            ' row index.
            If dgvPreview.SelectedRows(0).Index() > 0 Then  'know index directly

                dgvPreview.CurrentCell = dgvPreview.Rows((dgvPreview.CurrentCell.RowIndex - 1)).Cells(0)
                setLineEditTextPositions()
            End If
        End If
    End Sub
    ''' <summary>
    ''' With nothing selected, i stays -1, so the label reads "Row 0 of N" and the box shows 0.
    ''' </summary>
    Private Sub setLineEditTextPositions()
        Try
            Dim i As Integer = -1
            If dgvPreview.SelectedRows.Count > 0 Then                  ' text boxes show first selected row value
                i = dgvPreview.SelectedRows(0).Index()
            End If
            lblRowPreview.Text = "Row " + (i + 1).ToString + " of " + (dgvPreview.Rows.Count).ToString
            txtCurrentRowPreview.Text = (i + 1).ToString
        Catch ex As Exception
            Dim str_err As String = Title + " , Error " + " - unable to read line item details "
            ErrorMsgWrite.WriteMsg(str_err, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' An invalid discount or price sets the cell's error and cancels validation, keeping the edit
    ''' in the cell. A valid value clears the error and reruns linesTotals.
    ''' </summary>
    Private Sub dgvPreview_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvPreview.CellValidating
        dgvPreview.Rows(e.RowIndex).ErrorText = ""
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If dgvPreview.Columns(e.ColumnIndex).Name = "ItemDiscount" Then
            If SharedFunctions.verifyDecimalPercentage.valid(e.FormattedValue.ToString()) = False Then
                dgvPreview.CurrentCell.ErrorText = "Discount must be in a  ##.00 format"
                e.Cancel = True
                Exit Sub
            End If
            dgvPreview.CurrentCell.ErrorText = "--"
            dgvPreview.CurrentCell.ErrorText = ""
            linesTotals()

        End If
        If dgvPreview.Columns(e.ColumnIndex).Name = "UnitPrice" Then
            'this caters for purchase or sales invoices: due to large variation in prices

            If SharedFunctions.verifyDecimal.valid(e.FormattedValue.ToString()) = False Then
                dgvPreview.CurrentCell.ErrorText = "Price must be in a  ##.00 format"
                e.Cancel = True
                Exit Sub
            End If
            dgvPreview.CurrentCell.ErrorText = "--"
            dgvPreview.CurrentCell.ErrorText = ""
            linesTotals()
        End If
    End Sub
    ''' <summary>
    ''' Opens the item price dialog for the first selected line, with add-item controls hidden and
    ''' the current user and currency passed in.
    ''' </summary>
    Private Sub bntModifyItemSalesPrice_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        Dim get_prices As frmInvPricesDLG = New frmInvPricesDLG

        get_prices.btnAddNewItem.Visible = False
        get_prices.ToolStripSeparator6.Visible = False
        get_prices.ItemNumber = dgvPreview.SelectedRows(0).Cells("ItemNumber").Value
        get_prices.Text = "Item selling prices for " + dgvPreview.SelectedRows(0).Cells("ItemNumber").Value
        get_prices.UserID = My.Settings.UserID
        get_prices.UserS = m_UserS
        get_prices.lblUnitPrice.Text = "Unit Price " + My.Settings.CurrencySymbol
        get_prices.loadUserPer(153)
        get_prices.ShowDialog()
        If get_prices.DialogResult = System.Windows.Forms.DialogResult.OK Then

        End If
        get_prices.Dispose()
    End Sub
    ''' <summary>
    ''' Code -1 nets all lines, otherwise only lines with that ItemTaxCodeID. For example (10 × 2 at
    ''' 10%) and (5 × 4 at 0%) give 40 − 2 = 38.
    ''' </summary>
    Private Function returnNetValue(ByVal Code As Decimal) As Decimal
        Dim discount_total, taxable_value As Decimal
        For k As Integer = 0 To (dtPreview.Rows.Count - 1)
            If Code = -1 Then
                discount_total = discount_total + (dtPreview.Rows(k)("UnitPrice") * CDec(dtPreview.Rows(k)("OrderQty")) * (CDec(dtPreview.Rows(k)("ItemDiscount")) / 100.0))
                taxable_value = dtPreview.Rows(k)("UnitPrice") * dtPreview.Rows(k)("OrderQty") + taxable_value
            ElseIf dtPreview.Rows(k)("ItemTaxCodeID") = Code Then
                discount_total = discount_total + (dtPreview.Rows(k)("UnitPrice") * CDec(dtPreview.Rows(k)("OrderQty")) * (CDec(dtPreview.Rows(k)("ItemDiscount")) / 100.0))
                taxable_value = dtPreview.Rows(k)("UnitPrice") * dtPreview.Rows(k)("OrderQty") + taxable_value
            End If
        Next
        Return Decimal.Round(taxable_value - discount_total, 4)
    End Function
    ''' <summary>
    ''' Steps forward only while the selection is before the last row, matching the previous-row
    ''' handler.
    ''' </summary>
    Private Sub btnNextPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If dgvPreview.SelectedRows.Count > 0 Then

            If dgvPreview.SelectedRows(0).Index() < dgvPreview.Rows.Count - 1 Then
                dgvPreview.CurrentCell = dgvPreview.Rows((dgvPreview.CurrentCell.RowIndex + 1)).Cells(0)
                setLineEditTextPositions()
            End If
        End If
    End Sub

End Class
