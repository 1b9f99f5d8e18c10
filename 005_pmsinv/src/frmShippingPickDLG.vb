''' <summary>
''' Modal dialog for choosing what to do with an order line: picked, remove, not picked or cancel.
''' The caller sets Qty before showing it and reads optionSel afterwards. Every choice closes with
''' DialogResult.OK, so only optionSel tells the choices apart. Picked first checks the entered
''' quantity, and a failed check keeps the dialog open.
''' </summary>
Public Class frmShippingPickDLG
    ''' <summary>
    ''' optionSel codes: 1 picked, 2 remove, 3 not picked, 4 cancel.
    ''' </summary>
    Public optionSel, Qty As Integer

    Private Sub frmShippingPickDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Left = CInt((Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2)
        Me.Top = CInt((Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2)
        txtQty.Text = CStr(Qty)
    End Sub

    Private Sub lblPicked_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblPicked.Click
        optionSel = 1
        txtQty_MouseLeave(sender, e)
        ' A failed check sets 4, so returning here leaves DialogResult unset and the form stays
        ' open.
        If optionSel = 4 Then Return
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub lblRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblRemove.Click
        optionSel = 2
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub lblCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCancel.Click
        optionSel = 4
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub lblNotPicked_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblNotPicked.Click
        optionSel = 3
        DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub txtQty_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Not SharedFunctions.WholeNumber.valid(txtQty.Text) Then
            MessageBox.Show("Qty must be a whole number", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            optionSel = 4 'Cancel.
            Return
        End If

        ' The limit is the order quantity: with Qty 5, an entry of 6 is rejected and 5 passes.
        If CInt(txtQty.Text) > Qty Then
            MessageBox.Show("Qty greater than order quantity", "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            optionSel = 4 'Cancel.
            Return
        End If


    End Sub

End Class
