' Builds and releases a preview list of purchase order lines held in dtPreview and shown in
' dgvPreview. The user moves through and removes preview rows, and addReqDate sets the delivery
' picker to the latest required date. On print, btnPrintAll_Click checks its inputs and gives
' every row the chosen delivery date and time. It then fills the semail header and address data
' and releases the lines through a remote IpurchasingOrders object. Last it prints or saves a PDF,
' logs the document through a remote IBse, and clears the preview. The text "Order_saved" in
' txtCaptionText marks that the lines have been released, and setTextPositionsPreview resets that
' text to "Preview".
Imports SharedFunctions
Imports SharedFunctions.StripWhiteSpace
Imports SharedFunctions.verifyTime
Imports System.Data.SqlClient
Imports System.IO
Imports System.Configuration.ConfigurationManager
Imports System.Printing
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Web

Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp

Imports rem_gen
Imports rem_gen.ImasterItems
Imports rem_gen.InVol


Partial Public Class pur_backorders_print_page
    Inherits System.Windows.Controls.Page




    ''' <summary>
    ''' Sets wfDateTimeSetDeliveryDate to the latest DateReq in the preview; rows dated day 3, 10
    ''' and 5 of one month give day 10. Returns False, leaving the picker unchanged, when the table
    ''' is empty or a date fails to parse; a parse failure is logged.
    ''' </summary>
    Private Function addReqDate() As Boolean

        Dim dcount As Integer, drequired As Date

        Try
            If dtPreview.Rows.Count = 0 Then Return False
            drequired = Date.Parse(dtPreview.Rows(0).Item("DateReq"))

            ' The loop starts again at row 0, which only compares the first date with itself.
            For dcount = 0 To dtPreview.Rows.Count - 1
                If drequired < Date.Parse(dtPreview.Rows(dcount).Item("DateReq")) Then
                    drequired = Date.Parse(dtPreview.Rows(dcount).Item("DateReq"))
                End If

            Next
            wfDateTimeSetDeliveryDate.Value = drequired

        Catch ex As Exception
            Dim msg As String
            msg = Title & " , Error  - unable to add date required "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Return False
        End Try
        Return True

    End Function

    Private Sub dgvPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPreview.Click
        setTextPositionsPreview()
    End Sub
    Private Sub dgvPreview_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvPreview.Sorted
        setTextPositionsPreview()
    End Sub
    ''' <summary>
    ''' Resetting the caption to "Preview" clears the "Order_saved" mark, so after any grid click or
    ''' sort the next print runs the release again.
    ''' </summary>
    Private Sub setTextPositionsPreview()

        Try
            Dim selectedRow As Integer
            selectedRow = -1
            lblPreviewRow.ToolTip = "Preview orders index"
            txtCaptionText.Text = "Preview"

            If dgvPreview.SelectedRows.Count > 0 Then
                selectedRow = dgvPreview.SelectedRows(0).Index
            End If

            ' The index is shown 1-based, and with no selection it reads "Row 0 of N".
            lblPreviewRow.Text = "Row " & (selectedRow + 1).ToString & " of " & dgvPreview.Rows.Count.ToString

            If selectedRow < 0 Then Exit Sub
            ' ItemNumber is read through the bound DataRowView, so it stays right after sorting,
            ' when grid order no longer matches table order.
            lblPreviewRow.ToolTip = "Selected item: " + CType(dgvPreview.Rows(selectedRow).DataBoundItem, System.Data.DataRowView).Row.Item("ItemNumber")

        Catch ex As Exception
            Dim msg As String
            msg = Title & " , Error  - unable to read preview list"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
    End Sub


    Private Sub btnPreviousPreview_Click(sender As System.Object, e As System.EventArgs)

        If dtPreview.Rows.Count = 0 Then Exit Sub

        ' Only moves when a row is selected and it is not the first one, so the index above never
        ' drops below zero.
        If dgvPreview.SelectedRows.Count > 0 Then
            If dgvPreview.SelectedRows(0).Index > 0 Then
                dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex - 1).Cells(0)
                setTextPositionsPreview()
            End If
        End If
    End Sub

    Private Sub btnNextPreview_Click(sender As System.Object, e As System.EventArgs)

        If dtPreview.Rows.Count = 0 Then Exit Sub
        If dgvPreview.SelectedRows.Count > 0 Then
            ' Only moves when the selected row is not the last one, so the index below never
            ' passes the end.
            If dgvPreview.SelectedRows(0).Index < dgvPreview.Rows.Count - 1 Then
                dgvPreview.CurrentCell = dgvPreview.Rows(dgvPreview.CurrentCell.RowIndex + 1).Cells(0)
                setTextPositionsPreview()
            End If
        End If
    End Sub

    Private Sub btnRemovePreview_Click(sender As System.Object, e As System.EventArgs)

        ' Deleting a bound grid row only marks its DataRow as deleted. AcceptChanges removes it,
        ' so later loops over dtPreview do not read a deleted row.
        If dgvPreview.SelectedRows.Count = 0 Then Exit Sub
        dgvPreview.Rows.RemoveAt(dgvPreview.SelectedRows(0).Index)
        dtPreview.AcceptChanges()
        setTextPositionsPreview()
    End Sub

    ''' <summary>
    ''' Marking these routed events handled stops them bubbling to parent elements.
    ''' </summary>
    Private Sub cmbDefaultShipMethod_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub
    Private Sub cmbPrintAcrobat_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub

    Private Sub NumericPrintCopies_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        e.Handled = True
    End Sub


    Private Sub btnPrintAll_Click(sender As System.Object, e As System.EventArgs)

        ' The stripped text is written back, so the time checked here is the same one later joined
        ' to the date.
        txtDeliveryTime.Text = stripped(txtDeliveryTime.Text)
        If Not is24HrFormat(txtDeliveryTime.Text) Then
            MessageBox.Show(txtDeliveryTime, "Delivery time must be in a hhmm (24hr) format.", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If dtPreview.Rows.Count = 0 Then
            MessageBox.Show("No Order Lines have been Added to the Preview", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim msgprint As String = MessageBox.Show("Release Purchase Order Lines?", Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)
        If msgprint = DialogResult.Cancel Then Exit Sub

        If cmbDefaultShipMethod.SelectedIndex < 0 Then
            MessageBox.Show("Ship method must be selected!", Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If


        Dim accRowI = cmbAccountIDs.SelectedIndex

        ' With no account selected the method returns without any message.
        If accRowI < 0 Then Exit Sub
        Dim dcount As Integer

        ' Every row gets the same date and time from the picker, which replaces the per-line dates
        ' that addReqDate read.
        For dcount = 0 To dtPreview.Rows.Count - 1
            dtPreview.Rows(dcount).Item("DateReq") = cmbDate.InPutValues(wfDateTimeSetDeliveryDate.Value, txtDeliveryTime.Text)

        Next
        dtPreview.AcceptChanges()

        If msgprint = DialogResult.OK Then
            ' The PDF option needs a folder chosen through btnFilePath_Click.
            If cmbPrintAcrobat.SelectedIndex = 1 And filepath = "" Then
                MessageBox.Show("The file path where PDF documents are saved must be specified.", Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
        End If
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' Once the lines are released, a second press skips building the email data and the
        ' release, and only prints or saves again.
        If txtCaptionText.Text <> "Order_saved" Then
            'setup email format
            Dim drequired As New Date, totalvalue As Decimal

            ' Row 0 stands for the whole order, since every row was just given the same date.
            drequired = Date.Parse(dtPreview.Rows(0).Item("DateReq"))
            totalvalue = 0

            ' The total is the sum of UnitPrice × OrderQty; 3 × 4.50 plus 1 × 10 gives 23.50.
            For dcount = 0 To dtPreview.Rows.Count - 1
                totalvalue = dtPreview.Rows(dcount).Item("UnitPrice") * dtPreview.Rows(dcount).Item("OrderQty") + totalvalue
            Next dcount


            semail.GrandTotal = totalvalue

            Dim drequired_str As String
            ' A date at or before now is shown as "At Once".
            If drequired <= Now Then
                drequired_str = "Date Required:    At Once"
            Else
                drequired_str = "Date Required: " & drequired.ToShortDateString
            End If

            semail.DateRequired = drequired_str
            ' If loading fails, the caption is left unchanged, so the next press runs the whole
            ' sequence again.
            If semail.load(dtIndex.Rows(accRowI).Item("AccountID"), My.Settings.UserID, m_UserS) = False Then Exit Sub
            semail.Notes = txtNotes.Text

            Dim invcidX, deliveryX, saleX As Integer
            invcidX = semail.cinvoice
            deliveryX = semail.cdelivery
            saleX = semail.ssales

            ' Columns 6 to 9 of the invoice, delivery and sales address rows get a label prefix,
            ' and only when they are not empty.
            If semail.dtBadr.Rows(invcidX).Item(6) > "" Then semail.dtBadr.Rows(invcidX).Item(6) = "tel: " + semail.dtBadr.Rows(invcidX).Item(6)
            If semail.dtBadr.Rows(invcidX).Item(8) > "" Then semail.dtBadr.Rows(invcidX).Item(8) = "fax: " + semail.dtBadr.Rows(invcidX).Item(8)
            If semail.dtBadr.Rows(invcidX).Item(9) > "" Then semail.dtBadr.Rows(invcidX).Item(9) = "contact: " + semail.dtBadr.Rows(invcidX).Item(9)
            If semail.dtBadr.Rows(invcidX).Item(7) > "" Then semail.dtBadr.Rows(invcidX).Item(7) = "email: " + semail.dtBadr.Rows(invcidX).Item(7)
            If semail.dtBadr.Rows(deliveryX).Item(6) > "" Then semail.dtBadr.Rows(deliveryX).Item(6) = "tel: " + semail.dtBadr.Rows(deliveryX).Item(6)
            If semail.dtBadr.Rows(deliveryX).Item(8) > "" Then semail.dtBadr.Rows(deliveryX).Item(8) = "fax: " + semail.dtBadr.Rows(deliveryX).Item(8)
            If semail.dtBadr.Rows(deliveryX).Item(9) > "" Then semail.dtBadr.Rows(deliveryX).Item(9) = "contact: " + semail.dtBadr.Rows(deliveryX).Item(9)
            If semail.dtBadr.Rows(deliveryX).Item(7) > "" Then semail.dtBadr.Rows(deliveryX).Item(7) = "email: " + semail.dtBadr.Rows(deliveryX).Item(7)

            If semail.dtSadr.Rows(saleX).Item(6) > "" Then semail.dtSadr.Rows(saleX).Item(6) = "tel: " + semail.dtSadr.Rows(saleX).Item(6)
            If semail.dtSadr.Rows(saleX).Item(8) > "" Then semail.dtSadr.Rows(saleX).Item(8) = "fax: " + semail.dtSadr.Rows(saleX).Item(8)
            If semail.dtSadr.Rows(saleX).Item(7) > "" Then semail.dtSadr.Rows(saleX).Item(7) = "email: " + semail.dtSadr.Rows(saleX).Item(7)
            If semail.dtSadr.Rows(saleX).Item(9) > "" Then semail.dtSadr.Rows(saleX).Item(9) = "contact: " + semail.dtSadr.Rows(saleX).Item(9)

            Dim shipMethodSelected As Integer = cmbDefaultShipMethod.SelectedIndex

            ' The selected index is used as a row number in the cache's second table, so the combo
            ' items must be in the same order as that table.
            semail.ShipMethod = "Ship Method:  " + dsoeAttributesCache.Tables(1).Rows(shipMethodSelected).Item("ShipMethod")


            ' A failed release exits before "Order_saved" is set, so the release can be tried
            ' again.
            If releasePurchaseOrderLines() = False Then Exit Sub

        End If

        txtCaptionText.Text = "Order_saved"

        lblPurchaseReference.Text = "Purchase Reference: " + dtPreview.Rows(0).Item("PurchaseOrder")

        Dim item_str, sdate_str, method_str As String
        item_str = ""
        sdate_str = ""
        method_str = ""
        ' Index 0 prints and index 1 saves a PDF. Any other index does neither, and the log entry
        ' is still written with an empty type.
        If cmbPrintAcrobat.SelectedIndex = 0 Then
            If printPO() = False Then Exit Sub
            sdate_str = "print"
        ElseIf cmbPrintAcrobat.SelectedIndex = 1 Then
            If SaveAsPDF() = False Then Exit Sub
            sdate_str = "pdf"
        End If


        ' A failed log write is reported, but the preview is still cleared afterwards.
        Try
        Dim isob As IBse = _
              Activator.GetObject(GetType(IBse), _
              locationURI)

        isob.documentLogInsert(item_str, filepath, "pur", My.Settings.UserID, My.Computer.Name, sdate_str)
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = Cursors.Default
            ErrorMsgWrite.WriteMsg(Title & " , Error  - unable to save document log entry ", ex.Message, True)
        End Try

        dtPreview.Clear()
        lblPreviewRow.Text = "Row 0 of 0"

        Exit Sub

    End Sub
    ''' <summary>
    ''' Sends the whole preview table, the ship method value, the selected account, and the purchase
    ''' order from row 0 to the remote service. Any exception is logged and gives False.
    ''' </summary>
    Private Function releasePurchaseOrderLines() As Boolean

        Try
            Dim obj2 As IpurchasingOrders, accRowS As Integer
            obj2 = Activator.GetObject(GetType(IpurchasingOrders), locationURI)
            accRowS = cmbAccountIDs.SelectedIndex
            dtPreview.AcceptChanges()

            obj2.OrderLineUpdate(dtPreview, cmbDefaultShipMethod.SelectedValue, dtIndex.Rows(accRowS).Item("AccountID"), dtPreview.Rows(0).Item("PurchaseOrder"), 2, My.Settings.UserID, m_UserS)

        Catch ex As Exception
            Dim msg As String
            msg = Title & " , Error  - Purchase lines not released  "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
            Return False
        End Try
        Return True

    End Function

    Private Sub btnFilePath_Click(sender As Object, e As System.EventArgs)
        Dim FolderBrowserDialog1 As New FolderBrowserDialog

        ' The dialog opens at the current folder only if it still exists. On cancel, the existing
        ' filepath is kept.
        If My.Computer.FileSystem.DirectoryExists(filepath) Then FolderBrowserDialog1.SelectedPath = filepath
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            filepath = FolderBrowserDialog1.SelectedPath
            btnFilePath.ToolTip = "PDF Document Storage FilePath: " + filepath
            lblpdfFilepath.Text = "filepath: " + filepath

        End If
    End Sub

End Class
