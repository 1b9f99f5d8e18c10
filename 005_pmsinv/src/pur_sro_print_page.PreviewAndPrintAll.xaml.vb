' Builds a supplier purchase order from reorder lines and then releases, prints or saves it. Each
' selected line in dgvPrint is checked against the supplier chosen in cmbAccountIDs and moved into
' the shared dtPreview table, and the delivery-date picker follows the latest required date.
' btnPrintAll_Click stamps every preview row with the chosen delivery date and time, gets order
' IDs, loads supplier and address data into semail and releases the lines through remote services.
' Only then does it print or save a PDF, log the document and clear the preview. txtCaptionText
' set to "Order_saved" acts as a flag so that a later press skips the ID allocation and release
' steps until setTextPositionsPreview resets it to "Preview".
Imports System.Windows.Forms
Imports rem_gen

Partial Public Class pur_sro_print_page
    Inherits System.Windows.Controls.Page

    Private Function addOrderLines() As Boolean

        Try
            ' The combo index also indexes dtIndex rows, so a negative index (no supplier chosen)
            ' refuses the add before any grid access.
            Dim itemidx As Integer = cmbAccountIDs.SelectedIndex
            If itemidx < 0 Then
                Return False
            End If

            ' If no grid row is selected, SelectedRows(0) throws, and the Catch logs it and
            ' returns False. The > "" string test treats any non-empty error text as blocking.
            If dgvPrint.SelectedRows(0).ErrorText > "" Then
                MessageBox.Show("Error must be cleared before loading into preview.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            ' Source is compared with the supplier's AccountID using VB's loose comparison, so
            ' lines from another supplier can't be mixed into one order.
            If dgvPrint.SelectedRows(0).Cells("Source").Value <> dtIndex.Rows(itemidx).Item("AccountID") Then
                MessageBox.Show("Order lines supplier must match the selected supplier.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
            End If

            Dim drowY As DataRow = dtPreview.NewRow
            ' The required date is today plus the line's lead time in days (a lead time of 5 gives
            ' today + 5). It is stored as a short date string, which addReqDate parses back.
            drowY("DateReq") = Now.AddDays(dgvPrint.SelectedRows(0).Cells("Leadtime").Value).ToShortDateString

            drowY("ItemNumber") = dgvPrint.SelectedRows(0).Cells("ItemNumber").Value
            drowY("Description") = dgvPrint.SelectedRows(0).Cells("Description").Value
            drowY("OrderQty") = dgvPrint.SelectedRows(0).Cells("ReOrderQty").Value
            drowY("UnitPrice") = dgvPrint.SelectedRows(0).Cells("UnitPrice").Value
            drowY("UnitQty") = dgvPrint.SelectedRows(0).Cells("UnitQty").Value
            drowY("ContractNo") = dgvPrint.SelectedRows(0).Cells("ContractNo").Value
            drowY("UnitDescription") = dgvPrint.SelectedRows(0).Cells("UnitDescription").Value


            ' The line is inserted at the top, so the newest line becomes row 0. AcceptChanges
            ' leaves every preview row Unchanged.
            dtPreview.Rows.InsertAt(drowY, 0)
            dtPreview.AcceptChanges()

            ' Removing the row from the print grid stops the same line from being added to the
            ' preview twice.
            dgvPrint.Rows.RemoveAt(dgvPrint.SelectedRows(0).Index)

            ' The return value is ignored, so a date failure doesn't undo the add.
            addReqDate()

        Catch ex As Exception
            Dim strMsg As String = Title & " , Error  - unable to load order line "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Scans the preview for the latest DateReq and puts it in the delivery picker. For example,
    ''' rows due in 3 and 7 days set the picker to the 7-day date. An empty table returns False and
    ''' leaves the picker unchanged.
    ''' </summary>
    Private Function addReqDate() As Boolean

        Try
            If dtPreview.Rows.Count = 0 Then
                Return False
            End If

            Dim dateTarget As DateTime = DateTime.Parse(dtPreview.Rows(0).Item("DateReq"))

            Dim intCount As Integer
            For intCount = 0 To dtPreview.Rows.Count - 1
                If dateTarget < DateTime.Parse(dtPreview.Rows(intCount).Item("DateReq")) Then
                    dateTarget = DateTime.Parse(dtPreview.Rows(intCount).Item("DateReq"))
                End If
            Next

            wfDateTimeSetDeliveryDate.Value = dateTarget

        Catch ex As Exception
            Dim strMsg As String = Title & " , Error  - unable to add date required "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Sends the selected line's ReOrderLevel and ReOrderQty to the remote inventory service. The
    ''' remaining arguments are fixed values.
    ''' </summary>
    Private Sub btnUpdateMinStocklevel_Click(sender As System.Object, e As System.EventArgs)

        If dgvPrint.Rows.Count = 0 Then
            Exit Sub
        End If

        If dgvPrint.SelectedRows.Count = 0 Then
            Exit Sub
        End If

        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' Activator.GetObject only builds a remoting proxy for locationURI; no remote work
            ' happens until updateDetails is called.
            Dim StkBse As IInventoryForm = DirectCast(Activator.GetObject(GetType(IInventoryForm), locationURI), IInventoryForm)

            StkBse.updateDetails(dgvPrint.SelectedRows(0).Cells("ItemNumber").Value, "n.a.", "", 0, "", 0.00,
                                 dgvPrint.SelectedRows(0).Cells("ReOrderLevel").Value, dgvPrint.SelectedRows(0).Cells("ReOrderQty").Value,
                                 0, 0, 0, 0, 0, My.Settings.UserID, m_UserS)

        Catch ex As Exception
            Dim strMsg As String = Title & " , Error  - unable to update restock levels "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try

    End Sub

    Private Sub dgvPreview_Click(sender As Object, e As System.EventArgs) Handles dgvPreview.Click
        setTextPositionsPreview()
    End Sub

    Private Sub dgvPreview_Sorted(sender As Object, e As System.EventArgs) Handles dgvPreview.Sorted
        setTextPositionsPreview()
    End Sub

    ''' <summary>
    ''' Refreshes the position label, for example "Row 0 of 4" when nothing is selected among 4
    ''' rows. Setting the caption to "Preview" also clears the Order_saved flag that
    ''' btnPrintAll_Click checks.
    ''' </summary>
    Private Sub setTextPositionsPreview()
        Try
            Dim itemidx As Integer = -1
            lblPreviewRow.ToolTip = "Preview orders index"
            txtCaptionText.Text = "Preview"

            If dgvPreview.SelectedRows.Count > 0 Then itemidx = dgvPreview.SelectedRows(0).Index

            lblPreviewRow.Text = "Row " & (itemidx + 1).ToString & " of " & dgvPreview.Rows.Count.ToString

            If itemidx < 0 Then
                Exit Sub
            End If

            ' The item number is read from the bound DataRowView rather than from dtPreview by
            ' position, so it stays correct after the grid is sorted.
            lblPreviewRow.ToolTip = "Selected item: " + CType(dgvPreview.Rows(itemidx).DataBoundItem, System.Data.DataRowView).Row.Item("ItemNumber")

        Catch ex As Exception
            Dim strMsg As String = Title & " , Error  - unable to read preview list"
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub

    Private Sub btnPreviousPreview_Click(sender As System.Object, e As System.EventArgs)
        If dtPreview.Rows.Count = 0 Then
            Exit Sub
        End If

        If dgvPreview.SelectedRows.Count > 0 Then

            If dgvPreview.SelectedRows(0).Index > 0 Then
                ' Setting CurrentCell moves the selection one row up. The guard uses the selected
                ' row's index, but the move is based on the current cell's row.
                Me.dgvPreview.CurrentCell = Me.dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex - 1).Cells(0)
                setTextPositionsPreview()
            End If

        End If
    End Sub

    Private Sub btnNextPreview_Click(sender As System.Object, e As System.EventArgs)
        If dtPreview.Rows.Count = 0 Then
            Exit Sub
        End If

        If dgvPreview.SelectedRows.Count > 0 Then

            ' The upper bound keeps the move from going past the last grid row.
            If dgvPreview.SelectedRows(0).Index < dgvPreview.Rows.Count - 1 Then
                Me.dgvPreview.CurrentCell = Me.dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex + 1).Cells(0)
                setTextPositionsPreview()
            End If
        End If
    End Sub

    Private Sub btnRemovePreview_Click(sender As System.Object, e As System.EventArgs)

        If dgvPreview.SelectedRows.Count = 0 Then
            Exit Sub
        End If

        ' Removing a bound grid row deletes the underlying DataRow. AcceptChanges then commits the
        ' deletion, so dtPreview.Rows.Count drops.
        dgvPreview.Rows.RemoveAt(dgvPreview.SelectedRows(0).Index)
        dtPreview.AcceptChanges()
        setTextPositionsPreview()

    End Sub

    ''' <summary>
    ''' Marking the routed event handled stops it from bubbling to parent elements.
    ''' </summary>
    Private Sub cmbDefaultShipMethod_SelectionChanged(ByVal sender As Object, e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub cmbPrintAcrobat_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub NumericPrintCopies_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub btnPrintAll_Click(sender As System.Object, e As System.EventArgs)

        'check valid input time 
        txtDeliveryTime.Text = SharedFunctions.StripWhiteSpace.stripped(txtDeliveryTime.Text)

        ' The time is stripped of whitespace first, so input such as " 14 30" can still pass the
        ' hhmm check.
        If Not SharedFunctions.verifyTime.is24HrFormat(txtDeliveryTime.Text) Then
            MessageBox.Show("Delivery time must be in a hhmm (24hr) format.", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If dtPreview.Rows.Count = 0 Then
            MessageBox.Show("No Order Lines have been Added to the Preview", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' MessageBox.Show returns a DialogResult (OK = 1, Cancel = 2) that is stored as a string
        ' and compared numerically. Because Cancel exits here, only OK (1) goes on, so the PDF
        ' path check below always applies.
        Dim strRelease As String = MessageBox.Show("Release Purchase Order Lines?", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If strRelease = MsgBoxResult.Cancel Then
            Exit Sub
        End If

        If cmbDefaultShipMethod.SelectedIndex < 0 Then
            MessageBox.Show("Ship method must be selected!", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim intItemIDX As Integer = cmbAccountIDs.SelectedIndex
        If intItemIDX < 0 Then
            Exit Sub
        End If

        Dim intCount As Integer
        For intCount = 0 To dtPreview.Rows.Count - 1
            ' Every preview row's DateReq is replaced by the picker date combined with the
            ' delivery time, overriding the per-line lead-time dates.
            dtPreview.Rows(intCount).Item("DateReq") = SharedFunctions.cmbDate.InPutValues(wfDateTimeSetDeliveryDate.Value, txtDeliveryTime.Text)
        Next

        dtPreview.AcceptChanges()

        If strRelease = 1 Then
            If cmbPrintAcrobat.SelectedIndex = 1 And filepath = "" Then
                MessageBox.Show("The file path where PDF documents are saved must be specified.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        End If

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' When the caption already reads Order_saved, the order has been released, and only the
        ' print, save and log steps run again.
        If txtCaptionText.Text <> "Order_saved" Then

            If Not addPurchaseOrderID() Then Exit Sub

            Dim DateReq As DateTime = New DateTime
            Dim GrandTotal As Decimal = New Decimal
            ' This is read after the stamping loop, so it is the chosen delivery date and time. A
            ' value at or before Now prints as "At Once".
            DateReq = DateTime.Parse(dtPreview.Rows(0).Item("DateReq"))

            Dim intCountX As Integer
            For intCountX = 0 To dtPreview.Rows.Count - 1
                dtPreview.Rows(intCountX).Item("DateReq") = SharedFunctions.cmbDate.InPutValues(wfDateTimeSetDeliveryDate.Value, txtDeliveryTime.Text)
                GrandTotal += dtPreview.Rows(intCountX).Item("UnitPrice") * dtPreview.Rows(intCountX).Item("OrderQty")
            Next

            semail.GrandTotal = GrandTotal

            Dim strReq As String
            If DateReq <= Now Then
                'call now
                strReq = "Date Required:    At Once"
            Else
                'call date and time
                strReq = "Date Required: " + DateReq.ToShortDateString
            End If

            semail.DateRequired = strReq

            If Not semail.load(dtIndex.Rows(intItemIDX).Item("AccountID"), My.Settings.UserID, m_UserS) Then
                Exit Sub
            End If

            semail.Notes = txtNotes.Text

            ' These indexes pick the invoice and delivery rows in dtBadr and the row in dtSadr.
            ' Columns 6 to 9 then get text labels for the printed order.
            Dim intIDX As Integer = semail.cinvoice
            Dim intDV As Integer = semail.cdelivery
            Dim intSV As Integer = semail.ssales

            ' Only non-empty values get a prefix, so blank fields don't print as a bare label.
            If semail.dtBadr.Rows(intIDX).Item(6) > "" Then
                semail.dtBadr.Rows(intIDX).Item(6) = "tel: " + semail.dtBadr.Rows(intIDX).Item(6) 'tel
            End If

            If semail.dtBadr.Rows(intIDX).Item(8) > "" Then
                semail.dtBadr.Rows(intIDX).Item(8) = "fax: " + semail.dtBadr.Rows(intIDX).Item(8) 'fax
            End If

            If semail.dtBadr.Rows(intIDX).Item(9) > "" Then
                semail.dtBadr.Rows(intIDX).Item(9) = "contact: " + semail.dtBadr.Rows(intIDX).Item(9) 'contact
            End If

            If semail.dtBadr.Rows(intIDX).Item(7) > "" Then
                semail.dtBadr.Rows(intIDX).Item(7) = "email: " + semail.dtBadr.Rows(intIDX).Item(7) 'email
            End If

            If semail.dtBadr.Rows(intDV).Item(6) > "" Then
                semail.dtBadr.Rows(intDV).Item(6) = "tel: " + semail.dtBadr.Rows(intDV).Item(6) 'tel
            End If

            If semail.dtBadr.Rows(intDV).Item(8) > "" Then
                semail.dtBadr.Rows(intDV).Item(8) = "fax: " + semail.dtBadr.Rows(intDV).Item(8) 'fax
            End If

            If semail.dtBadr.Rows(intDV).Item(9) > "" Then
                semail.dtBadr.Rows(intDV).Item(9) = "contact: " + semail.dtBadr.Rows(intDV).Item(9) 'contact
            End If


            If semail.dtBadr.Rows(intDV).Item(7) > "" Then
                semail.dtBadr.Rows(intDV).Item(7) = "email: " + semail.dtBadr.Rows(intDV).Item(7) 'email
            End If


            If semail.dtSadr.Rows(intSV).Item(6) > "" Then
                semail.dtSadr.Rows(intSV).Item(6) = "tel: " + semail.dtSadr.Rows(intSV).Item(6) 'tel
            End If

            If semail.dtSadr.Rows(intSV).Item(8) > "" Then
                semail.dtSadr.Rows(intSV).Item(8) = "fax: " + semail.dtSadr.Rows(intSV).Item(8) 'fax
            End If

            If semail.dtSadr.Rows(intSV).Item(7) > "" Then
                semail.dtSadr.Rows(intSV).Item(7) = "email: " + semail.dtSadr.Rows(intSV).Item(7) 'email
            End If

            If semail.dtSadr.Rows(intSV).Item(9) > "" Then
                semail.dtSadr.Rows(intSV).Item(9) = "contact: " + semail.dtSadr.Rows(intSV).Item(9) 'contact
            End If

            Dim shipIdx = cmbDefaultShipMethod.SelectedIndex
            ' The ship method text is looked up in cache table 1 by the combo's index, so the
            ' combo's items must be in the same order as that table.
            semail.ShipMethod = "Ship Method:  " + dsoeAttributesCache.Tables(1).Rows(shipIdx).Item("ShipMethod")

            ' If the release fails, the method exits before the Order_saved flag is set, so the
            ' next press allocates IDs and releases again.
            If Not releasePurchaseOrderLines() Then
                Exit Sub
            End If

        End If

        ' The flag is set as soon as the release succeeds, so a print or PDF failure followed by a
        ' retry doesn't release the lines a second time.
        txtCaptionText.Text = "Order_saved"

        ' Only the first row's purchase order ID is shown.
        lblPurchaseReference.Text = "Purchase Reference: " + dtPreview.Rows(0).Item("PurchaseOrder")

        ' typeID stays empty. refID records "print" or "pdf", or stays empty if another output
        ' index is selected.
        Dim typeID As String = ""
        Dim refID As String = ""
        Dim strFilename As String = ""

        If cmbPrintAcrobat.SelectedIndex = 0 Then
            If Not printPO() Then
                Exit Sub
            End If

            refID = "print"

        ElseIf cmbPrintAcrobat.SelectedIndex = 1 Then
            If Not SaveAsPDF() Then
                Exit Sub
            End If

            refID = "pdf"
        End If

        'log this documnet
        Try
            ' The log call is reached only if the chosen output succeeded. Its failure is logged
            ' but doesn't stop the preview from being cleared.
            Dim bseLog As IBse = DirectCast(Activator.GetObject(GetType(IBse), locationURI), IBse)
            bseLog.documentLogInsert(typeID, filepath, "pur", My.Settings.UserID, My.Computer.Name, refID)
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Dim strMsg As String = Title & " , Error  - unable to save document log entry "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try

        ' The preview is cleared only after output succeeds, so a failed print keeps the rows for
        ' a retry with the Order_saved flag still set.
        dtPreview.Clear()

        lblPreviewRow.Text = "Row 0 of 0"

    End Sub

    ''' <summary>
    ''' Each preview row gets its own call to oeWorkOrderget with "SR" appended, and that ID is
    ''' written to both PurchaseOrder and StockOrder. Any exception returns False, and
    ''' btnPrintAll_Click stops before release.
    ''' </summary>
    Private Function addPurchaseOrderID() As Boolean
        Try
            'addPurchaseOrderID

            Dim orderBse As IorderEntry = DirectCast(Activator.GetObject(GetType(IorderEntry), locationURI), IorderEntry)

            Dim intCount As Integer
            For intCount = 0 To dtPreview.Rows.Count - 1
                Dim strPOrderID As String = orderBse.oeWorkOrderget(My.Settings.AccountID, My.Settings.UserID, m_UserS) & "SR"
                dtPreview.Rows(intCount).Item("PurchaseOrder") = strPOrderID
                dtPreview.Rows(intCount).Item("StockOrder") = strPOrderID
            Next
            dtPreview.AcceptChanges()
        Catch ex As Exception
            Dim strMsg As String = Title & " , Error  - unable to add purchase orders "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            Return False
        End Try

        Return True
    End Function

    Private Function releasePurchaseOrderLines() As Boolean
        Try
            Dim intItemIDX As Integer = cmbAccountIDs.SelectedIndex

            Dim orderBse As IinvStkReOrder = DirectCast(Activator.GetObject(GetType(IinvStkReOrder), locationURI), IinvStkReOrder)
            ' The whole preview table is sent with the supplier's AccountID from dtIndex and the
            ' ship method's SelectedValue. A remote exception is logged and reported as False.
            orderBse.release(dtPreview, 2, 1, dtIndex.Rows(intItemIDX).Item("AccountID"), cmbDefaultShipMethod.SelectedValue, My.Settings.UserID, m_UserS)

        Catch ex As Exception
            Dim strMsg As String = Title & " , Error  - unable to release stock purchase orders "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' A folder that still exists is preselected. On OK, filepath is updated, and it is used both
    ''' by the PDF path check and by the document log entry.
    ''' </summary>
    Private Sub btnFilePath_Click(sender As System.Object, e As System.EventArgs)

        Dim myFolderDialog As New FolderBrowserDialog
        If My.Computer.FileSystem.DirectoryExists(filepath) Then
            myFolderDialog.SelectedPath = filepath
        End If

        If myFolderDialog.ShowDialog() = (System.Windows.Forms.DialogResult.OK) Then 'dialog box - browse for folder
            filepath = myFolderDialog.SelectedPath

            btnFilePath.ToolTip = "PDF Document Storage FilePath: " + filepath
            lblpdfFilepath.Text = "filepath: " + filepath
        End If

    End Sub

End Class
