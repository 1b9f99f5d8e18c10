' Shows a dialog that collects a receipt amount and a payment reference. OK checks both fields and
' keeps the dialog open on any error. It stores the amount in Value only when every check passes.
' Cancel sets the Cancel flag but still closes with OK, so callers must read Cancel rather than
' the dialog result.
Imports SharedFunctions

Public Class frmbcModeDLG
    Public Cancel As Boolean = False
    Public Value As Decimal
    Private Sub frmbcModeDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Left = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        cmbPayType.SelectedIndex = 0
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Clears messages left over from an earlier failed attempt before re-checking.
        ErrorProvider1.SetError(txtReceipt, "")
        ErrorProvider1.SetError(txtPaymentReference, "")
        ' Starts from OK, and each failed check resets the result to None, which keeps the form
        ' open.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        If Me.txtPaymentReference.Text = "" Then
            ErrorProvider1.SetError(txtPaymentReference, "Payment reference must be supplied")
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End If

        ' Exits at once so CDec below never sees text that failed the format check.
        If Not verifyDecimal.valid(Me.txtReceipt.Text) Then

            ErrorProvider1.SetError(Me.txtReceipt, "Value must be in a ##.00 format.")
            Me.DialogResult = System.Windows.Forms.DialogResult.None
            Exit Sub
        End If
        If CDec(Me.txtReceipt.Text) < 0 Then
            ErrorProvider1.SetError(Me.txtReceipt, "Value cannot be negative")
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End If
        If CDec(Me.txtReceipt.Text) = 0 Then
            ErrorProvider1.SetError(Me.txtReceipt, "Value cannot be zero")
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End If

        ' The reference, sign and zero checks all run first, so an empty reference and an amount
        ' of 0 are both flagged in one click.
        If Me.DialogResult = Windows.Forms.DialogResult.None Then
            Exit Sub
        End If
        Me.Value = CDec(Me.txtReceipt.Text)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Cancel = True
        ' Closes with OK even on cancel, so the Cancel flag is the only way to tell the two apart.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

End Class
