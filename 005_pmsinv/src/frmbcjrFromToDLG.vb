''' <summary>
''' Dialog that collects a date range from two pickers. fromDate and tillDate are filled from the
''' pickers on load and kept in step on each change, so they are readable after the dialog closes.
''' Both buttons close with OK, and only the cancel button sets the public cancel flag that the
''' caller must check.
''' </summary>
Public Class frmbcjrFromToDLG

    Public cancel As Boolean = False
    Public fromDate As Date
    Public tillDate As Date

    Private Sub frmbcjrFromToDLG_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2

        fromDate = DateTimePicker1.Value
        tillDate = DateTimePicker2.Value

    End Sub

    Private Sub cmdLoadItem_Click(sender As Object, e As EventArgs) Handles cmdLoadItem.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        cancel = True
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub DateTimePicker1_ValueChanged(sender As Object, e As EventArgs) Handles DateTimePicker1.ValueChanged
        fromDate = DateTimePicker1.Value
    End Sub

    Private Sub DateTimePicker2_ValueChanged(sender As Object, e As EventArgs) Handles DateTimePicker2.ValueChanged
        tillDate = DateTimePicker2.Value
    End Sub
End Class
