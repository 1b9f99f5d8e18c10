' Part of the soe_entry_page class that handles quotations and acknowledged orders. Every server
' action builds a remote IorderEntry proxy with Activator.GetObject on locationURI and passes
' My.Settings.UserID and m_UserS. On the quotation side, the selected row of dgvQuotationIndex
' drives loadQuotationItems, which fills dtQuotationDetails; loading a quote into dtLines and
' building the PDF both read that table, so the details must be loaded for the current row first.
' On the acknowledgement side, loadAckLines fetches rows, sets column visibility, totals the value
' and calls setAckTextPosition, which fills the edit controls that updateAckDetails later
' validates and sends back. Failures are logged through ErrorMsgWrite.WriteMsg instead of being
' raised to the caller.
Imports System.Windows.Forms
Imports SharedFunctions

Partial Public Class soe_entry_page
    Inherits System.Windows.Controls.Page


#Region "Quotation Code"

    Private Sub loadQuotationItems()
        Try
            ' Empties the old details table first, so the status label reads zero lines and stale
            ' lines are gone even if nothing is selected or the server call fails.
            dtQuotationDetails.Clear()
            lblStatus.Text = "Order Lines: " & dtQuotationDetails.Rows.Count.ToString

            If dgvQuotationIndex.SelectedRows.Count = 0 Then Exit Sub
            ' The selected index row supplies the QuotationID; only the first selected row is
            ' used.
            Dim intQuotationID As Integer = CInt(dgvQuotationIndex.SelectedRows(0).Cells("QuotationID").Value)

            Dim oOrderEntry As rem_gen.IorderEntry
            oOrderEntry = CType(Activator.GetObject(GetType(rem_gen.IorderEntry), locationURI), rem_gen.IorderEntry)
            ' The server returns a new DataTable that replaces the cleared one, which is why the
            ' grid is rebound to it below.
            dtQuotationDetails = oOrderEntry.load_quote_items(intQuotationID, 1, My.Settings.UserID, m_UserS)
            ' ItemTaxCodeID is hidden from display but kept in the table, because
            ' btnLoadQuote_Click copies it into each order line's TaxCodeID.
            dtQuotationDetails.Columns("ItemTaxCodeID").ColumnMapping = MappingType.Hidden
            dgvQuoteDetails.DataSource = dtQuotationDetails

            Dim intCui As Integer = cmbAccountIDs.SelectedIndex
            lblStatus.Text = "Items: " & dtQuotationDetails.Rows.Count.ToString
        Catch ex As Exception
            Dim strS1 As String = Me.Title & " , Error  - unable to load Quotation Details "
            ErrorMsgWrite.WriteMsg(strS1, ex.Message, True)
        End Try
    End Sub


    ''' <summary>
    ''' Clicking or re-sorting can change which row is selected, so both events reload the detail
    ''' lines and refresh the caption.
    ''' </summary>
    Private Sub dgQuotationIndex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvQuotationIndex.Click
        loadQuotationItems()
        IndexCaption()
    End Sub
    Private Sub dgvQuotationIndex_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvQuotationIndex.Sorted
        loadQuotationItems()
        IndexCaption()
    End Sub

    ''' <summary>
    ''' Moves the selection one row up and reloads details; at the first row (index 0) nothing
    ''' happens.
    ''' </summary>
    Private Sub btnPrevQuo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvQuotationIndex.SelectedRows.Count > 0 Then
            If dgvQuotationIndex.SelectedRows(0).Index > 0 Then
                dgvQuotationIndex.CurrentCell = dgvQuotationIndex.Rows(dgvQuotationIndex.CurrentCell.RowIndex - 1).Cells(0)
                loadQuotationItems()
                IndexCaption()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Moves the selection one row down; when the selected row is already the last one (index
    ''' Rows.Count - 1), nothing happens.
    ''' </summary>
    Private Sub btnNextQuo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvQuotationIndex.SelectedRows.Count > 0 Then
            If dgvQuotationIndex.SelectedRows(0).Index < dgvQuotationIndex.Rows.Count - 1 Then
                dgvQuotationIndex.CurrentCell = dgvQuotationIndex.Rows(dgvQuotationIndex.CurrentCell.RowIndex + 1).Cells(0)
                loadQuotationItems()
                IndexCaption()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the status dialog for the selected quotation, saves the new name and status on the
    ''' server, then either updates the row in place or removes it.
    ''' </summary>
    Private Sub btnUpdateQuote_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvQuotationIndex.SelectedRows.Count = 0 Then Exit Sub

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim oOrderEntry As rem_gen.IorderEntry
            oOrderEntry = CType(Activator.GetObject(GetType(rem_gen.IorderEntry), locationURI), rem_gen.IorderEntry)

            Dim intUpdateStatusIndex As Integer = 0
            Using dlgQuotationStatus As New frmMasNewQuoStatusUpdateDLG
            ' The dialog starts with the page's current status index and the row's existing name.
            dlgQuotationStatus.cmbQuotationStatus.SelectedIndex = cmbQuoteStatus.SelectedIndex
            dlgQuotationStatus.txtQuoName.Text = CStr(dgvQuotationIndex.SelectedRows(0).Cells("QuotationName").Value)
            dlgQuotationStatus.ShowDialog()
            If dlgQuotationStatus.DialogResult = System.Windows.Forms.DialogResult.OK Then
                ' Both an OK result and a false Cancel flag are required before anything is sent;
                ' otherwise the cursor is reset and the method returns.
                If dlgQuotationStatus.Cancel = True Then System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default : Exit Sub
                intUpdateStatusIndex = dlgQuotationStatus.NewStatusID
                ' The same server call is used for deletion in btnDeleteQuote_Click, where it gets
                ' different argument values; here it carries the edited name and the new status
                ' ID.
                oOrderEntry.updateQuoteName(CInt(dgvQuotationIndex.SelectedRows(0).Cells("QuotationID").Value), dlgQuotationStatus.txtQuoName.Text, intUpdateStatusIndex, 1, My.Settings.UserID, m_UserS)
                dgvQuotationIndex.SelectedRows(0).Cells("QuotationName").Value = dlgQuotationStatus.txtQuoName.Text
            Else
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Exit Sub
            End If
            ' Commits the edited name cell so dtQuotationsIndex holds no pending change.
            dtQuotationsIndex.AcceptChanges()
            ' Not binds looser than = and tighter than And, so this reads (status differs) And
            ' (getQuoStatusID() > 0). Example: getQuoStatusID() returns 2 and the new status is 3,
            ' so the row is removed; if it returns 0, the row always stays.
            If Not getQuoStatusID() = intUpdateStatusIndex And getQuoStatusID() > 0 Then
                ' Removing the row leaves its detail lines showing, so they are cleared too.
                dgvQuotationIndex.Rows.RemoveAt(dgvQuotationIndex.SelectedRows(0).Index)
                dtQuotationDetails.Clear()
                lblStatus.Text = lblStatus.Text & " - updated"
                dtQuotationsIndex.AcceptChanges()
            Else
                dgvQuotationIndex.SelectedRows(0).Cells("QuotationName").Value = dlgQuotationStatus.txtQuoName.Text
            End If
            End Using

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            Dim strS1 As String = Me.Title & " , Error  - unable to update Quotation Reference "
            ErrorMsgWrite.WriteMsg(strS1, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the quote-details grid by hand. AutoGenerateColumns is off, so only the seven columns
    ''' added here appear, and other fields such as OrderTypeID stay unseen.
    ''' </summary>
    Private Sub dgvQuoteDetails_Style()
        With dgvQuoteDetails
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False 'hides the last editable row.
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .ReadOnly = True
            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .ForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .AutoGenerateColumns = False
            ' Under Fill sizing, columns share the free width by FillWeight (default 100);
            ' Description at 150 gets about 1.6 times the share of ItemNumber at 95.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            Dim strColumnName As String
            Dim dgTextC As System.Windows.Forms.DataGridViewTextBoxColumn

            strColumnName = "ItemNumber"
            dgTextC = New System.Windows.Forms.DataGridViewTextBoxColumn()
            ' DataPropertyName must match a column name in dtQuotationDetails, or the column shows
            ' empty.
            dgTextC.DataPropertyName = strColumnName
            dgTextC.HeaderText = strColumnName
            dgTextC.FillWeight = 95
            .Columns.Add(dgTextC)

            strColumnName = "Description"
            dgTextC = New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgTextC.DataPropertyName = strColumnName
            dgTextC.HeaderText = strColumnName
            dgTextC.FillWeight = 150
            .Columns.Add(dgTextC)

            strColumnName = "ItemDiscount"
            dgTextC = New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgTextC.DataPropertyName = strColumnName
            dgTextC.HeaderText = "Discount %"
            ' N2 shows two decimal places with group separators, for example 1234.5 as 1,234.50.
            dgTextC.DefaultCellStyle.Format = "N2"
            dgTextC.Width = 60
            .Columns.Add(dgTextC)

            strColumnName = "OrderQty"
            dgTextC = New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgTextC.DataPropertyName = strColumnName
            dgTextC.HeaderText = "Qty"
            dgTextC.Width = 30
            .Columns.Add(dgTextC)

            strColumnName = "UnitPrice"
            dgTextC = New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgTextC.DataPropertyName = strColumnName
            dgTextC.HeaderText = strColumnName
            dgTextC.DefaultCellStyle.Format = "N2"
            dgTextC.Width = 50
            .Columns.Add(dgTextC)

            strColumnName = "UnitQty"
            dgTextC = New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgTextC.DataPropertyName = strColumnName
            dgTextC.HeaderText = "Unit"
            dgTextC.Width = 30
            .Columns.Add(dgTextC)
            strColumnName = "UnitDescription"
            dgTextC = New System.Windows.Forms.DataGridViewTextBoxColumn()
            dgTextC.DataPropertyName = strColumnName
            dgTextC.HeaderText = "Unit Desc"
            dgTextC.Width = 75
            .Columns.Add(dgTextC)
        End With
    End Sub
    ''' <summary>
    ''' Copies every loaded quotation detail line into the order lines table dtLines, so it uses
    ''' whatever loadQuotationItems last fetched.
    ''' </summary>
    Private Sub btnLoadQuote_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvQuotationIndex.SelectedRows.Count = 0 Then Exit Sub

        Try
            Dim intCI As Integer = 0
            Dim dr As DataRow
            Dim intRowIndex As Integer
            For intCI = 0 To dtQuotationDetails.Rows.Count - 1
                dr = dtLines.NewRow
                ' The "####.00" pattern always gives two decimals but no leading zero, for example
                ' 12.5 becomes "12.50" and 0.5 becomes ".50".
                dr("ItemDiscount") = Format(dtQuotationDetails.Rows(intCI)("ItemDiscount"), "####.00")
                dr("ItemNumber") = dtQuotationDetails.Rows(intCI)("ItemNumber")
                dr("Description") = dtQuotationDetails.Rows(intCI)("Description")
                dr("OrderTypeID") = dtQuotationDetails.Rows(intCI)("OrderTypeID")
                Try
                    ' Selecting the OrderTypeID in cmbLineOrderType gives a position that is then
                    ' used as a row index into dsoeAttributesCache.Tables(0), so the combo items
                    ' and that table's rows must be in the same order.
                    cmbLineOrderType.SelectedValue = dtQuotationDetails.Rows(intCI)("OrderTypeID")
                    intRowIndex = cmbLineOrderType.SelectedIndex
                    dr("OrderType") = dsoeAttributesCache.Tables(0).Rows(intRowIndex)("OrderType")
                Catch ex As Exception
                    ' If the ID is not in the combo, SelectedIndex is -1, Rows(-1) throws, and
                    ' this message is shown; the line is still added, just without OrderType.
                    MsgBox("Unable to find order type")
                End Try

                dr("OrderQty") = dtQuotationDetails.Rows(intCI)("OrderQty")
                dr("UnitPrice") = Format(dtQuotationDetails.Rows(intCI)("UnitPrice"), "####.00")
                ' Tags each copied line with its source quotation, for example "Quote-57" for
                ' QuotationID 57.
                dr("Notes") = "Quote-" & dgvQuotationIndex.SelectedRows(0).Cells("QuotationID").Value.ToString
                dr("UnitQty") = dtQuotationDetails.Rows(intCI)("UnitQty")
                ' Every line copied from a quote gets a fixed Leadtime of 2 and PriceType
                ' "Quotation".
                dr("Leadtime") = 2
                dr("UnitDescription") = dtQuotationDetails.Rows(intCI)("UnitDescription")
                dr("TaxCodeID") = dtQuotationDetails.Rows(intCI)("ItemTaxCodeID")
                dr("PriceType") = "Quotation"
                dtLines.Rows.Add(dr)
                ' Set inside the loop, so the label changes only when the quote has at least one
                ' line.
                lblStatus.Text = "Quote Loaded: " & dgvQuotationIndex.SelectedRows(0).Cells("QuotationID").Value.ToString
            Next
            ' Marks the added lines as unchanged in dtLines.
            dtLines.AcceptChanges()
        Catch ex As Exception
            Dim strS1 As String = Me.Title & " , Error  - unable to load quote "
            ErrorMsgWrite.WriteMsg(strS1, ex.Message, True)
        End Try
    End Sub


    ''' <summary>
    ''' Asks for OK/Cancel confirmation and then deletes the selected quote through the server.
    ''' </summary>
    Private Sub btnDeleteQuote_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvQuotationIndex.SelectedRows.Count = 0 Then Exit Sub
        Dim strS1 As String = System.Windows.Forms.MessageBox.Show("Delete Quote?", Me.Title, System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question)
        If strS1 = System.Windows.Forms.DialogResult.OK Then
            Try
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                Dim oOrderEntry As rem_gen.IorderEntry
                oOrderEntry = CType(Activator.GetObject(GetType(rem_gen.IorderEntry), locationURI), rem_gen.IorderEntry)
                ' Reuses updateQuoteName with an empty name, status 0 and 99 in the position where
                ' the other calls pass 1.
                oOrderEntry.updateQuoteName(CInt(dgvQuotationIndex.SelectedRows(0).Cells("QuotationID").Value), "", 0, 99, My.Settings.UserID, m_UserS)
                ' The local row is removed only after the server call returns; if it throws, the
                ' catch logs the error and the row stays.
                dgvQuotationIndex.Rows.RemoveAt(dgvQuotationIndex.SelectedRows(0).Index)
                dtQuotationsIndex.AcceptChanges()
                dtQuotationDetails.Clear()
                lblStatus.Text = "Order Lines: " & dtQuotationDetails.Rows.Count.ToString
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Catch ex As Exception
                Dim strS11 As String = Me.Title & " , Error  - unable to delete quote "
                ErrorMsgWrite.WriteMsg(strS11, ex.Message, True)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Needs loaded detail lines, a selected quotation and a selected account before the PDF dialog
    ''' opens.
    ''' </summary>
    Private Sub btnQuotePDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtQuotationDetails.Rows.Count = 0 Then Exit Sub
        If dgvQuotationIndex.SelectedRows.Count = 0 Then Exit Sub
        Dim intCI As Integer = cmbAccountIDs.SelectedIndex
        If intCI < 0 Then Exit Sub
        Using dlgQPDF As New frmMasQuotePDFDLG
        dlgQPDF.UserID = My.Settings.UserID
        dlgQPDF.UserS = m_UserS
        ' dtIndex is indexed by cmbAccountIDs.SelectedIndex, so the combo's order must match
        ' dtIndex's row order.
        dlgQPDF.conversionRate = CDec(dtIndex.Rows(intCI)("ConversionRate"))
        ' Copies are passed, so nothing the dialog does to these tables affects the page's own
        ' data.
        dlgQPDF.dtCadr = dtLocations.Copy
        dlgQPDF.QuotationID = CInt(dgvQuotationIndex.SelectedRows(0).Cells("QuotationID").Value)
        dlgQPDF.ShipMethodID = CInt(dgvQuotationIndex.SelectedRows(0).Cells("ShipMethodID").Value)
        dlgQPDF.dtOrderLines = dtQuotationDetails.Copy
        dlgQPDF.CustomerCurrency = CStr(dtIndex.Rows(intCI)("CurrencySymbol"))
        dlgQPDF.dsoeAttributesCache = dsoeAttributesCache.Copy
        dlgQPDF.CustomerName = CStr(dtIndex.Rows(intCI)("AccountName"))
        dlgQPDF.AccountID = CInt(dtIndex.Rows(intCI)("AccountID"))
        dlgQPDF.ShowDialog()
        If dlgQPDF.DialogResult = System.Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If
        End Using
    End Sub
#End Region

#Region "Ack region"

    ''' <summary>
    ''' Toggling between one customer and all customers reloads the acknowledged orders.
    ''' </summary>
    Private Sub chkAllCust_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        loadAckLines()
    End Sub
    Private Sub loadAckLinesDB()
        ' A customer must be selected unless all customers are requested.
        Dim intCIKey As Integer = cmbAccountIDs.SelectedIndex
        ' With no customer selected and all-customers unchecked, the method returns and the grid
        ' keeps its previous rows.
        If intCIKey < 0 AndAlso Not chkAllCust.IsChecked Then Exit Sub
        Try
            Dim intAccountID As Integer
            If chkAllCust.IsChecked.GetValueOrDefault = True Then
                ' Account ID 0 is what this method sends when all customers are requested.
                intAccountID = 0
            Else
                intAccountID = CInt(dtIndex.Rows(intCIKey)("AccountID"))
            End If

            Dim oOrderEntry As rem_gen.IorderEntry
            oOrderEntry = CType(Activator.GetObject(GetType(rem_gen.IorderEntry), locationURI), rem_gen.IorderEntry)
            ' The returned data is bound straight to the grid. Errors are caught here, so
            ' loadAckLines carries on with whatever rows the grid already held.
            dgvAcknowledgedOrders.DataSource = oOrderEntry.oeAckOrdersload(intAccountID, "all", My.Settings.UserID, m_UserS)
        Catch ex As Exception
            Dim strS3 As String = Me.Title & " , Error  - unable to load ack lines DB"
            ErrorMsgWrite.WriteMsg(strS3, ex.Message, True)
        End Try
    End Sub
    ''' <summary>
    ''' Adds up the net value of every grid row as OrderQty × UnitPrice × (1 − Discount/100) and
    ''' shows it in lblStatus with a currency symbol. Example: qty 3, price 10.00 and discount 20
    ''' give 3 × 10 × 0.8 = 24.00.
    ''' </summary>
    Private Function findTotalAckValue() As Decimal
        Dim strS2 As String = ""
        Dim intI As Integer
        Dim decTotal As Decimal
        For intI = 0 To dgvAcknowledgedOrders.Rows.Count - 1
            ' The cell values are Objects multiplied late-bound, so they must hold numeric values
            ' or this throws.
            decTotal = CDec(dgvAcknowledgedOrders.Rows(intI).Cells("OrderQty").Value * dgvAcknowledgedOrders.Rows(intI).Cells("UnitPrice").Value * (1.0 - (dgvAcknowledgedOrders.Rows(intI).Cells("Discount").Value / 100.0)) + decTotal)
        Next
        intI = cmbAccountIDs.SelectedIndex
        ' IsChecked is a nullable Boolean. A null state makes the comparison Nothing, which If
        ' treats as false, so the all-customers text is used.
        If chkAllCust.IsChecked = False Then
            ' For a single customer, the currency symbol comes from that account's dtIndex row.
            strS2 = "Order Net value: " + dtIndex.Rows(intI)("CurrencySymbol") + " " + decTotal.ToString("N2")
        Else
            strS2 = "All Customers  Order Net value: " & My.Settings.CurrencySymbol & " " & decTotal.ToString("N2")
        End If
        lblStatus.Text = strS2
        Return decTotal
    End Function
    ''' <summary>
    ''' Reloads the acknowledged orders, then adjusts the grid for what was returned. Returns False
    ''' only when an exception reaches its own catch block.
    ''' </summary>
    Private Function loadAckLines() As Boolean
        Try
            loadAckLinesDB()

            Dim intI As Integer
            Dim bContract As Boolean = False
            Dim bCustomer As Boolean = False

            For intI = 0 To dgvAcknowledgedOrders.Rows.Count - 1
                ' Comparing to "" with > is true for any non-empty text, so one filled value in
                ' any row is enough to show the column.
                If dgvAcknowledgedOrders.Rows(intI).Cells("CustomerRef").Value > "" Then
                    bCustomer = True
                End If
                If dgvAcknowledgedOrders.Rows(intI).Cells("ContractNo").Value > "" Then
                    bContract = True
                End If
                If CBool(dgvAcknowledgedOrders.Rows(intI).Cells("NonStock").Value) Then
                    ' Setting ErrorText shows the grid's error icon on the Description cell, with
                    ' "service order" as its tooltip, for NonStock rows.
                    dgvAcknowledgedOrders.Rows(intI).Cells("Description").ErrorText = "service order"
                End If
            Next
            If chkAllCust.IsChecked.GetValueOrDefault = True Then
                ' The Customer column is needed only when rows from several customers can appear.
                dgvAcknowledgedOrders.Columns("Customer").Visible = True
            Else
                dgvAcknowledgedOrders.Columns("Customer").Visible = False
            End If

            If bCustomer = True Then
                dgvAcknowledgedOrders.Columns("CustomerRef").Visible = True
            Else
                dgvAcknowledgedOrders.Columns("CustomerRef").Visible = False
            End If
            If bContract = True Then
                dgvAcknowledgedOrders.Columns("ContractNo").Visible = True
            Else
                dgvAcknowledgedOrders.Columns("ContractNo").Visible = False
            End If

            dgvAcknowledgedOrders.Columns("DateRaised").Visible = False
            ' The total and the edit fields are refreshed after every reload, so they always match
            ' the rows now shown.
            findTotalAckValue()
            setAckTextPosition()
        Catch ex As Exception
            Dim strS3 As String = Me.Title & " , Error  - unable to load ack lines "
            ErrorMsgWrite.WriteMsg(strS3, ex.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Steps the acknowledgement selection up one row by moving CurrentCell to column 1 of the
    ''' previous row, then refreshes the edit fields.
    ''' </summary>
    Private Sub btnPrevAck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvAcknowledgedOrders.SelectedRows.Count > 0 Then
            If dgvAcknowledgedOrders.SelectedRows(0).Index > 0 Then
                dgvAcknowledgedOrders.CurrentCell = dgvAcknowledgedOrders.Rows(dgvAcknowledgedOrders.CurrentCell.RowIndex - 1).Cells(1)
                setAckTextPosition()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Steps the selection down one row unless the last row is already selected.
    ''' </summary>
    Private Sub btnNextAck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvAcknowledgedOrders.SelectedRows.Count > 0 Then
            If dgvAcknowledgedOrders.SelectedRows(0).Index < dgvAcknowledgedOrders.Rows.Count - 1 Then
                dgvAcknowledgedOrders.CurrentCell = dgvAcknowledgedOrders.Rows(dgvAcknowledgedOrders.CurrentCell.RowIndex + 1).Cells(1)
                setAckTextPosition()
            End If
        End If
    End Sub

    Private Sub dgvAcknowledgedOrders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgvAcknowledgedOrders.Click
        setAckTextPosition()
    End Sub
    Private Sub dgvAcknowledgedOrders_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvAcknowledgedOrders.Sorted
        setAckTextPosition()
    End Sub

    ''' <summary>
    ''' Fills the edit controls from the selected acknowledged row. The fields are blanked first, so
    ''' with no selection they stay empty and the label reads "Row 0 of N".
    ''' </summary>
    Private Sub setAckTextPosition()
        Try
            txtReqDateHHMM.Text = ""
            txtAckQty.Text = ""
            txtSelAckWorkOrderID.Text = "Selected WorkOrder"
            Dim intRowIndex As Integer = -1
            If dgvAcknowledgedOrders.SelectedRows.Count > 0 Then intRowIndex = dgvAcknowledgedOrders.SelectedRows(0).Index
            ' Example: the third row (index 2) of 5 selected gives "Row 3 of 5".
            lblAckIndex.Text = "Row " & (intRowIndex + 1).ToString & " of " & dgvAcknowledgedOrders.Rows.Count.ToString
            If intRowIndex < 0 Then Exit Sub
            txtSelAckWorkOrderID.Text = "Work Order: " & dgvAcknowledgedOrders.SelectedRows(0).Cells("WorkOrderID").Value.ToString
            txtAckQty.Text = dgvAcknowledgedOrders.SelectedRows(0).Cells("OrderQty").Value
            ' DateRequired must parse as a date. If it does not, the outer catch logs the error
            ' and the remaining fields stay unfilled.
            DateTimeReqDate.Value = Date.Parse(dgvAcknowledgedOrders.SelectedRows(0).Cells("DateRequired").Value)
            Try
                ' An AckDate that is missing or cannot be parsed falls back to the required date
                ' instead of failing.
                DateTimeAckDate.Value = Date.Parse(dgvAcknowledgedOrders.SelectedRows(0).Cells("AckDate").Value)
            Catch
                DateTimeAckDate.Value = DateTimeReqDate.Value
            End Try
            ' The HH:MM text for the required date is built from the hour and minute of the parsed
            ' DateRequired value.
            txtReqDateHHMM.Text = SharedFunctions.timeCorrector.hhmmComponent(Date.Parse(dgvAcknowledgedOrders.SelectedRows(0).Cells("DateRequired").Value).Hour, Date.Parse(dgvAcknowledgedOrders.SelectedRows(0).Cells("DateRequired").Value).Minute)
            txtAckDateHHMM.Text = SharedFunctions.timeCorrector.hhmmComponent(DateTimeAckDate.Value.Hour, DateTimeAckDate.Value.Minute)
        Catch ex As Exception
            Dim strS6 As String = Me.Title & " , Error  - unable to read ack order line "
            ErrorMsgWrite.WriteMsg(strS6, ex.Message, True)
        End Try
    End Sub
    Private Sub btnChangeAckDateReq_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dgvAcknowledgedOrders.SelectedRows.Count = 0 Then Exit Sub
        updateAckDetails()
    End Sub
    ''' <summary>
    ''' Checks the quantity and the time text, marks bad fields in yellow with a tooltip, and only
    ''' if both pass sends the new required date and quantity for the selected work order to the
    ''' server.
    ''' </summary>
    Private Sub updateAckDetails()
        Dim bOK As Boolean = True
        ' Both backgrounds are reset first, so marks from an earlier failed attempt disappear once
        ' a field is valid.
        txtAckQty.Background = System.Windows.Media.Brushes.White
        txtReqDateHHMM.Background = System.Windows.Media.Brushes.White
        If WholeNumber.valid(txtAckQty.Text) = False Then
            txtAckQty.ToolTip = "Enter a whole number. e.g.(1,2,3..)"
            txtAckQty.Background = System.Windows.Media.Brushes.Yellow
            bOK = False
        End If
        ' Whitespace is removed before the 24-hour check, so a value typed with spaces is judged,
        ' and saved, without them.
        txtReqDateHHMM.Text = StripWhiteSpace.stripped(txtReqDateHHMM.Text)
        If verifyTime.is24HrFormat(txtReqDateHHMM.Text) = False Then
            txtReqDateHHMM.ToolTip = "Enter a time in a 24 hr format."
            txtReqDateHHMM.Background = System.Windows.Media.Brushes.Yellow
            bOK = False
        End If
        ' Both checks run before this exit, so two bad fields are flagged together.
        If bOK = False Then Exit Sub
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Try
            Dim oOrderEntry As rem_gen.IorderEntry
            oOrderEntry = CType(Activator.GetObject(GetType(rem_gen.IorderEntry), locationURI), rem_gen.IorderEntry)
            ' The grid cells are changed before the server call, so if that call throws, the grid
            ' keeps the edited values and the "modified" mark.
            dgvAcknowledgedOrders.SelectedRows(0).Cells("DateRequired").Value = cmbDate.InPutValues(DateTimeReqDate.Value, txtReqDateHHMM.Text)
            dgvAcknowledgedOrders.SelectedRows(0).Cells("OrderQty").Value = txtAckQty.Text
            ' The "modified" ErrorText adds an error icon to the work order cell, showing which
            ' rows were edited.
            dgvAcknowledgedOrders.SelectedRows(0).Cells("WorkOrderID").ErrorText = "modified"
            Dim oWorkOrderData As New rem_gen.plantWRCdata
            ' The server request carries the work order ID in strEntity, the combined date and
            ' time in Date1, and the quantity in intEntity.
            oWorkOrderData.strEntity = dgvAcknowledgedOrders.SelectedRows(0).Cells("WorkOrderID").Value
            oWorkOrderData.Date1 = cmbDate.InPutValues(DateTimeReqDate.Value, txtReqDateHHMM.Text)
            oWorkOrderData.intEntity = txtAckQty.Text
            oOrderEntry.oeAckOrdersUpdate(oWorkOrderData, My.Settings.UserID, m_UserS)
            ' The total is recalculated because the quantity of the row may have changed.
            findTotalAckValue()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Catch ex As Exception
            Dim strS2 As String = Me.Title & " , Error  -unable to update Acknowledged details "
            ErrorMsgWrite.WriteMsg(strS2, ex.Message, True)
        End Try
    End Sub
#End Region

End Class
