' Loads, shows and saves build and purchase details and a stock transaction log for the item
' selected in DataGridView1, calling a remote IInventoryForm object reached through .NET Remoting
' at locationURI. Build/buy data lives in dsProdCache: bpCheckifLoaded reloads it through
' loadPurchDetails only when its first row belongs to another item, then readBuildPurchDetails
' copies it into the controls, and the save handler writes edits both to the server and back into
' that cache. LoadLog binds dgvItemLog and records the item in logCache so loadLogCheckifloaded
' can skip repeat loads. The stock adjust and transfer dialogs take the bound log table and, on
' OK, return one whose credit and debit totals are recounted into txtCaptionText.
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports rem_gen
Imports System.Data
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Controls


Partial Public Class inv_item_status_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Sends the edited build fields for the selected item to updatevBuild, then writes the same
    ''' values into the first cached row so a later readBuildPurchDetails for this item shows them
    ''' without another server call.
    ''' </summary>
    Private Sub btnSaveFormChangesAdditionalDescription_Click(sender As Object, e As EventArgs)
        ' All three guards return silently, so nothing is sent unless a row is selected and the
        ' cache holds at least one row.
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        If dsProdCache.Tables.Count = 0 Then Exit Sub
        If dsProdCache.Tables(0).Rows.Count = 0 Then Exit Sub

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Try


            With DataGridView1.SelectedRows(0)

                ' A new proxy is made for each call; Activator.GetObject does not contact the
                ' server itself, so a connection failure shows up at updatevBuild and lands in the
                ' Catch.
                Dim pobjI As rem_gen.IInventoryForm = DirectCast(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)

                ' Item number, description and supplier come from the grid row, the rest from the
                ' form controls; IsChecked is a nullable Boolean and is passed as it stands.
                pobjI.updatevBuild(.Cells("ItemNumber").Value, .Cells("ItemDesc").Value, .Cells("SupplierDesc").Value, _
                                txtBuildDetails.Text, txtBuildProcessID.Text, txtBuildLeadTime.Text, chkUpdateWhenOrderComplete.IsChecked, My.Settings.UserID, m_UserS)

                ' The cache is touched only after the remote call returns, so a failed save leaves
                ' the cached row unchanged.
                dsProdCache.Tables(0).Rows(0)("BuildDetails") = txtBuildDetails.Text
                ' The label and the BuildDetailsLastUpdated column each read Now separately, so
                ' the two times can differ by a moment.
                lblBuildLastUpdated.Text = "Last Updated  " & Now()
                dsProdCache.Tables(0).Rows(0)("BuildDetailsLastUpdated") = Now()
                dsProdCache.Tables(0).Rows(0)("ProcessID") = txtBuildProcessID.Text
                dsProdCache.Tables(0).Rows(0)("LeadTimeB") = txtBuildLeadTime.Text
                ' GetValueOrDefault stores an unset checkbox state as False.
                dsProdCache.Tables(0).Rows(0)("ReSetCostsOnOrderComp") = chkUpdateWhenOrderComplete.IsChecked.GetValueOrDefault()
                ' AcceptChanges makes the edited values the row's original values, so the cache
                ' carries no pending changes.
                dsProdCache.Tables(0).AcceptChanges()
                ' Each cell's ErrorText is set to "-" and then cleared, so it always ends empty;
                ' the same pair is repeated for five more columns below.
                .Cells("ItemDesc").ErrorText = "-"
                .Cells("ItemDesc").ErrorText = ""
                pobjI = Nothing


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

        Catch ex As Exception
            ' The message joins the page Title with a fixed text and is passed to ErrorMsgWrite
            ' with the exception message; the handler then returns.
            Dim strS As String = Title & " , Error  - unable to update Inventory form changes "
            ErrorMsgWrite.WriteMsg(strS, ex.Message, True)
            Exit Sub
        End Try
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Asks for confirmation, checks the typed value, then sends it for the selected item to
    ''' AvgInvPriceUpdate.
    ''' </summary>
    Private Sub btnUpdateInvValue_Click(sender As Object, e As EventArgs)
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        If dsProdCache.Tables.Count = 0 Then Exit Sub
        If dsProdCache.Tables(0).Rows.Count = 0 Then Exit Sub

        ' OK continues; Cancel or closing the box leaves everything as it was.
        Dim intRes As String = System.Windows.Forms.MessageBox.Show("Overwrite existing Inventory Avg Value?", Title, System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Question)
        If intRes = System.Windows.Forms.DialogResult.OK Then
            Try
                ' Text rejected by verifyDecimal.valid stops here, before any server call.
                If Not SharedFunctions.verifyDecimal.valid(txtAvgInvValue.Text) = True Then
                    System.Windows.Forms.MessageBox.Show("Error  - Value must be in a ##.00 format.", Title, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    Exit Sub
                End If

                Dim pobjI As rem_gen.IInventoryForm = DirectCast(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), rem_gen.IInventoryForm)

                Dim pobjTr As New glExtTransactionsdata
                pobjTr.ItemNumber = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
                ' The average value travels in the decDiscount field of the transaction object;
                ' CDec parses it with the current culture.
                pobjTr.decDiscount = CDec(txtAvgInvValue.Text)

                ' Only the server is updated here; the AvgVal column in dsProdCache keeps its
                ' previous value until the cache is reloaded.
                pobjI.AvgInvPriceUpdate(pobjTr, My.Settings.UserID, m_UserS)


            Catch ex As Exception
                Dim strX As String = Title & " , Error  - unable to update inv avg unit value"
                ErrorMsgWrite.WriteMsg(strX, ex.Message, True)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' If the cache's first row is already for the selected item, only the controls are refreshed;
    ''' for example, reselecting the same item makes no server call.
    ''' </summary>
    Private Sub bpCheckifLoaded()
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        If dsProdCache.Tables.Count > 0 Then
            If dsProdCache.Tables(0).Rows.Count > 0 Then
                If DataGridView1.SelectedRows(0).Cells("ItemNumber").Value = dsProdCache.Tables(0).Rows(0)("ItemNumber") Then
                    readBuildPurchDetails()
                    Exit Sub
                End If
            End If
        End If
        ' Reached when the cache has no table, no rows, or rows for a different item.
        loadPurchDetails()
        readBuildPurchDetails()
    End Sub

    ''' <summary>
    ''' Every control is cleared first, so an empty cache leaves blank fields instead of the
    ''' previous item's values.
    ''' </summary>
    Private Sub readBuildPurchDetails()
        txtSource.Text = ""
        txtLeadTimePurch.Text = ""
        txtUnitPricePurch.Text = ""
        txtMinPurchQty.Text = ""
        txtFixedBuildCosts.Text = ""
        txtBuildDetails.Text = ""
        txtBuildLeadTime.Text = ""
        txtBuildProcessID.Text = ""
        lblBuildLastUpdated.Text = "Last Updated  "
        txtAvgInvValue.Text = ""
        txtCaptionText.Text = "Status"
        chkUpdateWhenOrderComplete.IsChecked = False
        If dsProdCache.Tables.Count = 0 Then Exit Sub
        If dsProdCache.Tables(0).Rows.Count = 0 Then Exit Sub
        Try

            ' Values are assigned one by one; if one read fails (a null value or a missing second
            ' table, for instance) the Catch reports it, fields already set keep their new values
            ' and the rest stay cleared.
            txtSource.Text = dsProdCache.Tables(0).Rows(0)("AccountName")
            txtLeadTimePurch.Text = dsProdCache.Tables(0).Rows(0)("LeadTime")
            txtUnitPricePurch.Text = dsProdCache.Tables(0).Rows(0)("UnitPrice")
            txtMinPurchQty.Text = dsProdCache.Tables(0).Rows(0)("MinQty")
            ' Fixed costs come from the second table. The "####.00" pattern keeps two decimals and
            ' drops leading zeros: 1234.5 gives "1234.50" and 0.5 gives ".50".
            txtFixedBuildCosts.Text = Format(dsProdCache.Tables(1).Rows(0)("OtherCostsFixed"), "####.00")

            txtBuildDetails.Text = dsProdCache.Tables(0).Rows(0)("BuildDetails")
            txtBuildProcessID.Text = dsProdCache.Tables(0).Rows(0)("ProcessID")
            ' The label joins its prefix with the stored timestamp.
            lblBuildLastUpdated.Text = "Last Updated  " + dsProdCache.Tables(0).Rows(0)("BuildDetailsLastUpdated")
            txtBuildLeadTime.Text = dsProdCache.Tables(0).Rows(0)("LeadTimeB")
            chkUpdateWhenOrderComplete.IsChecked = dsProdCache.Tables(0).Rows(0)("ReSetCostsOnOrderComp")
            txtAvgInvValue.Text = Format(dsProdCache.Tables(0).Rows(0)("AvgVal"), "####.00")

        Catch ex As Exception
            Dim strX As String = Title & " , Error  - unable to read Build / Buy data  "
            ErrorMsgWrite.WriteMsg(strX, ex.Message, True)

        End Try
    End Sub

    ''' <summary>
    ''' Clearing first means a failed load leaves an empty cache, so the next bpCheckifLoaded tries
    ''' the server again.
    ''' </summary>
    Private Sub loadPurchDetails()
        dsProdCache.Clear()
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub

        Try
            Dim pobjS As rem_gen.IInventoryForm = DirectCast(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), _
                                                            rem_gen.IInventoryForm)
            ' Copy gives the page its own DataSet, holding both structure and rows, separate from
            ' the one the proxy returned.
            dsProdCache = pobjS.loadvBuild(DataGridView1.SelectedRows(0).Cells("ItemNumber").Value, My.Settings.UserID, m_UserS).Copy
            pobjS = Nothing
        Catch ex As Exception
            Dim strX As String = Title & " , Error  - unable to load Build / Buy data  "
            ErrorMsgWrite.WriteMsg(strX, ex.Message, True)

        End Try

    End Sub
    ''' <summary>
    ''' A new period choice reloads the log unless lf is zero; marking the event handled stops it
    ''' routing further.
    ''' </summary>
    Private Sub cmbLogTransactionMonths_SelectionChanged(sender As Object, e As RoutedEventArgs)
        If lf = 0 Then Exit Sub
        LoadLog()
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Clearing logCache means the next loadLogCheckifloaded reloads; the ItemNumber column is
    ''' shown only while all items are listed.
    ''' </summary>
    Private Sub chkViewAllItems_click(sender As Object, e As EventArgs)
        If lf = 0 Then Exit Sub
        logCache = ""
        If chkViewAllItems.IsChecked = True Then
            dgvItemLog.Columns("ItemNumber").Visible = True
        Else
            dgvItemLog.Columns("ItemNumber").Visible = False
        End If

        LoadLog()
    End Sub


    ''' <summary>
    ''' Skips LoadLog when logCache already names the selected item.
    ''' </summary>
    Private Sub loadLogCheckifloaded()
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub

        ' The string comparison is true for any non-empty value.
        If logCache > "" Then   '- cache contains an ref.
            If DataGridView1.SelectedRows(0).Cells("ItemNumber").Value = logCache Then Exit Sub           '- matches the current datagrid
        End If

        LoadLog()
    End Sub

    ''' <summary>
    ''' Builds the log grid on first use, asks the server for movements from a start date, binds
    ''' them and writes a credit/debit summary.
    ''' </summary>
    Private Sub LoadLog()
        If lf = 0 Then Exit Sub
        ' logCache is cleared first and set only at the end, so a load that fails is never treated
        ' as cached.
        logCache = ""
        Try
            If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
            Dim pobjSOM As rem_gen.IInventoryForm = DirectCast(Activator.GetObject(GetType(rem_gen.IInventoryForm), locationURI), _
                                                           rem_gen.IInventoryForm)

            ' With no period chosen, the first entry is selected, which also sets the range below
            ' to zero days.
            If cmbLogTransactionMonths.SelectedIndex < 0 Then
                cmbLogTransactionMonths.SelectedIndex = 0
            End If
            Dim intDays As Integer
            ' Period index to days: 0 to 0, 1 to 7, 2 to 30, 3 to 60, 4 to 365; any other index
            ' leaves 0.
            If cmbLogTransactionMonths.SelectedIndex = 0 Then
                intDays = 0
            ElseIf cmbLogTransactionMonths.SelectedIndex = 1 Then
                intDays = 7
            ElseIf cmbLogTransactionMonths.SelectedIndex = 2 Then
                intDays = 30

            ElseIf cmbLogTransactionMonths.SelectedIndex = 3 Then
                intDays = 60

            ElseIf cmbLogTransactionMonths.SelectedIndex = 4 Then
                intDays = 365

            End If

            ' Midnight today, so fromDate falls on a day boundary: index 2 gives midnight 30 days
            ' back, index 0 gives midnight today.
            Dim dtToday As New Date(Now.Year, Now.Month, Now.Day, 0, 0, 0)

            Dim strItem As String = ""
            ' In all-items mode the item filter is sent empty.
            If chkViewAllItems.IsChecked = True Then
                strItem = ""
            Else
                strItem = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
            End If

            Dim pobjTr As New rem_gen.glExtTransactionsdata
            pobjTr.ItemNumber = strItem
            pobjTr.fromDate = dtToday.AddDays((0 - intDays))

            With dgvItemLog
                Dim i As Integer
                ' Columns exist only after the first load, so this setup runs once; with
                ' AutoGenerateColumns off, only these eight columns appear, each bound through
                ' DataPropertyName.
                If .Columns.Count = 0 Then
                    .EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
                    .SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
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
                    .AutoGenerateColumns = False
                    ' In Fill mode widths follow FillWeight against the default of 100: ItemNumber
                    ' 125, Qty 50 and Location 150.
                    .AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
                    .ReadOnly = False
                    .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                    .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
                    .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
                    .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                    .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver

                    Dim col2 As New System.Windows.Forms.DataGridViewTextBoxColumn()
                    col2.DataPropertyName = "Date"
                    col2.Name = "Date"
                    ' "d" shows the short date without the time.
                    col2.DefaultCellStyle.Format = "d"
                    col2.HeaderText = "Date"
                    .Columns.Add(col2)

                    Dim col8 As New System.Windows.Forms.DataGridViewTextBoxColumn()
                    col8.DataPropertyName = "LogType"
                    col8.Name = "LogType"
                    col8.HeaderText = "LogType"
                    .Columns.Add(col8)

                    Dim col0 As New System.Windows.Forms.DataGridViewTextBoxColumn()
                    col0.DataPropertyName = "ItemNumber"
                    col0.Name = "ItemNumber"
                    col0.HeaderText = "ItemNumber"
                    col0.FillWeight = 125
                    .Columns.Add(col0)


                    Dim col6 As New System.Windows.Forms.DataGridViewTextBoxColumn()
                    col6.DataPropertyName = "Reference"
                    col6.Name = "Reference"
                    col6.HeaderText = "Reference"
                    .Columns.Add(col6)

                    Dim col5 As New System.Windows.Forms.DataGridViewTextBoxColumn()
                    col5.DataPropertyName = "Qty"
                    col5.Name = "Qty"
                    col5.HeaderText = "Qty"
                    col5.FillWeight = 50
                    .Columns.Add(col5)

                    Dim col7 As New System.Windows.Forms.DataGridViewTextBoxColumn()
                    col7.DataPropertyName = "Location"
                    col7.Name = "Location"
                    col7.HeaderText = "Location"
                    col7.FillWeight = 150
                    .Columns.Add(col7)


                    Dim col3 As New System.Windows.Forms.DataGridViewTextBoxColumn()
                    col3.DataPropertyName = "TransactionType"
                    col3.Name = "TransactionType"
                    col3.HeaderText = "TransactionType"
                    .Columns.Add(col3)

                    Dim col4 As New System.Windows.Forms.DataGridViewTextBoxColumn()
                    col4.DataPropertyName = "Username"
                    col4.Name = "Username"
                    col4.HeaderText = "Username"
                    .Columns.Add(col4)


                End If

                If chkViewAllItems.IsChecked = True Then
                    dgvItemLog.Columns("ItemNumber").Visible = True
                Else
                    dgvItemLog.Columns("ItemNumber").Visible = False
                End If

                dgvItemLog.DataSource = pobjSOM.loadMov(pobjTr, My.Settings.UserID, m_UserS)
                Dim cre As Integer = 0
                Dim deb As Integer = 0
                ' Qty is summed by LogType; rows of any other type count only toward Transactions.
                ' For Credit 5, Debit 3, Credit 2 the caption reads Credit 7, Debit 3,
                ' Transactions 3.
                For i = 0 To dgvItemLog.Rows.Count - 1
                    If dgvItemLog.Rows(i).Cells("LogType").Value = "Credit" Then
                        cre += dgvItemLog.Rows(i).Cells("Qty").Value

                    End If
                    If dgvItemLog.Rows(i).Cells("LogType").Value = "Debit" Then
                        deb += dgvItemLog.Rows(i).Cells("Qty").Value

                    End If
                Next i


                ' In all-items mode the caption shows only the row count.
                If chkViewAllItems.IsChecked = True Then
                    txtCaptionText.Text = "Transactions:  " & dgvItemLog.Rows.Count.ToString
                Else
                    txtCaptionText.Text = "Credit:  " & cre.ToString & "   Debit:  " & deb.ToString & "    Transactions:  " & dgvItemLog.Rows.Count.ToString

                End If
                ' The selected item is recorded even in all-items mode.
                logCache = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
            End With


        Catch ex As Exception
            Dim strW As String = Title & " , Error  - unable to load item log "
            ErrorMsgWrite.WriteMsg(strW, ex.Message, True)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Opens the stock adjust dialog for the selected item; it does nothing in all-items mode or
    ''' with no row selected.
    ''' </summary>
    Private Sub btnStockPlusMinus_Click(sender As Object, e As EventArgs)
        If chkViewAllItems.IsChecked = True Then Exit Sub
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        Using d As New frmInvSAW
        With d
            .ItemNumber = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
            .UserID = My.Settings.UserID
            .UserS = m_UserS
            ' The dialog gets a copy of the attributes cache, so its changes do not reach the
            ' page's cache.
            .dsValueRangeCache = dsAttributesCache.Copy
            .AvailableQty = sf
            .loadUserPer(126)
            ' The dialog receives the table currently bound to the log grid.
            .dtStocklog = dgvItemLog.DataSource
            ' If store locations fail to load, the dialog is never shown, and the Using block
            ' still disposes it.
            If .LoadStoreLocations() = False Then Exit Sub
            .ShowDialog()
            ' Only OK without the dialog's cancel flag rebinds the grid to the returned table and
            ' recounts, with the same Credit/Debit rule as LoadLog; logCache is left as it was.
            If .DialogResult = System.Windows.Forms.DialogResult.OK Then
                If .cancel = True Then Exit Sub
                dgvItemLog.DataSource = .dtStocklog
                Dim cre As Integer = 0
                Dim deb As Integer = 0
                For i = 0 To .dtStocklog.Rows.Count - 1
                    If .dtStocklog.Rows(i)("LogType") = "Credit" Then cre += .dtStocklog.Rows(i)("Qty")
                    If .dtStocklog.Rows(i)("LogType") = "Debit" Then deb += .dtStocklog.Rows(i)("Qty")

                Next i
                txtCaptionText.Text = "Credit:  " & cre.ToString & "  Debit:  " & deb.ToString & "  Transactions:  " & .dtStocklog.Rows.Count.ToString
            End If
        End With
        End Using

    End Sub

    ''' <summary>
    ''' Transfer dialog, following the same pattern as the stock adjust handler, but with no
    ''' AvailableQty, and the log table is handed over only after store locations load.
    ''' </summary>
    Private Sub btnTransfer_Click(sender As Object, e As EventArgs)
        If chkViewAllItems.IsChecked = True Then Exit Sub
        If DataGridView1.SelectedRows.Count = 0 Then Exit Sub
        Using d As New frmInvSTW
        With d
            .ItemNumber = DataGridView1.SelectedRows(0).Cells("ItemNumber").Value
            .UserID = My.Settings.UserID
            .UserS = m_UserS
            .dsValueRangeCache = dsAttributesCache.Copy
            .loadUserPer(126)

            If .LoadStoreLocations() = False Then Exit Sub
            .dtStocklog = dgvItemLog.DataSource
            .ShowDialog()
            If .DialogResult = System.Windows.Forms.DialogResult.OK Then
                If .cancel = True Then Exit Sub
                dgvItemLog.DataSource = .dtStocklog
                Dim cre As Integer = 0
                Dim deb As Integer = 0
                For i = 0 To .dtStocklog.Rows.Count - 1
                    If .dtStocklog.Rows(i)("LogType") = "Credit" Then cre += .dtStocklog.Rows(i)("Qty")
                    If .dtStocklog.Rows(i)("LogType") = "Debit" Then deb += .dtStocklog.Rows(i)("Qty")

                Next i
                txtCaptionText.Text = "Credit:  " & cre.ToString & "  Debit:  " & deb.ToString & "    Transactions:  " & .dtStocklog.Rows.Count.ToString

            End If
        End With
        End Using
    End Sub

    ''' <summary>
    ''' Prints the log in landscape through Log_PrintPage after the user confirms the print dialog.
    ''' </summary>
    Private Sub PrintLog()
        Dim logDoc As New System.Drawing.Printing.PrintDocument
        logDoc.DefaultPageSettings.Landscape = True
        logDoc.DocumentName = "Item Transaction Log"

        ' The handler is attached to a new PrintDocument on each call, so handlers never pile up
        ' on one document.
        AddHandler logDoc.PrintPage, AddressOf Log_PrintPage

        Dim logPrintDialog As New System.Windows.Forms.PrintDialog
        logPrintDialog.Document = logDoc

        Dim r As System.Windows.Forms.DialogResult = logPrintDialog.ShowDialog()
        If r = System.Windows.Forms.DialogResult.OK Then
            ' lp and pc are zeroed just before each confirmed print.
            lp = 0
            pc = 0

            logDoc.Print()

        End If
    End Sub

End Class
