' Drives the preview and confirmation stage of sales order entry, with the order lines in dtLines,
' the account rows in dtIndex and the delivery addresses in dtLocations. dtIndex rows are picked
' by the position of cmbAccountIDs, and dtLocations rows by the position of cmbAddressType. Each
' handler that moves the preview selection then calls, in this order, setLineEditTextPositions,
' ContractTest, findTotalValue and matchPricing, so the row label, the contract check, the totals
' and the price-list highlight all follow the selected line. Confirming sends copies of the lines
' to a cash-sale, on-account or quotation dialog, and the page clears its lines only when that
' dialog reports the work done. Quotations for the selected account are fetched through a remoting
' proxy into dtQuotationsIndex, then shown whole or filtered by status.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Data
Imports System.Windows.Forms
Imports System.Data.SqlTypes
Imports System.Math
Imports rem_inv
Imports rem_gen
Imports System.ComponentModel
Imports System.Web
Imports System.Web.Mail
Imports System.String
Imports Siberix.Utils.TextReader
Imports pms_inv.pmsPrintFunctions
Imports pms_inv.PrintCode
Imports pms_inv.printdocs
Imports Siberix.Utils.Formatter
Imports pms_inv.SharedFunctions
Imports System.Globalization.CultureInfo
Imports Neodynamic.WinControls.BarcodeProfessional

Partial Public Class soe_entry_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Returns the first cell of the first table that getItemStock sends back, with DBNull read as
    ''' 0. The result is 0 when no tables come back, and also when an exception is logged, because a
    ''' Function that is never assigned returns the Integer default.
    ''' </summary>
    Private Function getstock(ByVal itemno As String) As Integer
        Try
            Dim ds As DataSet
            Dim dei As Integer

            ' Activator.GetObject only builds a proxy for the service at locationURI; no remote
            ' call is made until getItemStock runs.
            Dim oInventory As rem_gen.IInventoryForm = Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI)
            ds = New DataSet
            ' The returned DataSet is copied, so the DBNull writes below change only the local
            ' copy.
            ds = oInventory.getItemStock(itemno, 1, My.Settings.UserID, m_UserS).Copy
            If (ds.Tables.Count = 0) Then
                Return 0
            End If
            ' DBNull is replaced by 0 first, so the Integer conversions below do not throw.
            If IsDBNull(ds.Tables(0).Rows(0)(0)) Then
                ds.Tables(0).Rows(0)(0) = 0
            End If
            If IsDBNull(ds.Tables(1).Rows(0)(0)) Then
                ds.Tables(1).Rows(0)(0) = 0
            End If
            getstock = (ds.Tables(0).Rows(0)(0))
            dei = (ds.Tables(1).Rows(0)(0))
        Catch ex As System.Exception
            Dim msg As String
            msg = Me.Title + " , Error  - unable to get item stock "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Function
    ''' <summary>
    ''' Jumps to the 1-based row number typed in the box; for example, typing 3 scrolls to and
    ''' selects grid index 2. Text that is not a whole number, or a number outside 1 to the row
    ''' count, is ignored.
    ''' </summary>
    Private Sub btnFindPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If SharedFunctions.WholeNumber.valid(txtCurrentRowPreview.Text) = False Then
            Exit Sub
        End If
        Dim goto_row As Integer = CInt(txtCurrentRowPreview.Text)
        If goto_row > dgvPreview.Rows.Count OrElse goto_row < 1 Then
            Exit Sub
        End If
        ' The current cell must move before the refresh calls, because they read SelectedRows
        ' rather than goto_row.
        dgvPreview.FirstDisplayedScrollingRowIndex = goto_row - 1
        dgvPreview.CurrentCell = dgvPreview.Rows(goto_row - 1).Cells(0)
        ' This refresh sequence is repeated in each navigation handler, so a change to one copy
        ' should be made in all of them.
        setLineEditTextPositions()
        ContractTest(dgvPreview.Rows(goto_row - 1).Cells("ItemNumber").Value)
        findTotalValue()
        matchPricing()
    End Sub
    ''' <summary>
    ''' Shows the selected position as 1-based. With no selection, idx stays -1 and the label reads
    ''' "Row 0 of N". N is counted from dtLines, not from the grid rows.
    ''' </summary>
    Private Sub setLineEditTextPositions()
        Try
            Dim idx As Integer = -1
            If dgvPreview.SelectedRows.Count > 0 Then
                idx = dgvPreview.SelectedRows(0).Index
            End If
            lblRowPreview.Text = "Row " + (idx + 1).ToString + " of " + dtLines.Rows.Count.ToString
            txtCurrentRowPreview.Text = (idx + 1).ToString
        Catch ex As System.Exception
            Dim msg As String
            msg = Me.Title + " , Error  - unable to read line item details "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Steps back one row from CurrentCell.RowIndex and does nothing when the selection is already
    ''' on the first row.
    ''' </summary>
    Private Sub btnPreviousPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvPreview.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        If dgvPreview.SelectedRows(0).Index <= 0 Then
            Exit Sub
        End If
        dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex - 1).Cells(0)
        setLineEditTextPositions()
        ContractTest(dgvPreview.SelectedRows(0).Cells("ItemNumber").Value)
        findTotalValue()
        matchPricing()
    End Sub
    ''' <summary>
    ''' Steps forward one row and stops when the selection is on the last index, Rows.Count - 1.
    ''' </summary>
    Private Sub btnNextPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvPreview.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        If dgvPreview.SelectedRows(0).Index >= dgvPreview.Rows.Count - 1 Then
            Exit Sub
        End If
        dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex + 1).Cells(0)

        setLineEditTextPositions()
        ContractTest(dgvPreview.SelectedRows(0).Cells("ItemNumber").Value)
        findTotalValue()
        matchPricing()
    End Sub
    ''' <summary>
    ''' The dtIndex check makes clicks do nothing until account rows are loaded.
    ''' </summary>
    Private Sub dgvPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPreview.Click
        If dtIndex.Rows.Count = 0 Then
            Exit Sub
        End If
        If dgvPreview.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        setLineEditTextPositions()
        ContractTest(dgvPreview.SelectedRows(0).Cells("ItemNumber").Value)
        findTotalValue()
        matchPricing()
    End Sub
    ''' <summary>
    ''' After a sort the selected line can sit at a new position, so the label, totals and pricing
    ''' are recomputed.
    ''' </summary>
    Private Sub dgvPreview_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPreview.Sorted
        If dtIndex.Rows.Count = 0 Then
            Exit Sub
        End If
        If dgvPreview.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        setLineEditTextPositions()
        ContractTest(dgvPreview.SelectedRows(0).Cells("ItemNumber").Value)
        findTotalValue()
        matchPricing()
    End Sub
    ''' <summary>
    ''' Highlights the dtItemPricing row that matches the selected line in two passes. The first
    ''' pass needs both the same PriceType and a UnitPrice equal to the list price rounded to 2
    ''' places; the second matches the price alone. For example, a line of type A priced 12.50
    ''' matches a list row of type A at 12.499, which rounds to 12.50, in the first pass. When
    ''' neither pass matches, the first list row is selected and the caption is changed.
    ''' </summary>
    Private Sub matchPricing()
        Try
            Dim idx As Integer = -1
            Dim i As Integer
            If dgvPreview.SelectedRows.Count > 0 Then idx = dgvPreview.SelectedRows(0).Index
            If idx < 0 Then Exit Sub
            For i = 0 To dtItemPricing.Rows.Count - 1
                ' VB And does not short-circuit, so both comparisons are evaluated on each row.
                If dgvPreview.SelectedRows(0).Cells("PriceType").Value = dtItemPricing.Rows(i)("PriceType") And
                  dgvPreview.SelectedRows(0).Cells("UnitPrice").Value = Decimal.Round(dtItemPricing.Rows(i)("UnitPrice"), 2) Then
                    dgPriceDetails.CurrentRowIndex = i
                    Exit Sub
                End If
            Next
            For i = 0 To dtItemPricing.Rows.Count - 1
                If dgvPreview.SelectedRows(0).Cells("UnitPrice").Value = Decimal.Round(dtItemPricing.Rows(i)("UnitPrice"), 2) Then
                    dgPriceDetails.CurrentRowIndex = i
                    Exit Sub
                End If
            Next
            If dtItemPricing.Rows.Count > 0 Then dgPriceDetails.CurrentRowIndex = 0
            dgPriceDetails.CaptionText = "No price match found - modified price entered"
        Catch ex As System.Exception
            Dim msg As String
            msg = Me.Title + " , Error  - unable to match price"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Removes the selected grid line, then commits pending changes in dtLines, so any row marked
    ''' deleted leaves the table before the label and totals count it.
    ''' </summary>
    Private Sub btnRemovePreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        dgvPreview.Rows.RemoveAt(dgvPreview.SelectedRows(0).Index)
        dtLines.AcceptChanges()

        setLineEditTextPositions()
        If dgvPreview.SelectedRows.Count > 0 Then
            ContractTest(dgvPreview.SelectedRows(0).Cells("ItemNumber").Value)
        Else
            ' When no line is left selected, ContractTest is given an empty item number.
            ContractTest("")
        End If
        findTotalValue()
        matchPricing()
    End Sub
    ''' <summary>
    ''' Sums each line's gross value, OrderQty times UnitPrice, and its discount, gross times
    ''' ItemDiscount / 100, then returns gross minus discount. For example, quantity 4 at 25.00 with
    ''' a discount of 10 gives gross 100.00, discount 10.00 and net 90.00. With no account selected,
    ''' or after a logged error, Exit Function returns 0 and not the net value, and
    ''' verifyAccountBalance adds this result.
    ''' </summary>
    Private Function findTotalValue() As Decimal
        Dim i As Integer
        Dim total_discount_value, total_order_value As Decimal
        Try
            total_discount_value = 0.0
            For i = 0 To dtLines.Rows.Count - 1
                total_discount_value = total_discount_value + _
                (dtLines.Rows(i)("OrderQty") * dtLines.Rows(i)("UnitPrice") * dtLines.Rows(i)("ItemDiscount")) / 100.0
                ' total_order_value starts at the Decimal default of 0, so the first line adds
                ' onto zero.
                total_order_value = dtLines.Rows(i)("OrderQty") * dtLines.Rows(i)("UnitPrice") + total_order_value
            Next
            total_order_value = total_order_value - total_discount_value
            Dim idx As Integer
            idx = cmbAccountIDs.SelectedIndex
            If idx < 0 Then Exit Function
            ' The currency symbol comes from the selected account row, so the label needs
            ' cmbAccountIDs and dtIndex to stay in step.
            lblStatus.Text = " Discount: " + dtIndex.Rows(idx)("CurrencySymbol") + " " + _
                total_discount_value.ToString("N2") + "     Net value: " + _
                 dtIndex.Rows(idx)("CurrencySymbol") + " " + _
                total_order_value.ToString("N2")
        Catch ex As System.Exception
            Dim msg As String
            msg = Me.Title + " , Error  - unable to find preview order value"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Exit Function
        End Try
        Return total_order_value
    End Function
    ''' <summary>
    ''' Needs at least one line and a selected account. The account's dtIndex position is passed on
    ''' to the cash-sale or on-account path, chosen by chkCashSale.
    ''' </summary>
    Private Sub btnConfirmWorkOrder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtLines.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim idx As Integer
        idx = cmbAccountIDs.SelectedIndex
        If idx < 0 Then
            Exit Sub
        End If

        Dim i As Integer
        For i = 0 To dtLines.Rows.Count - 1
            ' DBNull tax codes become 0 before any copy of the lines is handed to a dialog.
            If IsDBNull(dtLines.Rows(i)("TaxCodeID")) = True Then
                dtLines.Rows(i)("TaxCodeID") = 0
            End If
        Next

        If Not chkCashSale.IsChecked Then
            onAccount(idx)
        Else
            poS(idx)
        End If
    End Sub
    ''' <summary>
    ''' The credit check runs before anything else, and an address must be chosen. The dialog gets
    ''' copies of the lines, locations and attribute cache, so edits made inside it do not touch the
    ''' page's tables. AddressID is read from the dtLocations row at the address combo's position.
    ''' </summary>
    Private Sub onAccount(ByVal i As Integer)
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        If verifyAccountBalance() = False Then Exit Sub

        If cmbAddressType.SelectedIndex < 0 Then
            Exit Sub
        End If

        Using frm As New frmMasOEConfdlg
        frm.Lines = dtLines.Copy
        frm.UserID = My.Settings.UserID
        frm.dtAddresses = dtLocations.Copy
        frm.currencySymbol = dtIndex.Rows(i)("CurrencySymbol")
        frm.UserS = m_UserS
        frm.ConversionRate = dtIndex.Rows(i)("ConversionRate")
        frm.taxCodeID = dtIndex.Rows(i)("TaxCodeID")
        frm.dsoeAttributesCache = dsoeAttributesCache.Copy
        frm.AccountID = dtIndex.Rows(i)("AccountID")
        frm.AccountName = dtIndex.Rows(i)("AccountName")
        frm.AddressID = dtLocations.Rows(cmbAddressType.SelectedIndex)("AddressID")
        frm.ShipMethodID = dtIndex.Rows(i)("ShipMethodID")
        frm.ShowDialog()
        If frm.DialogResult = Windows.Forms.DialogResult.OK Then
            ' On OK with the accept button still enabled, the lines are kept; otherwise the lines
            ' and pricing are cleared and the row label is reset.
            If frm.cmdAcceptWODetails.Enabled = True Then Exit Sub
            dtLines.Clear()
            dtItemPricing.Clear()
            setLineEditTextPositions()
        End If
        End Using
    End Sub
    ''' <summary>
    ''' Reloads acknowledged lines before findTotalAckValue is read, then compares exposure with
    ''' CreditLimit. Exposure is the acknowledged value plus the preview net, minus the absolute
    ''' balance when Prefix is "Cr" and plus it otherwise. For example, acknowledged 200, balance
    ''' 300, order 150 and limit 500 give 50 under "Cr", which passes, and 650 under "Dr", which is
    ''' refused. Returns True when no account is selected and False after a logged error.
    ''' </summary>
    Private Function verifyAccountBalance() As Boolean
        Try
            chkAllCust.IsChecked = False
            loadAckLinesDB()
            Dim idx As Integer
            idx = cmbAccountIDs.SelectedIndex
            If idx < 0 Then
                ' Jumping to out skips the check, so the function returns True.
                GoTo out
            End If
            Dim balance, creditLimit As Decimal
            creditLimit = dtIndex.Rows(idx)("CreditLimit")
            Dim prefix As String = dtIndex.Rows(idx)("Prefix")

            If prefix = "Cr" Then
                balance = findTotalAckValue() - Math.Abs(dtIndex.Rows(idx)("Bal")) + findTotalValue()
                If balance > creditLimit Then
                    Windows.Forms.MessageBox.Show("Credit limit exceeded", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If
            ElseIf prefix = "Dr" Then
                balance = findTotalAckValue() + Math.Abs(dtIndex.Rows(idx)("Bal")) + findTotalValue()
                If balance > creditLimit Then
                    Windows.Forms.MessageBox.Show("Credit limit exceeded", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If
            Else
                ' Any prefix other than "Cr" or "Dr" is treated the same way as "Dr".
                balance = findTotalAckValue() + Math.Abs(dtIndex.Rows(idx)("Bal")) + findTotalValue()
                If balance > creditLimit Then
                    Windows.Forms.MessageBox.Show("Credit limit exceeded", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
                End If
            End If
out:
        Catch ex As System.Exception
            Dim msg As String
            msg = Me.Title + " , Error  - unable to get customer balance "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' The cash-sale path runs no credit check. It passes the account's raw Bal and Prefix to the
    ''' dialog, together with a copy of table 4 of dsCustDetails as its codes.
    ''' </summary>
    Private Sub poS(ByVal i As Integer)
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        If cmbAddressType.SelectedIndex < 0 Then
            Exit Sub
        End If
        Using frmmas As New frmMasOEPOSDLG1
        frmmas.Lines = dtLines.Copy
        frmmas.UserID = My.Settings.UserID
        frmmas.CurrencySymbol = dtIndex.Rows(i)("CurrencySymbol")
        frmmas.UserS = m_UserS
        frmmas.balPrefix = dtIndex.Rows(i)("Prefix")
        frmmas.Balance = dtIndex.Rows(i)("Bal")
        frmmas.dtCodes = dsCustDetails.Tables(4).Copy
        frmmas.ConversionRate = dtIndex.Rows(i)("ConversionRate")
        frmmas.taxCodeID = dtIndex.Rows(i)("TaxCodeID")
        frmmas.dsoeAttributesCache = dsoeAttributesCache.Copy
        frmmas.AccountID = dtIndex.Rows(i)("AccountID")
        frmmas.AccountName = dtIndex.Rows(i)("AccountName")
        frmmas.CurrencyID = dtIndex.Rows(i)("CurrencyID")
        frmmas.ConversionRate = dtIndex.Rows(i)("ConversionRate")
        frmmas.AddressID = dtLocations.Rows(cmbAddressType.SelectedIndex)("AddressID")
        frmmas.dtCadr = dtLocations.Copy
        frmmas.ShipMethodID = dtIndex.Rows(i)("ShipMethodID")
        ' The caption names the account so the cash sale can be told apart from an on-account
        ' confirmation.
        frmmas.Text = "Confirm Cash Sale: " + dtIndex.Rows(i)("AccountName")
        frmmas.ShowDialog()
        If frmmas.DialogResult = Windows.Forms.DialogResult.OK Then
            ' The same keep-or-clear rule as the on-account path applies, here keyed on
            ' btnSaveNewItems.
            If frmmas.btnSaveNewItems.Enabled = True Then Exit Sub
            dtLines.Clear()
            dtItemPricing.Clear()
            setLineEditTextPositions()
        End If
        End Using
    End Sub
    ''' <summary>
    ''' Opens the selling-price editor for the selected item with the add-item controls hidden. This
    ''' dialog is not in a Using block, so it is disposed explicitly after it closes.
    ''' </summary>
    Private Sub bntModifyItemSalesPrice_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        If dgvPreview.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        Dim frm As New frmInvPricesDLG
        frm.btnAddNewItem.Visible = False
        frm.ToolStripSeparator6.Visible = False
        frm.ItemNumber = dgvPreview.SelectedRows(0).Cells("ItemNumber").Value
        frm.Text = "Item selling prices for " + dgvPreview.SelectedRows(0).Cells("ItemNumber").Value
        frm.UserID = My.Settings.UserID
        frm.UserS = m_UserS
        frm.lblUnitPrice.Text = "Unit Price " + My.Settings.CurrencySymbol
        frm.loadUserPer(153)
        frm.ShowDialog()
        ' On OK the itemPriceCache field is reset, so prices changed in the editor are not taken
        ' from the earlier cache value.
        If frm.DialogResult = Windows.Forms.DialogResult.OK Then itemPriceCache = ""
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Applies the same guards and tax-code defaulting as the confirm path, and also needs a
    ''' delivery address before the quotation dialog opens.
    ''' </summary>
    Private Sub btnSaveAsQuotation1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtLines.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim idx As Integer
        idx = cmbAccountIDs.SelectedIndex
        If idx < 0 Then
            Exit Sub
        End If

        Dim i As Integer
        For i = 0 To dtLines.Rows.Count - 1
            If IsDBNull(dtLines.Rows(i)("TaxCodeID")) = True Then
                dtLines.Rows(i)("TaxCodeID") = 0
            End If
        Next

        If cmbAddressType.SelectedIndex < 0 Then
            Exit Sub
        End If

        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Using frmmas As New frmMasOEConfQuoteDLG
        frmmas.UserID = My.Settings.UserID
        frmmas.UserS = m_UserS
        frmmas.OrderLines = dtLines.Copy
        frmmas.dsoeAttributesCache = dsoeAttributesCache.Copy
        frmmas.AccountID = dtIndex.Rows(idx)("AccountID")
        frmmas.AddressID = dtLocations.Rows(cmbAddressType.SelectedIndex)("AddressID")
        frmmas.ShipMethodID = dtIndex.Rows(idx)("ShipMethodID")
        frmmas.ShowDialog()
        If frmmas.DialogResult = Windows.Forms.DialogResult.OK Then
            ' On OK with cancel set, the lines are kept.
            If frmmas.cancel Then Exit Sub
            dtLines.Clear()
            dtItemPricing.Clear()
            setLineEditTextPositions()
        End If
        End Using
    End Sub
    ''' <summary>
    ''' Ignored while lf is 0. Otherwise it refilters the index, updates its label and reloads the
    ''' quotation items. Setting Handled stops the routed event from bubbling further.
    ''' </summary>
    Private Sub cmbQuoteStatus_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If lf = 0 Then Exit Sub
        filterData()
        IndexCaption()
        loadQuotationItems()
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Unbinds the grid first, then binds either the whole table (position 0) or a DataView
    ''' filtered on StatusID; for example, combo position 3 gives the filter "StatusID = 16".
    ''' </summary>
    Private Sub filterData()
        dgvQuotationIndex.DataSource = Nothing
        If cmbQuoteStatus.SelectedIndex > 0 Then
            Dim dv As DataView = New DataView(dtQuotationsIndex)
            Dim filterExpression As String = "StatusID = " + getQuoStatusID().ToString
            dv.RowFilter = filterExpression
            dgvQuotationIndex.DataSource = dv
        Else
            dgvQuotationIndex.DataSource = dtQuotationsIndex
        End If
    End Sub
    ''' <summary>
    ''' Maps combo positions 0 to 5 onto the status IDs 0, 1, 3, 16, 25 and 18, so the list order
    ''' and this mapping must change together.
    ''' </summary>
    Private Function getQuoStatusID() As Integer
        If cmbQuoteStatus.SelectedIndex = 0 Then
            Return 0
        ElseIf cmbQuoteStatus.SelectedIndex = 1 Then
            Return 1
        ElseIf cmbQuoteStatus.SelectedIndex = 2 Then
            Return 3
        ElseIf cmbQuoteStatus.SelectedIndex = 3 Then
            Return 16
        ElseIf cmbQuoteStatus.SelectedIndex = 4 Then
            Return 25
        ElseIf cmbQuoteStatus.SelectedIndex = 5 Then
            Return 18
        End If
    End Function
    ''' <summary>
    ''' Makes the quotation grid read-only with full-row selection. The per-column ReadOnly loop
    ''' runs before the data is bound, and the grid ends bound to the unfiltered table.
    ''' </summary>
    Private Sub setdgvQuotationIndex_style()
        With dgvQuotationIndex
            .EditMode = DataGridViewEditMode.EditOnEnter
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
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue
            .AutoGenerateColumns = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver
        End With
        Dim col As Object
        For Each col In dgvQuotationIndex.Columns
            col.ReadOnly = True
        Next
        dgvQuotationIndex.DataSource = dtQuotationsIndex
    End Sub
    ''' <summary>
    ''' The total in the label is the row count of dtQuotationsIndex, not of a filtered view, so
    ''' with 2 of 10 rows shown it reads "Row 1 of 10".
    ''' </summary>
    Private Sub IndexCaption()
        Dim idx As Integer = -1
        Dim setCap As String
        If dgvQuotationIndex.SelectedRows.Count > 0 Then
            idx = dgvQuotationIndex.SelectedRows(0).Index
        End If
        Dim accountIdx As Integer = cmbAccountIDs.SelectedIndex
        setCap = "  "
        If accountIdx >= 0 Then setCap = CType(dtIndex.Rows(accountIdx)("CurrencySymbol"), String)
        lblQuoIndex.Text = "Row " + (idx + 1).ToString + " of " + dtQuotationsIndex.Rows.Count.ToString
    End Sub
    ''' <summary>
    ''' Clears the index, then, when an account is selected, loads its quotations with both dates
    ''' set to the current time. The result is rebound and its StatusID and ShipMethodID columns are
    ''' hidden. StatusID stays in the table because filterData filters on it.
    ''' </summary>
    Private Sub quotationsIndex()
        Try
            Dim idx As Integer
            Dim dt1 As rem_gen.dtDSParameters
            Dim oOrderEntry As IorderEntry = Activator.GetObject(GetType(IorderEntry), locationURI)
            dtQuotationsIndex.Clear()
            dt1 = New rem_gen.dtDSParameters
            dt1.Date1 = Now
            dt1.Date2 = Now
            idx = cmbAccountIDs.SelectedIndex
            ' Without an account the method returns after the Clear, leaving the index empty.
            If idx < 0 Then Exit Sub
            dtQuotationsIndex = oOrderEntry.load_quote_index(dt1, 99, 1, dtIndex.Rows(idx)("AccountID"), My.Settings.UserID, m_UserS).Copy 'All statii
            dgvQuotationIndex.DataSource = dtQuotationsIndex
            dgvQuotationIndex.Columns("StatusID").Visible = False
            dgvQuotationIndex.Columns("ShipMethodID").Visible = False
        Catch ex As System.Exception
            Dim msg As String
            msg = Me.Title + " , Error  - unable to load Quotation Index Details "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Exit Sub
        End Try
    End Sub

End Class
