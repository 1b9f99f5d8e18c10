Imports System.Windows.Forms.Screen
Imports System.Net.Sockets
Public Class frmAddTxModifyDLG
    'create public variable so that if user cancels, the code does not accept the change
    Public cancel As Boolean = False

    Private Sub frmAddTxModifyDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Centers the form on the users screen
        Me.Left = (Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        ' Uses the primary screen even if the form opens on another monitor; the result is rounded
        ' to whole pixels, e.g. (1920 - 410) / 2 = 755.
        Me.Top = (Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
    End Sub

    Private Sub txtTaxValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTaxValue.TextChanged
        'clears previous entry
        Me.ErrorProvider1.SetError(txtTaxValue, "")

        'checks for format of decimal value
        If Not SharedFunctions.verifyDecimal.valid(txtTaxValue.Text) Then
            Me.ErrorProvider1.SetError(txtTaxValue, "Value must be in a ##.00 format")
        End If
    End Sub
    Private Sub cmdLoadItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLoadItem.Click
        'keeps the dialog open while the tax value is not a valid decimal
        If Not SharedFunctions.verifyDecimal.valid(txtTaxValue.Text) Then
            Me.ErrorProvider1.SetError(txtTaxValue, "Value must be in a ##.00 format")
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        'Sets Dialog Result
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Both buttons return DialogResult.OK, so callers can tell cancel from accept only by this
        ' field.
        Me.cancel = True
        'Sets Dialog Result
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

End Class
