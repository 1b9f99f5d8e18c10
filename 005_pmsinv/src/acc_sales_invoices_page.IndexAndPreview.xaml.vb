' Builds the preview side of a sales invoice page from shipping references fetched through a
' remote rem_gen.Isj object, then shows the lines and totals for the reference the user picks.
' loadPage calls loadShippingRefs, which fills dtShippingRef only while it is empty and derives
' dtShippingIndex (one row per run of AddressID). It then binds bindingIndex to dtShippingIndex,
' and indexBinding rebuilds dtShippingCombo for the current index row. A combo selection runs
' loadInvoice, then loadLines, then linesTotals. loadLines either replaces dtPreview or, when
' chkcmbShipping is checked, appends the reference's lines to it. The lf field is set to 0 while
' the combo's table is rewritten, so loadInvoice and loadLines stop early, and it is set back to 1
' afterwards.
Imports System.Data.SqlClient
Imports rem_gen
Imports System.Web
Imports System.Windows.Forms

Partial Public Class acc_sales_invoices_page
    Inherits System.Windows.Controls.Page


    ''' <summary>
    ''' Sets up dgvPreview's look and adds every column it shows. Each column's Name is the key that
    ''' loadLines and linesTotals use in Columns(...) and Cells(...) lookups. Each call appends the
    ''' whole column set again.
    ''' </summary>
    Private Sub setdgvPreview_Style()

        With dgvPreview

            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .ForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
            .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue

            ' With auto-generation off, only the columns added below appear, whatever other
            ' columns dtPreview carries.
            .AutoGenerateColumns = False
            ' In Fill mode the width is shared in proportion to FillWeight. For example,
            ' Description (105) gets about 1.9 times the width of Qty (55).
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            ' Editing is allowed at grid level, but each column sets its own ReadOnly, so only
            ' UnitPrice and ItemDiscount can be edited.
            .ReadOnly = False

            'row header
            .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue

            'col header
            .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
            ' DataPropertyName binds each column to the dtPreview column of the same name, and
            ' Name is set to the same text so later lookups by name work.
            Dim olColWOID As New DataGridViewTextBoxColumn
            olColWOID.DataPropertyName = "WorkOrderID"
            olColWOID.Name = "WorkOrderID"
            olColWOID.ReadOnly = True
            olColWOID.HeaderText = "WorkOrderID"
            olColWOID.FillWeight = 80
            .Columns.Add(olColWOID)

            Dim olColCustRef As New DataGridViewTextBoxColumn
            olColCustRef.DataPropertyName = "CustomerRef"
            olColCustRef.Name = "CustomerRef"
            olColCustRef.ReadOnly = True
            olColCustRef.HeaderText = "Cust. Ref"
            olColCustRef.FillWeight = 85
            .Columns.Add(olColCustRef)

            Dim olColItemNumber As New DataGridViewTextBoxColumn
            olColItemNumber.DataPropertyName = "ItemNumber"
            olColItemNumber.Name = "ItemNumber"
            olColItemNumber.ReadOnly = True
            olColItemNumber.HeaderText = "ItemNumber"
            olColItemNumber.FillWeight = 95
            .Columns.Add(olColItemNumber)

            Dim olColDescription As New DataGridViewTextBoxColumn
            olColDescription.DataPropertyName = "Description"
            olColDescription.Name = "Description"
            olColDescription.ReadOnly = True
            olColDescription.HeaderText = "Description"
            olColDescription.FillWeight = 105
            .Columns.Add(olColDescription)

            Dim olColCont As New DataGridViewTextBoxColumn
            olColCont.DataPropertyName = "ContractNo"
            olColCont.Name = "ContractNo"
            olColCont.ReadOnly = True
            olColCont.HeaderText = "ContractNo"
            olColCont.FillWeight = 75
            .Columns.Add(olColCont)

            Dim olColOrderQty As New DataGridViewTextBoxColumn
            olColOrderQty.DataPropertyName = "OrderQty"
            olColOrderQty.Name = "OrderQty"
            olColOrderQty.ReadOnly = True
            olColOrderQty.HeaderText = "Qty"
            olColOrderQty.FillWeight = 55
            .Columns.Add(olColOrderQty)

            Dim olColUnitPrice As New DataGridViewTextBoxColumn
            olColUnitPrice.DataPropertyName = "UnitPrice"
            olColUnitPrice.Name = "UnitPrice"
            olColUnitPrice.ReadOnly = False
            olColUnitPrice.HeaderText = "UnitPrice"
            olColUnitPrice.FillWeight = 70
            .Columns.Add(olColUnitPrice)

            Dim olColDisc As New DataGridViewTextBoxColumn
            olColDisc.DataPropertyName = "ItemDiscount"
            olColDisc.Name = "ItemDiscount"
            olColDisc.ReadOnly = False
            olColDisc.HeaderText = "Discount %"
            olColDisc.FillWeight = 75
            .Columns.Add(olColDisc)

            Dim olColOrderType As New DataGridViewTextBoxColumn
            olColOrderType.DataPropertyName = "OrderType"
            olColOrderType.Name = "OrderType"
            olColOrderType.ReadOnly = True
            olColOrderType.HeaderText = "OrderType"
            olColOrderType.FillWeight = 75
            .Columns.Add(olColOrderType)

            ' loadLines shows or hides this column and ItemTaxRate, depending on isSingleRate.
            Dim olColItemCode As New DataGridViewTextBoxColumn
            olColItemCode.DataPropertyName = "ItemTaxCode"
            olColItemCode.Name = "ItemTaxCode"
            olColItemCode.ReadOnly = True
            olColItemCode.HeaderText = "Item Code"
            olColItemCode.FillWeight = 65
            .Columns.Add(olColItemCode)

            Dim olColRate As New DataGridViewTextBoxColumn
            olColRate.DataPropertyName = "ItemTaxRate"
            olColRate.Name = "ItemTaxRate"
            olColRate.ReadOnly = True
            olColRate.HeaderText = "Item Rate"
            olColRate.FillWeight = 75
            .Columns.Add(olColRate)

            ' ShipMethod, DateShipped and ShipmentCharges are hidden but kept in the grid, because
            ' linesTotals reads their values from the selected row's cells.
            Dim olColShipMethod As New DataGridViewTextBoxColumn
            olColShipMethod.DataPropertyName = "ShipMethod"
            olColShipMethod.Name = "ShipMethod"
            olColShipMethod.Visible = False
            .Columns.Add(olColShipMethod)

            Dim olColDS As New DataGridViewTextBoxColumn
            olColDS.DataPropertyName = "DateShipped"
            olColDS.Name = "DateShipped"
            olColDS.Visible = False
            .Columns.Add(olColDS)

            Dim olColSC As New DataGridViewTextBoxColumn
            olColSC.DataPropertyName = "ShipmentCharges"
            olColSC.Name = "ShipmentCharges"
            olColSC.Visible = False
            .Columns.Add(olColSC)

        End With

    End Sub

#Region "indexNavigation"
    ''' <summary>
    ''' Resets the preview labels and rebuilds dtShippingCombo from dtShippingRef for the index row
    ''' at bindingIndex.Position. It returns False on a read error. When the position is negative,
    ''' no row is read and execution reaches End Function, which returns the Boolean default, False.
    ''' </summary>
    Private Function indexBinding() As Boolean

        chkCreditBalanceApply.IsChecked = True
        chkcmbShipping.IsChecked = False
        fullPath = ""
        txtCaptionText.Text = "Preview"
        lblAddress.Text = "Address:"
        lblShipMethod.Text = "Ship Method:"
        lblBalance.Text = "Balance:"
        lblPDFfilename.Text = "pdf filename"

        ' This count still reflects the old contents of dtShippingCombo. It is replaced with the
        ' new count once the table is rebuilt below.
        lblShippingReference.Text = "Shipping References: " & dtShippingCombo.Rows.Count.ToString

        ' lf stays 0 while the combo's table is cleared and its ItemsSource detached, so any
        ' selection change raised meanwhile makes loadInvoice return without loading lines.
        lf = 0
        dtShippingCombo.Clear()
        cmbShippingRefs.ItemsSource = Nothing
        lf = 1

        Dim currentRow As Integer = bindingIndex.Position
        ' Position is zero-based, so position 0 of a 5-row index reads "Row 1 of 5".
        lblRowCount.Text = "Row " & (currentRow + 1).ToString & " of " & dtShippingIndex.Rows.Count.ToString

        If currentRow >= 0 Then
            Try
                txtAccountID.Text = "Account No: " & dtShippingIndex.Rows.Item(currentRow).Item("AccountID").ToString
                txtAccountName.Text = CStr("Name: " + dtShippingIndex.Rows.Item(currentRow).Item("AccountName"))

                Dim convText As String = ""
                ' The rate is shown only when the account's currency differs from
                ' My.Settings.CurrencyID. "####.0000" renders 1.2 as "1.2000".
                If dtShippingIndex.Rows(currentRow).Item("CurrencyID") <> My.Settings.CurrencyID Then convText = " Conversion Rate: " & Format(dtShippingIndex.Rows.Item(currentRow).Item("ConversionRate"), "####.0000")

                lblBalance.Text = dtShippingIndex.Rows.Item(currentRow).Item("CurrencySymbol") + convText
                lblShipmentCharges.Text = "Shipment Charges  " + dtShippingIndex.Rows.Item(currentRow).Item("CurrencySymbol")
                lblTotalValue.Text = "Total Value  " + dtShippingIndex.Rows.Item(currentRow).Item("CurrencySymbol")

                Dim drIndex As DataRow

                ' The whole of dtShippingRef is scanned, because each index row stands for one
                ' AccountID/AddressID pair and the combo must list every shipping reference for
                ' that pair.
                For i As Integer = 0 To dtShippingRef.Rows.Count - 1
                    If dtShippingIndex.Rows.Item(currentRow).Item("AccountID") = dtShippingRef.Rows.Item(i).Item("AccountID") Then
                        If dtShippingIndex.Rows.Item(currentRow).Item("AddressID") = dtShippingRef.Rows.Item(i).Item("AddressID") Then

                            drIndex = dtShippingCombo.NewRow
                            drIndex("ShippingRefNo") = dtShippingRef.Rows.Item(i).Item("ShippingRefNo")
                            ' Invoiced 0 gives Loaded 0 and the plain label. Invoiced 1 gives
                            ' Loaded 99 and a label such as "No: 1042 Invoiced". loadLines refuses
                            ' Loaded 99 entries and resetComboBox leaves them untouched. Any other
                            ' Invoiced value still adds the row, with Loaded and Both left unset.
                            If dtShippingRef.Rows.Item(i).Item("Invoiced") = 0 Then
                                drIndex("Loaded") = 0
                                drIndex("Both") = "No: " & CStr(dtShippingRef.Rows.Item(i).Item("ShippingRefNo"))
                            ElseIf dtShippingRef.Rows.Item(i).Item("Invoiced") = 1 Then
                                drIndex("Loaded") = 99
                                drIndex("Both") = "No: " & CStr(dtShippingRef.Rows.Item(i).Item("ShippingRefNo")) & " Invoiced"
                            End If
                            dtShippingCombo.Rows.Add(drIndex)
                        End If
                    End If
                Next
                dtShippingCombo.AcceptChanges()

                ' SelectedValuePath makes SelectedValue the reference number that loadLines passes
                ' to loadShippingRefDetails, while Both is only the display text.
                cmbShippingRefs.SelectedValuePath = "ShippingRefNo"
                cmbShippingRefs.DisplayMemberPath = "Both"
                cmbShippingRefs.ItemsSource = dtShippingCombo.DefaultView
                lblShippingReference.Text = "Shipping References: " & dtShippingCombo.Rows.Count.ToString

                ' Selecting the first entry raises the combo's SelectionChanged event with lf
                ' already back at 1, so loadInvoice, if reached, does not stop at its lf check.
                If cmbShippingRefs.Items.Count > 0 Then cmbShippingRefs.SelectedIndex = 0
            Catch ex As Exception
                Dim strX As String = Title & ",  Error - unable to read shipping index details. "
                ErrorMsgWrite.WriteMsg(strX, ex.Message, True)
                Return False
            End Try
            Return True
        End If
    End Function

    ''' <summary>
    ''' Moving Position and then calling indexBinding rebuilds the shipping-reference list for the
    ''' newly current account/address row.
    ''' </summary>
    Private Sub btnIndexPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bindingIndex.Position -= 1
        If Not indexBinding() Then Exit Sub
    End Sub

    Private Sub btnIndexNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bindingIndex.Position += 1
        If Not indexBinding() Then Exit Sub

    End Sub

    ''' <summary>
    ''' Both guards prevent reading a row from an empty index. The dialog receives the current row's
    ''' account id, name and currency symbol, and it is disposed once its modal ShowDialog returns.
    ''' </summary>
    Private Sub btnEditContracts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtShippingIndex.Rows.Count = 0 Then Exit Sub
        Dim currentRow As Integer = bindingIndex.Position
        If currentRow < 0 Then Exit Sub

        Dim f As frmcuContractsDLG
        f = New frmcuContractsDLG

        With f
            .UserID = My.Settings.UserID
            .UserS = m_UserS
            .AccountID = CInt(dtShippingIndex.Rows.Item(currentRow).Item("AccountID"))
            .Text = CStr(dtShippingIndex.Rows.Item(currentRow).Item("AccountName"))
            .dgCurrentContracts.CaptionText = "Current Contracts"
            .CurrencySymbol = CStr(dtShippingIndex.Rows.Item(currentRow).Item("CurrencySymbol"))
            .ShowDialog()
            .Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Same guards as the contracts button. The account id and name come from the current index
    ''' row, and EntityType is passed as 3 unchanged.
    ''' </summary>
    Private Sub btnModifyAddresses_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dtShippingIndex.Rows.Count = 0 Then Exit Sub
        Dim currentRow As Integer = bindingIndex.Position
        If currentRow < 0 Then Exit Sub

        Dim f As frmAdrDetailsDLG
        f = New frmAdrDetailsDLG

        With f
            .UserID = My.Settings.UserID
            .UserS = m_UserS
            .AccountID = CInt(dtShippingIndex.Rows.Item(currentRow).Item("AccountID"))
            .AccountName = CStr(dtShippingIndex.Rows.Item(currentRow).Item("AccountName"))
            .EntityType = 3
            .ShowDialog()
            .Dispose()
        End With
    End Sub

#End Region

    Private Sub loadPage()
        loadShippingRefs()  'get loaded shipping refs
        lblShippingReference.Foreground = System.Windows.Media.Brushes.DarkBlue
        ' Runs after loadShippingRefs, so an empty dtShippingRef overwrites whatever text
        ' indexBinding put in this label and colours it red.
        If dtShippingRef.Rows.Count = 0 Then
            lblShippingReference.Foreground = System.Windows.Media.Brushes.Red
            lblShippingReference.Text = "No shipments waiting to be invoiced."
        End If

    End Sub


    Private Sub cmbShippingRefs_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        loadInvoice()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' linesTotals runs only when loadLines returns True: a new load, or a reference already loaded
    ''' in combine mode. An invoiced entry, a guard exit or an error leaves the fields as loadLines
    ''' cleared them.
    ''' </summary>
    Private Sub loadInvoice()

        If lf = 0 Then Exit Sub


        If Not loadLines() Then Exit Sub
        linesTotals()
        txtCaptionText.Text = "Preview"

    End Sub

    Private Sub loadShippingRefs()
        'get loaded shipping refs:
        Try
            ' The remote fetch and the index build happen only while dtShippingRef is empty, so
            ' later calls leave both tables as they are.
            If dtShippingRef.Rows.Count = 0 Then
                dtShippingIndex.Clear()

                ' Activator.GetObject returns a proxy for the remote object at locationURI. Copy
                ' keeps a local table separate from the one returned.
                Dim Isj As rem_gen.Isj = CType(Activator.GetObject(GetType(rem_gen.Isj), locationURI), rem_gen.Isj)
                dtShippingRef = Isj.loadShippingRefs(My.Settings.UserID, m_UserS).Copy

                Dim dr As DataRow, x As Integer, adr As Integer

                ' adr starts at 0, and an index row is added whenever a row's AddressID differs
                ' from the previous row's. AddressIDs 7,7,9,7 therefore give three index rows (7,
                ' 9, 7), and a first row whose AddressID is 0 adds none.
                adr = 0
                x = 0
                For i As Integer = 0 To dtShippingRef.Rows.Count - 1 '<=load shippingIndex table
                    If adr <> dtShippingRef.Rows.Item(i).Item("AddressID") Then
                        dr = dtShippingIndex.NewRow
                        dr("AccountID") = dtShippingRef.Rows.Item(i).Item("AccountID")
                        dr("AccountName") = dtShippingRef.Rows.Item(i).Item("AccountName")
                        dr("CurrencyID") = dtShippingRef.Rows.Item(i).Item("CurrencyID")
                        dr("CurrencySymbol") = dtShippingRef.Rows.Item(i).Item("CurrencySymbol")
                        dr("TaxCodeID") = dtShippingRef.Rows.Item(i).Item("TaxCodeID")
                        dr("AddressID") = dtShippingRef.Rows.Item(i).Item("AddressID")
                        dr("ConversionRate") = dtShippingRef.Rows.Item(i).Item("ConversionRate")
                        dtShippingIndex.Rows.Add(dr)
                    End If
                    adr = CInt(dtShippingRef.Rows.Item(i).Item("AddressID"))
                Next
                dtShippingIndex.AcceptChanges()

                ' SortTable sorts on column 0 and its result replaces dtShippingIndex. Binding
                ' happens after the sort, so positions follow the sorted order.
                dtShippingIndex = SharedFunctions.tableSort.SortTable(dtShippingIndex, 0, True, Nothing)
                bindingIndex.DataSource = dtShippingIndex

                If Not indexBinding() Then Exit Sub
            End If
        Catch ex As Exception
            Dim sMessageString As String = CType(Title + ",  Error - unable to load shipping index. ", String)
            ErrorMsgWrite.WriteMsg(sMessageString, ex.Message, True)
        End Try
    End Sub

    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        findIndex()
        ShippingRefIndexFocus()

    End Sub
    ''' <summary>
    ''' The search text is whatever txtAccountName holds, which indexBinding fills as "Name: " plus
    ''' the account name unless the user has typed over it.
    ''' </summary>
    Private Sub findIndex()
        Dim itemNo As String = ""
        itemNo = txtAccountName.Text  'itemNo is  search value

        Dim idx As Integer = 0

        Dim currIndex As Integer = bindingIndex.Position
        Dim found As Integer = SharedFunctions.IndexSearch.indexSearch(itemNo, dtShippingIndex, bindingIndex.Position, idx)
        ' A negative search result keeps the position the index had before the search, so a failed
        ' find only rebinds the current row.
        If found < 0 Then found = currIndex
        bindingIndex.Position = found

        If Not indexBinding() Then Exit Sub
        ShippingRefIndexFocus()
    End Sub
    Private Sub ShippingRefIndexFocus()
        txtAccountName.Focus()
    End Sub

    ''' <summary>
    ''' Unchecking combine mode clears the accumulated preview. resetComboBox restores every
    ''' non-invoiced entry to unloaded, and lf is held at 0 so the combo edits trigger no reload.
    ''' </summary>
    Private Sub chkcmbShipping_Click(sender As Object, e As EventArgs)
        'check you have not zombied the main combo box
        If chkcmbShipping.IsChecked = False Then
            lf = 0
            resetComboBox()
            dtPreview.Clear()
            dtInvoiceTaxCodes.Clear()
            clearfields()
            lf = 1
        End If
    End Sub

    ''' <summary>
    ''' Loads the selected reference's lines into dtPreview and binds the grid. Each Exit Function
    ''' returns the Boolean default, False, just like the explicit Return False for invoiced
    ''' entries.
    ''' </summary>
    Private Function loadLines() As Boolean

        Try
            Dim currRow As Integer = bindingIndex.Position
            If currRow < 0 Then Exit Function

            If lf = 0 Then Exit Function

            clearfields()
            dtInvoiceTaxCodes.Clear()

            Dim Isj As rem_gen.Isj = CType(Activator.GetObject(GetType(rem_gen.Isj), locationURI), rem_gen.Isj)
            Dim cmbindex As Integer = cmbShippingRefs.SelectedIndex
            If cmbindex < 0 Then Exit Function
            ' Entries marked 99 came from Invoiced = 1 in indexBinding, and their lines are never
            ' fetched.
            If dtShippingCombo.Rows.Item(cmbindex).Item("Loaded") = 99 Then Return False  'jump do do not load invoiced refs

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            ' In single mode, all other entries are first reset to unloaded, then dtPreview is
            ' replaced with only this reference's lines.
            If chkcmbShipping.IsChecked = False Then
                resetComboBox()

                dtPreview.Clear()
                dtPreview = Isj.loadShippingRefDetails(CStr(cmbShippingRefs.SelectedValue), My.Settings.UserID, m_UserS).Copy
                ' dtShippingCombo backs the combo's ItemsSource, so lf is held at 0 while its row
                ' is relabelled as " Loaded" and marked 1.
                lf = 0
                dtShippingCombo.Rows.Item(cmbindex).Item("Both") = "No: " & CStr(cmbShippingRefs.SelectedValue) + " Loaded"
                dtShippingCombo.Rows.Item(cmbindex).Item("Loaded") = 1
                dtShippingCombo.AcceptChanges()
                lf = 1
            Else

                ' In combine mode, an entry already marked 1 returns True without importing again,
                ' which keeps its lines from being added twice.
                If dtShippingCombo.Rows.Item(cmbindex).Item("Loaded") = 1 Then Return True 'jump if already loaded
                Dim dtTemp As New DataTable
                dtTemp = Isj.loadShippingRefDetails(CStr(cmbShippingRefs.SelectedValue), My.Settings.UserID, m_UserS).Copy

                ' Shipment charges add up on dtPreview's first row only: 12.50 there plus 7.25
                ' from the new reference leaves 19.75. When dtPreview is empty, the imported rows
                ' bring their own charges.
                If dtPreview.Rows.Count > 0 Then dtPreview.Rows(0).Item("ShipmentCharges") = dtPreview.Rows(0).Item("ShipmentCharges") + dtTemp.Rows(0).Item("ShipmentCharges")
                For Each dr As DataRow In dtTemp.Rows
                    dtPreview.ImportRow(dr)
                Next
                dtPreview.AcceptChanges()

                lf = 0

                dtShippingCombo.Rows.Item(cmbindex).Item("Both") = "No: " & CStr(cmbShippingRefs.SelectedValue) + " Loaded"
                dtShippingCombo.Rows.Item(cmbindex).Item("Loaded") = 1
                dtShippingCombo.AcceptChanges()
                lf = 1
            End If

            dtPreview.Columns("ShipmentCharges").ColumnMapping = MappingType.Hidden
            dtPreview.Columns("TransactionID").ColumnMapping = MappingType.Hidden
            dtPreview.Columns("DateShipped").ColumnMapping = MappingType.Hidden
            dtPreview.Columns("ItemTaxCodeID").ColumnMapping = MappingType.Hidden
            dtPreview.Columns("ShipMethod").ColumnMapping = MappingType.Hidden


            ' With a single tax rate, the per-item tax code and rate columns are hidden. Otherwise
            ' both grid columns are made visible again.
            If isSingleRate() Then
                dtPreview.Columns("ItemTaxCode").ColumnMapping = MappingType.Hidden
                dtPreview.Columns("ItemTaxRate").ColumnMapping = MappingType.Hidden
                dgvPreview.Columns("ItemTaxRate").Visible = False
                dgvPreview.Columns("ItemTaxCode").Visible = False
            Else
                dgvPreview.Columns("ItemTaxRate").Visible = True
                dgvPreview.Columns("ItemTaxCode").Visible = True
            End If
            dtPreview.AcceptChanges()

            dgvPreview.DataSource = dtPreview

            loadAccountBalance()

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Return True
        Catch ex As Exception
            Dim strx As String = Title + ",  Error - unable to load shipment details for verification."
            ErrorMsgWrite.WriteMsg(strx, ex.Message, True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Relabels every entry except invoiced ones (Loaded 99) back to the plain form, so "No: 1042
    ''' Loaded" becomes "No: 1042" with Loaded 0. lf is held at 0 so these edits load nothing.
    ''' </summary>
    Private Sub resetComboBox()
        'reset combo box - if necessary
        lf = 0
        For i As Integer = 0 To dtShippingCombo.Rows.Count - 1
            If dtShippingCombo.Rows.Item(i).Item("Loaded") <> 99 Then
                dtShippingCombo.Rows.Item(i).Item("Both") = "No: " & CStr(dtShippingCombo.Rows.Item(i).Item("ShippingRefNo"))
                dtShippingCombo.Rows.Item(i).Item("Loaded") = 0
            End If
        Next
        dtShippingCombo.AcceptChanges()
        lf = 1
    End Sub

    ''' <summary>
    ''' Fills the totals panel from the grid's first selected row and the helper sums. Net, discount
    ''' and tax come from returnNetValue, returnTotalDiscount and getTaxes, and each call first
    ''' blanks the fields through clearfields.
    ''' </summary>
    Private Sub linesTotals()
        clearfields()

        Try

            Dim currRow As Integer = bindingIndex.Position
            If currRow < 0 Then Exit Sub

            Dim curr As String = CStr(dtShippingIndex.Rows.Item(currRow).Item("CurrencySymbol"))
            txtShipmentCharges.Background = System.Windows.Media.Brushes.White

            Dim i As Integer
            ' With no selected row the method stops here, after clearfields, leaving the totals
            ' blank.
            If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
            i = dgvPreview.SelectedRows.Item(0).Index

            setLineEditTextPositions()

            lblShipMethod.Text = "Ship Method: " + dgvPreview.SelectedRows(0).Cells("ShipMethod").Value + "   Date: " + Date.Parse(CStr(dgvPreview.SelectedRows(0).Cells("DateShipped").Value)).ToShortDateString

            lblShipmentCharges.Text = "Shipping " & curr
            txtShipmentCharges.Text = dgvPreview.SelectedRows(0).Cells("ShipmentCharges").Value.ToString
            ' A zero charge is rewritten as "0.000", so the field never shows a bare 0.
            If CDbl(txtShipmentCharges.Text) = 0 Then txtShipmentCharges.Text = "0.000"

            lblNet.Text = "Net " & curr
            txtNet.Text = returnNetValue(-1).ToString("N4")

            lblTotalDiscount.Text = "Discount " & curr
            txtTotalDiscount.Text = returnTotalDiscount().ToString("N4")

            Dim taxtot As Decimal = getTaxes()
            ' Total = tax + net + shipping: 20 + 100 + 5 gives 125. It is written with CStr rather
            ' than the N4 format used for net and discount, and setOS parses it back.
            txtTotalInvoiceValue.Text = CStr(taxtot + returnNetValue(-1) + CDec(txtShipmentCharges.Text))

            lblTax.Text = "Tax " & curr
            lblTax.ToolTip = "Total Tax " & curr & " " & taxtot.ToString("N2")

            lblTotalOutstanding.Text = "Outstanding " & curr
            '<== calulated   "Outstanding " & bal - total invoice
            setOS()

            getAddress()

        Catch ex As Exception
            Dim strx As String = Title + ",  Error - unable to get lines totals."
            ErrorMsgWrite.WriteMsg(strx, ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Computes the outstanding amount from txtTotalInvoiceValue. Only when the credit option is
    ''' checked and Balance is above 0 is the balance subtracted: Balance 50 against a 120 invoice
    ''' shows 70.0000, and Balance 200 shows 0.0000. Every other case copies the invoice total.
    ''' </summary>
    Private Sub setOS()
        If chkCreditBalanceApply.IsChecked = True Then
            If Balance > 0 Then '<= credit
                Dim bal As Decimal = Balance - CDec(txtTotalInvoiceValue.Text)
                If bal < 0 Then txtOutstanding.Text = Format(Math.Abs(bal), "####.0000")
                If bal >= 0 Then txtOutstanding.Text = Format(CDbl(0), "####.0000") 'paid in full
            Else
                '<= debit or no balance
                txtOutstanding.Text = txtTotalInvoiceValue.Text '<= invoice value
            End If
        Else
            txtOutstanding.Text = txtTotalInvoiceValue.Text '<= invoice value
        End If

    End Sub

    ''' <summary>
    ''' Toggling the option recomputes only the outstanding amount from the totals already shown.
    ''' </summary>
    Private Sub chkCreditBalanceApply_Click(sender As Object, e As EventArgs)
        setOS()
    End Sub

End Class
