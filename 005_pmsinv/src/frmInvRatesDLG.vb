' Shows the tax codes the caller puts in dtItemTaxCodes and, for the chosen code, the items mapped
' to it, which it fetches from a remoting server at locationURI. The caller must fill
' dtItemTaxCodes and set UserID and UserS before showing the form, because Load builds the combo
' box from that table and every server call passes those two values. Changing the combo selection
' reloads dtItems into the grid. The add and delete buttons update the mapping on the server and
' then patch dtItems locally instead of reloading it. The lf flag holds off server reloads until
' Load has filled the combo box.
Imports rem_gen
Imports pmsPrintFunctions

Public Class frmInvRatesDLG
    Private m_UserID As Integer
    Private m_UserS As String
    Private Per As New Permissions
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & _
    My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Row order must match the combo box item order, because cmbTaxCode.SelectedIndex is used
    ''' directly as a row index into this table.
    ''' </summary>
    Public dtItemTaxCodes As New DataTable
    Public taxTypeID As Integer
    ''' <summary>
    ''' Stays 0 while loadRates sets SelectedIndex, so the SelectedIndexChanged that this raises
    ''' does not call the server. Load then sets it to 1 and loads the items once itself.
    ''' </summary>
    Private lf As Integer
    Dim dtItems As New DataTable

    Public WriteOnly Property UserID() As Integer
        Set(ByVal Value As Integer)
            m_UserID = Value
        End Set
    End Property
    Public WriteOnly Property UserS() As String
        Set(ByVal Value As String)
            m_UserS = Value
        End Set
    End Property
    Private Sub frmInvRatesDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Centres the form on the primary screen; for example, a 1920-pixel screen and a 600-pixel
        ' form give Left = 660.
        Me.Left = CInt((Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2)
        Me.Top = CInt((Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2)
        loadRates()
        lf = 1
        loadTaxCodeItems()
    End Sub
    Private Sub loadRates()
        For i As Integer = 0 To dtItemTaxCodes.Rows.Count - 1
            ' Each entry reads like "GST  -  %10" for TaxCode GST and TaxRate 10, added in table
            ' row order.
            cmbTaxCode.Items.Add(dtItemTaxCodes.Rows(i).Item("TaxCode") + "  -  %" + dtItemTaxCodes.Rows(i).Item("TaxRate").ToString)
        Next
        If cmbTaxCode.Items.Count > 0 Then
            cmbTaxCode.SelectedIndex = 0
        End If
    End Sub
    Private Sub loadTaxCodeItems()
        If lf = 0 Then Exit Sub
        Try
            dtItems.Clear()
            ' GetObject only builds a proxy; the server is first contacted when
            ' loadItemTaxCodeMapping is invoked.
            Dim myServices As Iaccounts_rpt = _
            CType(Activator.GetObject(GetType(Iaccounts_rpt), locationURI), Iaccounts_rpt)
            ' If no code is selected, tax code ID 0 is sent.
            Dim taxCodeID As Integer = 0
            If cmbTaxCode.SelectedIndex >= 0 Then
                taxCodeID = CInt(dtItemTaxCodes.Rows(cmbTaxCode.SelectedIndex).Item("TaxCodeID"))
            End If
            ' dtItems is replaced by a copy of the result, so the grid must be rebound to the new
            ' table on the next line.
            dtItems = myServices.loadItemTaxCodeMapping(taxCodeID, m_UserID, m_UserS).Copy
            dgItems.DataSource = dtItems
            captionText()

        Catch ex As Exception
            Dim strMsg As String
            strMsg = Text + " , Error  - unable to load item rates "
            ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
        End Try
    End Sub
    Private Sub captionText()
        Dim i As Integer = dgItems.CurrentRowIndex
        ' For example, current row index 2 of a 5-row table gives "Row 3 of 5".
        dgItems.CaptionText = "Row " + (i + 1).ToString + " of " + dtItems.Rows.Count.ToString
    End Sub
    Private Sub cmbTaxCode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTaxCode.SelectedIndexChanged
        loadTaxCodeItems()
    End Sub

    Private Sub cmdSelectNewItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSelectNewItem.Click
        If lf = 0 Then Exit Sub
        If cmbTaxCode.SelectedIndex < 0 Then Exit Sub
        ' Only UserType 2 may change mappings; the delete button applies the same check.
        If My.Settings.UserType <> 2 Then
            MsgBox("You do not have permission for this action", MsgBoxStyle.OkOnly, Text)
            Exit Sub
        End If
        Using frm As New frmSelectItemIndexOEDialog
        frm.ShowDialog()
        If frm.DialogResult = Windows.Forms.DialogResult.OK Then
            ' The selection dialog's own cancel flag is checked as well as its DialogResult.
            If frm.cancel = True Then Exit Sub
            Try
                Dim myServices2 As IBse = CType(Activator.GetObject(GetType(IBse), locationURI), IBse)
                ' Maps the chosen item to the selected tax code on the server; delete reuses this
                ' call with tax code 0.
                myServices2.updateItemTaxCodeMapping(frm.ItemNo, CInt(dtItemTaxCodes.Rows(cmbTaxCode.SelectedIndex).Item("TaxCodeID")), m_UserID, m_UserS)

                ' If the item is already in the grid, no local row is added.
                For j As Integer = 0 To dtItems.Rows.Count - 1
                    If dtItems.Rows(j).Item("ItemNumber") = frm.ItemNo Then
                        MsgBox("Item exits", MsgBoxStyle.OkOnly, Text)
                        Exit Sub
                    End If
                Next
                Dim dRow As DataRow = dtItems.NewRow
                dRow("ItemNumber") = frm.ItemNo
                dRow("ItemDescription") = frm.ItemDesc
                dRow("BuildBuy") = frm.BuildBuy
                dRow("Category") = ""
                ' The new row goes to the top and is made current, so the caption reads "Row 1 of
                ' N". AcceptChanges leaves the row marked as unchanged.
                dtItems.Rows.InsertAt(dRow, 0)
                dtItems.AcceptChanges()
                dgItems.CaptionText = "No of Items: " & dtItems.Rows.Count.ToString
                lblSelectedItem.Text = "New Item: " + frm.ItemNo
                dgItems.CurrentRowIndex = 0
                captionText()
            Catch ex As Exception
                Dim strMsg As String
                strMsg = Text + " , Error  - unable to update item rate"
                ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            End Try
        End If
        End Using
    End Sub

    Private Sub cmdItemTaxCodeDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdItemTaxCodeDelete.Click
        ' The confirmation is shown before the row, selection and permission checks.
        Dim msg As String = CStr(MsgBox("Delete Item Mapping", MsgBoxStyle.OkCancel, Text))
        Dim i As Integer = dgItems.CurrentRowIndex
        If i < 0 Then Exit Sub
        If msg = vbOK Then
            If cmbTaxCode.SelectedIndex < 0 Then Exit Sub
            If My.Settings.UserType <> 2 Then
                MsgBox("You do not have permission for this action", MsgBoxStyle.OkOnly, Text)
                Exit Sub
            End If
            Try
                Dim myServices2 As IBse = CType(Activator.GetObject(GetType(IBse), locationURI), IBse)
                Dim delRow As DataRow = dtItems.DefaultView(i).Row
                ' Sending tax code 0 removes the item's mapping on the server before the row is
                ' dropped locally.
                myServices2.updateItemTaxCodeMapping(CStr(delRow.Item("ItemNumber")), 0, m_UserID, m_UserS)
                ' The grid shows DefaultView, so CurrentRowIndex indexes the view, not Rows.
                ' AcceptChanges after Delete drops the row from the view.
                delRow.Delete()
                dtItems.AcceptChanges()
                captionText()
            Catch ex As Exception
                Dim strMsg As String
                strMsg = Text + " , Error  - unable to remove item rate mapping "
                ErrorMsgWrite.WriteMsg(strMsg, ex.Message, True)
            End Try

        End If
    End Sub
    Private Sub dgItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgItems.Click
        Dim i As Integer = dgItems.CurrentRowIndex
        If i < 0 Then Exit Sub
        ' Clicking a row shows its item number in the label and refreshes the caption.
        lblSelectedItem.Text = "Selected Item: " + dtItems.Rows(i).Item("ItemNumber")
        captionText()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Setting DialogResult closes the modal dialog and returns OK to the caller.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CopyToClipboardToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        Dim cpdata As New CopyToClipBoard
        ' Copies whatever table is bound to the grid. Passing True keeps the data on the clipboard
        ' after the application exits.
        System.Windows.Clipboard.SetDataObject(cpdata.CopyToClipBoard(CType(Me.dgItems.DataSource, DataTable)), True)
    End Sub

    Private Sub CopyToExcelToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click
        Dim cpdata As New ExcelPrintData
        ' Exports the same grid-bound table that the clipboard option uses.
        cpdata.CopyToExcel(CType(Me.dgItems.DataSource, DataTable), "")
    End Sub
End Class
