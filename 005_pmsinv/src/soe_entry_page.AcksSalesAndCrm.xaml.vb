' Runs the acknowledged-orders, monthly sales and contact-log panels of the order-entry page. Each
' server action builds a remote proxy with Activator.GetObject at locationURI and passes
' My.Settings.UserID and m_UserS with the call. cmbAccountIDs.SelectedIndex is shared by all
' panels as a row index into dtIndex, which supplies AccountID, AccountName and CurrencySymbol.
' The previous and next month buttons only shift a date picker, and its ValueChanged handler does
' the reload unless lf is 0. In the contact panel, loadMonthlyContact builds and binds the grid,
' and crmText is called after every selection change or edit to copy the selected row into the
' note and contact boxes.
Imports rem_gen
Imports System.Windows.Threading
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports Microsoft.Win32

Partial Public Class soe_entry_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Only the first selected row is used. The HH:MM text is validated first. The combined date
    ''' and time is then written to the grid cell, the row is flagged, and the same value is sent to
    ''' WorkOrderAckDateupdate.
    ''' </summary>
    Private Sub btnAckDateUpdate_Click(sender As Object, e As EventArgs)

        If dgvAcknowledgedOrders.SelectedRows.Count = 0 Then
            Exit Sub

        End If

        ' Resetting to white first clears the yellow highlight left by an earlier failed attempt
        ' once a valid time is entered.
        txtAckDateHHMM.Background = System.Windows.Media.Brushes.White
        ' The stripped text is written back to the box so the validator and cmbDate.InPutValues
        ' both see the same string, for example " 09:30 " becomes "09:30".
        txtAckDateHHMM.Text = SharedFunctions.StripWhiteSpace.stripped(txtAckDateHHMM.Text)

        If SharedFunctions.verifyTime.is24HrFormat(txtAckDateHHMM.Text) = False Then

            txtAckDateHHMM.ToolTip = "Enter a time in a 24 hr format."
            txtAckDateHHMM.Background = System.Windows.Media.Brushes.Yellow

            Exit Sub

        End If


        ' The cursor is reset after End Try, so it returns to Default on success and after a
        ' reported error, because the Catch does not exit the method.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Try

            ' GetObject only creates a proxy and contacts no server. An unreachable locationURI
            ' therefore surfaces as an exception at the WorkOrderAckDateupdate call, which the
            ' Catch reports.
            Dim mPlanning As IplanningUpdates = Activator.GetObject(GetType(IplanningUpdates), locationURI)

            ' The grid cell is set before the remote call, so an exception from that call is
            ' reported but the cell keeps the new value.
            dgvAcknowledgedOrders.SelectedRows(0).Cells("AckDate").Value = SharedFunctions.cmbDate.InPutValues(DateTimeAckDate.Value, txtAckDateHHMM.Text)
            ' The ErrorText makes the grid show its error glyph on the WorkOrderID cell, which
            ' serves as a visible marker that the row was edited.
            dgvAcknowledgedOrders.SelectedRows(0).Cells("WorkOrderID").ErrorText = "modified"


            ' The WorkOrderID value is put into both strEntity and JobNo, and intEntity is fixed
            ' at 1 for this call.
            Dim mFields As New rem_gen.plantWRCdata

            mFields.strEntity = dgvAcknowledgedOrders.SelectedRows(0).Cells("WorkOrderID").Value
            mFields.JobNo = dgvAcknowledgedOrders.SelectedRows(0).Cells("WorkOrderID").Value
            mFields.intEntity = 1

            ' This is recomputed from the same picker and text as the grid cell, so the server and
            ' the grid receive the same date.
            mFields.Date1 = SharedFunctions.cmbDate.InPutValues(DateTimeAckDate.Value, txtAckDateHHMM.Text)
            mPlanning.WorkOrderAckDateupdate(mFields, My.Settings.UserID, m_UserS)

        Catch ex As Exception
            ' Errors are reported with the page title as a prefix, a pattern every handler in this
            ' file repeats.
            Dim strF As String = Me.Title + " , Error  -unable to update ack date"
            ErrorMsgWrite.WriteMsg(strF, ex.Message, True)

        End Try
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' The confirmation text depends on the row's Status. On OK the server removes the order first,
    ''' and only then is the grid row dropped and the acknowledged totals recomputed.
    ''' </summary>
    Private Sub btnRemoveAckOrder_Click(sender As Object, e As EventArgs)

        If dgvAcknowledgedOrders.SelectedRows.Count = 0 Then
            Exit Sub

        End If

        Try

            Dim strQuestion As String = ""
            Dim StartOption As String
            Dim lineState As String = dgvAcknowledgedOrders.SelectedRows(0).Cells("Status").Value

            ' Only the exact string "New" gets the plain question. Any other Status value gets the
            ' stronger warning that processing may have started.
            If lineState = "New" Then
                strQuestion = "Delete Work order line?"

            End If

            If lineState <> "New" Then
                strQuestion = "Order line processing may have started . Delete anyway?"

            End If

            ' Only an OK answer proceeds. Cancel or closing the box leaves both the server and the
            ' grid untouched.
            StartOption = System.Windows.Forms.MessageBox.Show(strQuestion, Title, System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question)

            If StartOption = System.Windows.Forms.DialogResult.OK Then

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                Dim mTasks As IorderEntry = Activator.GetObject(GetType(IorderEntry), locationURI)
                mTasks.oeAckOrderRemove(dgvAcknowledgedOrders.SelectedRows(0).Cells("WorkOrderID").Value, My.Settings.UserID, m_UserS)
                ' The grid row is removed only after oeAckOrderRemove returns without throwing, so
                ' a failed remote delete leaves the row visible.
                dgvAcknowledgedOrders.Rows.RemoveAt(dgvAcknowledgedOrders.SelectedRows(0).Index)
                ' These two helpers run after the removal so they work on the reduced set of rows.
                setAckTextPosition()
                findTotalAckValue()
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            End If

        Catch ex As Exception
            Dim strF As String = Me.Title + " , Error  -unable to remove acknowledged order "
            ErrorMsgWrite.WriteMsg(strF, ex.Message, True)

        End Try


    End Sub

    ''' <summary>
    ''' Three preconditions are checked in order: an acknowledged row is selected, Show All
    ''' Customers is off, and an account is chosen. The shipping dialog is then filled with that
    ''' account's reserved lines, and the current tab is reloaded if the user confirms.
    ''' </summary>
    Private Sub btnPickNow_Click(sender As Object, e As EventArgs)
        If dgvAcknowledgedOrders.SelectedRows.Count = 0 Then
            Exit Sub

        End If

        ' Pick and ship works on one account, because loadLines needs a single AccountID from
        ' dtIndex.
        If chkAllCust.IsChecked = True Then

            System.Windows.Forms.MessageBox.Show("Show All Customers must be unchecked", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)

            Exit Sub

        End If

        ' This index is checked here because loadLines indexes dtIndex with it and does not check
        ' it itself.
        Dim intIndex As Integer = cmbAccountIDs.SelectedIndex

        If intIndex < 0 Then

            Exit Sub

        End If

        ' The Using block disposes the dialog on every exit, including the early Exit Sub when no
        ' lines are returned.
        Using frmpNow As New frmShippingDLG
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        frmpNow.UserID = My.Settings.UserID
        frmpNow.UserS = m_UserS
        frmpNow.trnType = "pos"
        ' loadLines returns an empty table both when the server finds no reserved stock (it has
        ' already shown a message) and when the load fails. Either case stops here before the
        ' dialog opens.
        frmpNow.dtLines = loadLines().Copy
        If frmpNow.dtLines.Rows.Count = 0 Then
            Exit Sub

        End If
        frmpNow.lblPrint.Text = "Pick /Shipping Note  - options"
        frmpNow.AccountName = dtIndex.Rows(intIndex)("AccountName")
        frmpNow.AccountID = dtIndex.Rows(intIndex)("AccountID")
        ' Ship method and delivery address are taken from the first line only, so every line is
        ' previewed with row 0's values.
        frmpNow.ShipMethodID = frmpNow.dtLines.Rows(0)("ShipMethodID")
        frmpNow.AddressID = frmpNow.dtLines.Rows(0)("AddressID")
        frmpNow.ShippingRefNo = "Preview"
        ' The dialog gets a copy of the attributes cache, so anything it changes does not alter
        ' this page's cache.
        frmpNow.dsoeAttributesCache = Me.dsoeAttributesCache.Copy

        frmpNow.ShowDialog()

        If frmpNow.DialogResult = System.Windows.Forms.DialogResult.OK Then

            ' The selected tab's Name is passed to loadPage, so the tab the user was on is
            ' reloaded.
            Dim tabSoe As System.Windows.Controls.TabItem = TabControl1.SelectedItem
            loadPage(tabSoe.Name.ToString)

        End If
        End Using


    End Sub
    ''' <summary>
    ''' Returns a copy of the account's order lines, or an empty table on failure, because the
    ''' return value is initialised before the Try. Callers can therefore always read Rows.Count
    ''' without a Nothing check.
    ''' </summary>
    Private Function loadLines() As DataTable

        Dim intIndex As Integer = cmbAccountIDs.SelectedIndex
        loadLines = New DataTable


        Try

            Dim mShip As Ishipping = Activator.GetObject(GetType(Ishipping), locationURI)

            ' The first argument is an empty string and the second is the AccountID from the
            ' selected dtIndex row. An index of -1 would throw here, and the Catch would turn that
            ' into the empty result.
            loadLines = mShip.OrderLines("", dtIndex.Rows(intIndex)("AccountID"), My.Settings.UserID, m_UserS).Copy
            If loadLines.Rows.Count = 0 Then
                System.Windows.Forms.MessageBox.Show("No orders have stock reserved", "Pick and Ship Now", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            Dim strF As String = Me.Title + " , Error  - unable to load order lines "
            ErrorMsgWrite.WriteMsg(strF, ex.Message, True)

        End Try

    End Function
    ''' <summary>
    ''' The previous and next buttons only change the picker value, so this handler is the single
    ''' place the sales view reloads. While lf is 0, changes are ignored.
    ''' </summary>
    Private Sub DateTimeMonthlySales_ValueChanged(sender As Object, e As EventArgs) Handles DateTimeMonthlySales.ValueChanged
        If lf = 0 Then
            Exit Sub

        End If

        loadMonthlySales()

    End Sub

    ''' <summary>
    ''' AddMonths clamps the day, so 31 March minus one month gives the last day of February. That
    ''' is harmless because loadMonthlySales reads only the Year and Month.
    ''' </summary>
    Private Sub btnPreviousMonth_Click(sender As Object, e As EventArgs)

        DateTimeMonthlySales.Value = DateTimeMonthlySales.Value.AddMonths(-1)

    End Sub

    Private Sub btnNextMonth_Click(sender As Object, e As EventArgs)

        DateTimeMonthlySales.Value = DateTimeMonthlySales.Value.AddMonths(1)


    End Sub

    Private Sub chkViewItemCounts_click(sender As Object, e As EventArgs)
        loadMonthlySales()

    End Sub

    Private Sub chkAllCust2_Click(sender As Object, e As EventArgs)

        loadMonthlySales()

    End Sub

    Private Sub loadMonthlySales()
        Dim lngYear As Integer = DateTimeMonthlySales.Value.Year
        Dim curMonth As Integer = DateTimeMonthlySales.Value.Month
        ' For example, February 2024 gives 29 days, so the range runs from 2024-02-01 00:00:00 to
        ' 2024-02-29 23:59:59, covering the whole month to the last second.
        Dim intday As Integer = DateTime.DaysInMonth(lngYear, curMonth)
        Dim dtStart As New DateTime(lngYear, curMonth, 1, 0, 0, 0)
        Dim dtEnd As New DateTime(lngYear, curMonth, intday, 23, 59, 59)
        Dim i As Integer

        Dim intIndex As Integer = cmbAccountIDs.SelectedIndex
        ' An account must be selected unless All Customers is checked.
        If intIndex < 0 AndAlso Not chkAllCust2.IsChecked Then

            Exit Sub

        End If

        Dim txt1 As String, strcurrencySym As String
        Dim dec1, dec2 As Decimal


        Try

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            Dim mPeriod As IreportsPlanning = Activator.GetObject(GetType(IreportsPlanning), locationURI)
            Dim mFields As New rem_gen.dtDSParameters

            mFields.Date1 = dtStart
            mFields.Date2 = dtEnd

            txt1 = ""
            strcurrencySym = ""


            ' A single account sends its AccountID and shows its own CurrencySymbol. The
            ' all-customers mode sends AccountID 0, uses the currency symbol from settings, and
            ' prefixes the status text.
            If chkAllCust2.IsChecked = False Then
                mFields.AccountID = dtIndex.Rows(intIndex)("AccountID")
                strcurrencySym = dtIndex.Rows(intIndex)("CurrencySymbol")

            Else
                txt1 = "All Customers   "
                strcurrencySym = My.Settings.CurrencySymbol
                mFields.AccountID = 0

            End If

            dgvOrderHistory.Columns.Clear()

            ' The same SalesPeriodload call is used in both modes, with intEntity 0 or 1 selecting
            ' which table shape the server returns.
            If chkViewItemCounts.IsChecked = False Then
                mFields.intEntity = 0

            Else
                mFields.intEntity = 1


            End If


            With dgvOrderHistory

                .EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
                .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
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
                ' With AutoGenerateColumns off, only the columns defined below appear in value
                ' mode. The counts branch turns it back on.
                .AutoGenerateColumns = False
                .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
                .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
                .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
                .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver

            End With

            If chkViewItemCounts.IsChecked = False Then

                dgvOrderHistory.Columns.Clear()
                With dgvOrderHistory

                    Dim dgvTxtColDate As New System.Windows.Forms.DataGridViewTextBoxColumn
                    dgvTxtColDate.DataPropertyName = "Date"
                    dgvTxtColDate.Name = "Date"
                    dgvTxtColDate.HeaderText = "Shipped"
                    dgvTxtColDate.DefaultCellStyle.Format = "d"
                    dgvTxtColDate.FillWeight = 70
                    .Columns.Add(dgvTxtColDate)

                    ' The Customer column is only added when all customers are shown, because a
                    ' single-account view has one customer throughout.
                    If chkAllCust2.IsChecked = True Then


                        Dim dgvTxtColAcctName As New System.Windows.Forms.DataGridViewTextBoxColumn
                        dgvTxtColAcctName.DataPropertyName = "Customer"
                        dgvTxtColAcctName.Name = "Customer"
                        dgvTxtColAcctName.HeaderText = "Customer"
                        dgvTxtColAcctName.FillWeight = 95
                        .Columns.Add(dgvTxtColAcctName)


                    End If

                    Dim dgvTxtColship As New System.Windows.Forms.DataGridViewTextBoxColumn
                    dgvTxtColship.DataPropertyName = "Shippingref"
                    dgvTxtColship.Name = "Shippingref"
                    dgvTxtColship.HeaderText = "Ship Ref"
                    dgvTxtColship.FillWeight = 60
                    .Columns.Add(dgvTxtColship)

                    Dim dgvTxtColJobNo As New System.Windows.Forms.DataGridViewTextBoxColumn
                    dgvTxtColJobNo.DataPropertyName = "WorkOrderID"
                    dgvTxtColJobNo.Name = "WorkOrderID"
                    dgvTxtColJobNo.HeaderText = "WorkOrderID"
                    dgvTxtColJobNo.FillWeight = 75
                    .Columns.Add(dgvTxtColJobNo)

                    Dim dgvTxtColItemNo As New System.Windows.Forms.DataGridViewTextBoxColumn
                    dgvTxtColItemNo.DataPropertyName = "ItemNumber"
                    dgvTxtColItemNo.Name = "ItemNumber"
                    dgvTxtColItemNo.HeaderText = "ItemNumber"
                    dgvTxtColItemNo.FillWeight = 95
                    .Columns.Add(dgvTxtColItemNo)

                    Dim dgvTxtColDev As New System.Windows.Forms.DataGridViewTextBoxColumn
                    dgvTxtColDev.DataPropertyName = "Description"
                    dgvTxtColDev.Name = "Description"
                    dgvTxtColDev.HeaderText = "Description"
                    dgvTxtColDev.FillWeight = 105
                    .Columns.Add(dgvTxtColDev)

                    Dim dgvTxtColCNo As New System.Windows.Forms.DataGridViewTextBoxColumn
                    dgvTxtColCNo.DataPropertyName = "ContractNo"
                    dgvTxtColCNo.Name = "ContractNo"
                    dgvTxtColCNo.HeaderText = "ContractNo"
                    dgvTxtColCNo.FillWeight = 75
                    .Columns.Add(dgvTxtColCNo)

                    Dim dgvTxtColOrdered As New System.Windows.Forms.DataGridViewTextBoxColumn
                    dgvTxtColOrdered.DataPropertyName = "QtyShipped"
                    dgvTxtColOrdered.Name = "QtyShipped"
                    dgvTxtColOrdered.HeaderText = "Shipped"
                    dgvTxtColOrdered.FillWeight = 55
                    .Columns.Add(dgvTxtColOrdered)

                    Dim dgvTxtColSaleP As New System.Windows.Forms.DataGridViewTextBoxColumn
                    dgvTxtColSaleP.DataPropertyName = "UnitPrice"
                    dgvTxtColSaleP.Name = "UnitPrice"
                    dgvTxtColSaleP.HeaderText = "UnitPrice"
                    dgvTxtColSaleP.FillWeight = 75
                    .Columns.Add(dgvTxtColSaleP)


                    Dim dgvTxtColdisc As New System.Windows.Forms.DataGridViewTextBoxColumn

                    dgvTxtColdisc.DataPropertyName = "Discount"
                    dgvTxtColdisc.Name = "Discount"
                    dgvTxtColdisc.HeaderText = "Discount %"
                    dgvTxtColdisc.DefaultCellStyle.Format = "N2"
                    dgvTxtColdisc.FillWeight = 60
                    .Columns.Add(dgvTxtColdisc)

                    Dim dgvTxtColship1 As New System.Windows.Forms.DataGridViewTextBoxColumn
                    dgvTxtColship1.DataPropertyName = "ShipMethod"
                    dgvTxtColship1.Name = "ShipMethod"
                    dgvTxtColship1.HeaderText = "ShipMethod"
                    dgvTxtColship1.FillWeight = 80
                    .Columns.Add(dgvTxtColship1)


                    Dim dgvTxtColUser As New System.Windows.Forms.DataGridViewTextBoxColumn
                    dgvTxtColUser.DataPropertyName = "SalesUserName"
                    dgvTxtColUser.Name = "SalesUserName"
                    dgvTxtColUser.HeaderText = "UserName"
                    dgvTxtColUser.FillWeight = 75
                    .Columns.Add(dgvTxtColUser)

                    Dim dgvTxtColinvoiceNo As New System.Windows.Forms.DataGridViewTextBoxColumn
                    dgvTxtColinvoiceNo.DataPropertyName = "InvoiceNo"
                    dgvTxtColinvoiceNo.Name = "InvoiceNo"
                    dgvTxtColinvoiceNo.HeaderText = "InvoiceNo"
                    dgvTxtColinvoiceNo.FillWeight = 80
                    .Columns.Add(dgvTxtColinvoiceNo)

                    Dim blnContracts As Boolean = False
                    Dim mCNo As String = ""

                    ' Binding the first returned table fills the predefined columns through their
                    ' DataPropertyName values. The loop below then reads the bound cells by column
                    ' Name.
                    dgvOrderHistory.DataSource = mPeriod.SalesPeriodload(mFields, My.Settings.UserID, m_UserS).Tables(0)
                    For i = 0 To dgvOrderHistory.Rows.Count - 1

                        ' Each line's net value is UnitPrice × QtyShipped × (1 − Discount/100).
                        ' For example, 12.50 × 4 × (1 − 10/100) = 45.00. dec1 starts at 0 and
                        ' accumulates across all rows.
                        dec1 += dgvOrderHistory.Rows(i).Cells("UnitPrice").Value * dgvOrderHistory.Rows(i).Cells("QtyShipped").Value * (1.0 - dgvOrderHistory.Rows(i).Cells("Discount").Value / 100.0)

                        ' Comparing with "" is true for any non-empty ContractNo, so a single
                        ' contract line anywhere keeps the column visible.
                        If dgvOrderHistory.Rows(i).Cells("ContractNo").Value > "" Then
                            blnContracts = True
                        End If

                    Next

                    If blnContracts = False Then
                        dgvOrderHistory.Columns("ContractNo").Visible() = False
                    End If

                    ' Produces, for example, "All Customers      Shipments: £ 45.00   Order Lines:
                    ' 1", with the total formatted to two decimals.
                    lblStatus.Text = txt1 & "   Shipments: " & strcurrencySym & " " + dec1.ToString("N2") + "   Order Lines: " & dgvOrderHistory.Rows.Count.ToString
                End With

            Else
                ' In counts mode the columns come straight from the returned table, and no total
                ' is calculated.
                dgvOrderHistory.AutoGenerateColumns = True
                dgvOrderHistory.DataSource = mPeriod.SalesPeriodload(mFields, My.Settings.UserID, m_UserS).Tables(0)
                lblStatus.Text = txt1 + "   Items Count "

            End If

        Catch ex As Exception
            Dim strF As String = Me.Title + " , Error - Unable to read order history "
            ErrorMsgWrite.WriteMsg(strF, ex.Message, True)

        End Try

    End Sub


    ''' <summary>
    ''' Like the sales picker, this is the only reload path for the contact log, and the previous
    ''' and next buttons reach it by changing the value. While lf is 0, changes are ignored.
    ''' </summary>
    Private Sub DateTimePickerCRM_ValueChanged(sender As Object, e As EventArgs) Handles DateTimePickerCRM.ValueChanged

        If lf = 0 Then
            Exit Sub

        End If

        loadMonthlyContact()

    End Sub

    Private Sub btnPrevMonthCrm_Click(sender As Object, e As EventArgs)
        DateTimePickerCRM.Value = DateTimePickerCRM.Value.AddMonths(-1)

    End Sub

    Private Sub btnNextMonthCrm_Click(sender As Object, e As EventArgs)

        DateTimePickerCRM.Value = DateTimePickerCRM.Value.AddMonths(1)

    End Sub

    ''' <summary>
    ''' Loads one calendar month of contact-log entries for the selected account only, as this panel
    ''' has no all-customers option. It then defines the columns and binds the result.
    ''' </summary>
    Private Sub loadMonthlyContact()
        'Monthly contact report
        Dim lngYear As Integer = DateTimePickerCRM.Value.Year
        Dim curMonth As Integer = DateTimePickerCRM.Value.Month
        Dim intday As Integer = DateTime.DaysInMonth(lngYear, curMonth)
        Dim dtStart As New DateTime(lngYear, curMonth, 1, 0, 0, 0)
        Dim dtEnd As New DateTime(lngYear, curMonth, intday, 23, 59, 59)


        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim mPeriod As IorderEntry = Activator.GetObject(GetType(IorderEntry), locationURI)
            Dim mFields As New rem_gen.dtDSParameters

            mFields.Date1 = dtStart
            mFields.Date2 = dtEnd

            Dim intIndex As Integer = cmbAccountIDs.SelectedIndex
            ' With no account selected nothing is loaded, and the grid keeps whatever it showed
            ' before.
            If intIndex < 0 Then

                Exit Sub

            End If

            mFields.AccountID = dtIndex.Rows(intIndex)("AccountID")

            dgvCRM.Columns.Clear()

            With dgvCRM

                .EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
                .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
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
                .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
                .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
                .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
                .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver

                Dim dgvTxtColODate As New System.Windows.Forms.DataGridViewTextBoxColumn
                dgvTxtColODate.DataPropertyName = "DateRaised"
                dgvTxtColODate.Name = "DateRaised"
                dgvTxtColODate.HeaderText = "DateRaised"
                dgvTxtColODate.FillWeight = 100
                .Columns.Add(dgvTxtColODate)


                Dim dgvTxtColJobNo As New System.Windows.Forms.DataGridViewTextBoxColumn
                dgvTxtColJobNo.DataPropertyName = "Description"
                dgvTxtColJobNo.Name = "Description"
                dgvTxtColJobNo.HeaderText = "Description"
                dgvTxtColJobNo.FillWeight = 470
                .Columns.Add(dgvTxtColJobNo)

                Dim dgvTxtColItemNo As New System.Windows.Forms.DataGridViewTextBoxColumn
                dgvTxtColItemNo.DataPropertyName = "Contact"
                dgvTxtColItemNo.Name = "Contact"
                dgvTxtColItemNo.HeaderText = "Contact"
                dgvTxtColItemNo.FillWeight = 135
                .Columns.Add(dgvTxtColItemNo)

                ' This column is given no Name, and no handler here looks it up by name.
                Dim dgvTxtColUserName As New System.Windows.Forms.DataGridViewTextBoxColumn
                dgvTxtColUserName.DataPropertyName = "UserName"
                dgvTxtColUserName.HeaderText = "UserName"
                dgvTxtColUserName.FillWeight = 124
                .Columns.Add(dgvTxtColUserName)



                ' The hidden TransactionID is what the delete and refresh handlers send to
                ' ContactLogUpdate to identify an entry.
                Dim dgvTxtColTransactionID As New System.Windows.Forms.DataGridViewTextBoxColumn
                dgvTxtColTransactionID.DataPropertyName = "TransactionID"
                dgvTxtColTransactionID.Name = "TransactionID"
                dgvTxtColTransactionID.Visible = False
                .Columns.Add(dgvTxtColTransactionID)

            End With

            ' After binding, crmText fills the note and contact boxes from whichever row ends up
            ' selected.
            dgvCRM.DataSource = mPeriod.loadContactLog(mFields, My.Settings.UserID, m_UserS)

            crmText()

        Catch ex As Exception
            Dim strF As String = Me.Title + " , Error - Unable to load contact log "
            ErrorMsgWrite.WriteMsg(strF, ex.Message, True)

        End Try

    End Sub

    ''' <summary>
    ''' The confirmation is asked before the selection is checked. The grid row is removed only if
    ''' ContactLogUpdate succeeds, because the Catch exits before the removal.
    ''' </summary>
    Private Sub btnDeleteCRM_Click(sender As Object, e As EventArgs)
        Dim strAnswer As String = System.Windows.Forms.MessageBox.Show("Delete reference?",
                                                  Me.Title, System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question)

        If strAnswer = System.Windows.Forms.DialogResult.OK Then

            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            If dgvCRM.SelectedRows.Count = 0 Then
                Exit Sub
            End If

            Dim intRowIndex As Integer = dgvCRM.SelectedRows(0).Index
            Dim mProd As IorderEntry = Activator.GetObject(GetType(IorderEntry), locationURI)

            Try
                ' The delete handler calls ContactLogUpdate with code 1 and the row's
                ' TransactionID, the refresh handler uses code 2, and the save handler uses code 3
                ' with ID 0.
                mProd.ContactLogUpdate(dgvCRM.Rows(intRowIndex).Cells("TransactionID").Value, 1, 0, "", "", My.Settings.UserID, m_UserS)
            Catch ex As Exception
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                Dim strF As String = Me.Title + " , Error - Unable to delete contact reference "
                ErrorMsgWrite.WriteMsg(strF, ex.Message, True)
                Exit Sub
            End Try
            dgvCRM.Rows.RemoveAt(intRowIndex)
            crmText()


        End If

    End Sub

    ''' <summary>
    ''' Adds a new contact entry for the selected account from the note and contact boxes. An empty
    ''' note or no account selected sends nothing. On success the month is reloaded so the grid
    ''' reflects the server.
    ''' </summary>
    Private Sub btnSaveCRM_Click(sender As Object, e As EventArgs)
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim intIndex As Integer = cmbAccountIDs.SelectedIndex

            If intIndex < 0 Then

                Exit Sub

            End If

            If txtCrmNote.Text = "" Then
                Exit Sub
            End If

            Dim mProd As IorderEntry = Activator.GetObject(GetType(IorderEntry), locationURI)

            ' A new entry is sent with TransactionID 0, code 3 and the account's ID. The contact
            ' text is sent even when empty.
            mProd.ContactLogUpdate(0, 3, dtIndex.Rows(intIndex)("AccountID"), txtCrmNote.Text, txtCrmContact.Text, My.Settings.UserID, m_UserS)

        Catch ex As Exception
            Dim strF As String = Me.Title + " , Error - Unable to add contact reference "
            ErrorMsgWrite.WriteMsg(strF, ex.Message, True)
            Exit Sub

        End Try

        loadMonthlyContact()

    End Sub

    ''' <summary>
    ''' Sends code 2 for the selected entry, then stamps DateRaised locally with the client's
    ''' current time instead of reloading the log.
    ''' </summary>
    Private Sub btnRefreshCRM_Click(sender As Object, e As EventArgs)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Try

            If dgvCRM.SelectedRows.Count = 0 Then
                Exit Sub
            End If

            Dim intRowIndex As Integer = dgvCRM.SelectedRows(0).Index
            Dim mProd As IorderEntry = Activator.GetObject(GetType(IorderEntry), locationURI)

            mProd.ContactLogUpdate(dgvCRM.Rows(intRowIndex).Cells("TransactionID").Value, 2, 0, "", "", My.Settings.UserID, m_UserS)
            dgvCRM.Rows(intRowIndex).Cells("DateRaised").Value = Now


        Catch ex As Exception
            Dim strF As String = Me.Title + " , Error - Unable to refresh contact reference "
            ErrorMsgWrite.WriteMsg(strF, ex.Message, True)
            Exit Sub

        End Try

        crmText()


    End Sub

    ''' <summary>
    ''' In full-row selection, moving CurrentCell also moves the selected row, so crmText reads the
    ''' new row. The bound check stops at the first row.
    ''' </summary>
    Private Sub btnPrevCRM_Click(sender As Object, e As EventArgs)
        If dgvCRM.SelectedRows.Count > 0 Then
            If dgvCRM.SelectedRows(0).Index > 0 Then
                dgvCRM.CurrentCell = dgvCRM.Rows(dgvCRM.CurrentCell.RowIndex - 1).Cells(0)
                crmText()

            End If

        End If

    End Sub

    Private Sub dgvCRM_Click(ByVal sender As Object, ByVal e As EventArgs) Handles dgvCRM.Click

        crmText()

    End Sub


    ''' <summary>
    ''' This mirrors the previous button. The move is only made while the selected row is not the
    ''' last, so RowIndex + 1 stays within Rows.
    ''' </summary>
    Private Sub btnNextCRM_Click(sender As Object, e As EventArgs)
        If dgvCRM.SelectedRows.Count > 0 Then
            If dgvCRM.SelectedRows(0).Index < dgvCRM.Rows.Count - 1 Then
                dgvCRM.CurrentCell = dgvCRM.Rows(dgvCRM.CurrentCell.RowIndex + 1).Cells(0)
                crmText()

            End If

        End If

    End Sub
    ''' <summary>
    ''' The boxes are cleared first, so no selection or a read error leaves them empty rather than
    ''' showing the previous entry's text.
    ''' </summary>
    Private Sub crmText()
        txtCrmNote.Text = ""
        txtCrmContact.Text = ""
        Try

            If dgvCRM.SelectedRows.Count = 0 Then
                Exit Sub
            End If

            Dim intRowIndex As Integer = dgvCRM.SelectedRows(0).Index

            txtCrmNote.Text = dgvCRM.SelectedRows(0).Cells("Description").Value
            txtCrmContact.Text = dgvCRM.SelectedRows(0).Cells("Contact").Value


        Catch ex As Exception
            Dim strF As String = Me.Title + " , Error - Unable to read contact log "
            ErrorMsgWrite.WriteMsg(strF, ex.Message, True)
            Exit Sub

        End Try

    End Sub


End Class
