Public Class frmMasNewQuoStatusUpdateDLG

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Sub frmMasNewQuoStatusUpdateDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        tooltips()
    End Sub

    Private Sub tooltips()
        Dim ToolTip1 As New ToolTip()
        ' Set up the ToolTip text for the object.
        ToolTip1.ShowAlways = True


        ' These delays are set in milliseconds.
        ToolTip1.AutoPopDelay = 5000
        ToolTip1.InitialDelay = 500
        ToolTip1.SetToolTip(cmdOK, "OK")
        ToolTip1.SetToolTip(cmdCancel, "Cancel")
        ToolTip1.SetToolTip(Label1, "Modify quotation name")
        ToolTip1.SetToolTip(Label2, "Modify quotation status")
    End Sub

    Public NewStatusID As Integer
    Public Cancel As Boolean = False

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Each combo position maps to a stored status code, so this chain must follow the Items
        ' order: New, Waiting, Template, Converted, OnHold. With nothing selected, NewStatusID
        ' keeps its earlier value, which is 0 on a new form.
        If cmbQuotationStatus.SelectedIndex = 0 Then
            NewStatusID = 1
        ElseIf cmbQuotationStatus.SelectedIndex = 1 Then
            NewStatusID = 3
        ElseIf cmbQuotationStatus.SelectedIndex = 2 Then
            NewStatusID = 16
        ElseIf cmbQuotationStatus.SelectedIndex = 3 Then
            NewStatusID = 25
        ElseIf cmbQuotationStatus.SelectedIndex = 4 Then
            NewStatusID = 18
        End If

        Me.DialogResult = DialogResult.OK

    End Sub

    ''' <summary>
    ''' Cancel also returns OK, so callers must check the Cancel flag rather than DialogResult.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Cancel = True
        Me.DialogResult = DialogResult.OK

    End Sub
End Class
