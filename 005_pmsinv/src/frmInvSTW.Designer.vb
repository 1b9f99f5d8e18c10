<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInvSTW
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents grpDebit As System.Windows.Forms.GroupBox
    Friend WithEvents lblReferenceDebit As System.Windows.Forms.Label
    Friend WithEvents txtReference As System.Windows.Forms.TextBox
    Friend WithEvents ListBoxFrom As System.Windows.Forms.ListBox
    Friend WithEvents txtQty As System.Windows.Forms.TextBox
    Friend WithEvents lblQtyDebit As System.Windows.Forms.Label
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents grpDebit2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbTransactionType As System.Windows.Forms.ComboBox
    Friend WithEvents lblTransactionTypeDebit As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents chkSaveRef As System.Windows.Forms.CheckBox
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents lblToLocation As System.Windows.Forms.Label
    Friend WithEvents lblFromLocation As System.Windows.Forms.Label
    Friend WithEvents ListBoxTo As System.Windows.Forms.ListBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInvSTW))
        Me.grpDebit = New System.Windows.Forms.GroupBox
        Me.lblToLocation = New System.Windows.Forms.Label
        Me.lblFromLocation = New System.Windows.Forms.Label
        Me.ListBoxTo = New System.Windows.Forms.ListBox
        Me.cmdClose = New System.Windows.Forms.Button
        Me.grpDebit2 = New System.Windows.Forms.GroupBox
        Me.cmbTransactionType = New System.Windows.Forms.ComboBox
        Me.txtReference = New System.Windows.Forms.TextBox
        Me.lblTransactionTypeDebit = New System.Windows.Forms.Label
        Me.lblReferenceDebit = New System.Windows.Forms.Label
        Me.chkSaveRef = New System.Windows.Forms.CheckBox
        Me.ListBoxFrom = New System.Windows.Forms.ListBox
        Me.txtQty = New System.Windows.Forms.TextBox
        Me.lblQtyDebit = New System.Windows.Forms.Label
        Me.cmdSave = New System.Windows.Forms.Button
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.grpDebit.SuspendLayout()
        Me.grpDebit2.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grpDebit
        '
        Me.grpDebit.Controls.Add(Me.lblToLocation)
        Me.grpDebit.Controls.Add(Me.lblFromLocation)
        Me.grpDebit.Controls.Add(Me.ListBoxTo)
        Me.grpDebit.Controls.Add(Me.cmdClose)
        Me.grpDebit.Controls.Add(Me.ListBoxFrom)
        Me.grpDebit.Controls.Add(Me.txtQty)
        Me.grpDebit.Controls.Add(Me.lblQtyDebit)
        Me.grpDebit.Controls.Add(Me.cmdSave)
        Me.grpDebit.Location = New System.Drawing.Point(1, 1)
        Me.grpDebit.Name = "grpDebit"
        Me.grpDebit.Size = New System.Drawing.Size(370, 295)
        Me.grpDebit.TabIndex = 34
        Me.grpDebit.TabStop = False
        '
        'lblToLocation
        '
        Me.lblToLocation.ForeColor = System.Drawing.Color.DarkBlue
        Me.lblToLocation.Location = New System.Drawing.Point(11, 125)
        Me.lblToLocation.Name = "lblToLocation"
        Me.lblToLocation.Size = New System.Drawing.Size(184, 16)
        Me.lblToLocation.TabIndex = 192
        Me.lblToLocation.Text = "To Location"
        '
        'lblFromLocation
        '
        Me.lblFromLocation.ForeColor = System.Drawing.Color.DarkRed
        Me.lblFromLocation.Location = New System.Drawing.Point(11, 16)
        Me.lblFromLocation.Name = "lblFromLocation"
        Me.lblFromLocation.Size = New System.Drawing.Size(184, 16)
        Me.lblFromLocation.TabIndex = 191
        Me.lblFromLocation.Text = "From Location"
        '
        'ListBoxTo
        '
        Me.ListBoxTo.Location = New System.Drawing.Point(14, 144)
        Me.ListBoxTo.Name = "ListBoxTo"
        Me.ListBoxTo.Size = New System.Drawing.Size(350, 82)
        Me.ListBoxTo.TabIndex = 190
        '
        'cmdClose
        '
        Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.Location = New System.Drawing.Point(203, 253)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(30, 30)
        Me.cmdClose.TabIndex = 188
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'grpDebit2
        '
        Me.grpDebit2.BackColor = System.Drawing.SystemColors.Control
        Me.grpDebit2.Controls.Add(Me.cmbTransactionType)
        Me.grpDebit2.Controls.Add(Me.txtReference)
        Me.grpDebit2.Controls.Add(Me.lblTransactionTypeDebit)
        Me.grpDebit2.Controls.Add(Me.lblReferenceDebit)
        Me.grpDebit2.Controls.Add(Me.chkSaveRef)
        Me.grpDebit2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpDebit2.Location = New System.Drawing.Point(368, 1)
        Me.grpDebit2.Name = "grpDebit2"
        Me.grpDebit2.Size = New System.Drawing.Size(215, 295)
        Me.grpDebit2.TabIndex = 35
        Me.grpDebit2.TabStop = False
        '
        'cmbTransactionType
        '
        Me.cmbTransactionType.BackColor = System.Drawing.Color.Cornsilk
        Me.cmbTransactionType.Location = New System.Drawing.Point(6, 33)
        Me.cmbTransactionType.Name = "cmbTransactionType"
        Me.cmbTransactionType.Size = New System.Drawing.Size(192, 21)
        Me.cmbTransactionType.TabIndex = 0
        '
        'txtReference
        '
        Me.txtReference.BackColor = System.Drawing.SystemColors.Window
        Me.txtReference.Location = New System.Drawing.Point(9, 261)
        Me.txtReference.Name = "txtReference"
        Me.txtReference.Size = New System.Drawing.Size(192, 20)
        Me.txtReference.TabIndex = 1
        '
        'lblTransactionTypeDebit
        '
        Me.lblTransactionTypeDebit.Location = New System.Drawing.Point(6, 17)
        Me.lblTransactionTypeDebit.Name = "lblTransactionTypeDebit"
        Me.lblTransactionTypeDebit.Size = New System.Drawing.Size(184, 16)
        Me.lblTransactionTypeDebit.TabIndex = 29
        Me.lblTransactionTypeDebit.Text = "Transaction Type"
        '
        'lblReferenceDebit
        '
        Me.lblReferenceDebit.Location = New System.Drawing.Point(9, 245)
        Me.lblReferenceDebit.Name = "lblReferenceDebit"
        Me.lblReferenceDebit.Size = New System.Drawing.Size(88, 16)
        Me.lblReferenceDebit.TabIndex = 32
        Me.lblReferenceDebit.Text = "Reference"
        '
        'chkSaveRef
        '
        Me.chkSaveRef.AutoSize = True
        Me.chkSaveRef.Location = New System.Drawing.Point(121, 243)
        Me.chkSaveRef.Name = "chkSaveRef"
        Me.chkSaveRef.Size = New System.Drawing.Size(71, 17)
        Me.chkSaveRef.TabIndex = 181
        Me.chkSaveRef.Text = "Save Ref"
        Me.chkSaveRef.UseVisualStyleBackColor = True
        '
        'ListBoxFrom
        '
        Me.ListBoxFrom.Location = New System.Drawing.Point(11, 33)
        Me.ListBoxFrom.Name = "ListBoxFrom"
        Me.ListBoxFrom.Size = New System.Drawing.Size(350, 82)
        Me.ListBoxFrom.TabIndex = 0
        '
        'txtQty
        '
        Me.txtQty.BackColor = System.Drawing.SystemColors.Window
        Me.txtQty.Location = New System.Drawing.Point(11, 261)
        Me.txtQty.Name = "txtQty"
        Me.txtQty.Size = New System.Drawing.Size(144, 20)
        Me.txtQty.TabIndex = 2
        '
        'lblQtyDebit
        '
        Me.lblQtyDebit.AutoSize = True
        Me.lblQtyDebit.Location = New System.Drawing.Point(11, 245)
        Me.lblQtyDebit.Name = "lblQtyDebit"
        Me.lblQtyDebit.Size = New System.Drawing.Size(65, 13)
        Me.lblQtyDebit.TabIndex = 27
        Me.lblQtyDebit.Text = "Transfer Qty"
        '
        'cmdSave
        '
        Me.cmdSave.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSave.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdSave.Image = CType(resources.GetObject("cmdSave.Image"), System.Drawing.Image)
        Me.cmdSave.Location = New System.Drawing.Point(171, 253)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(30, 30)
        Me.cmdSave.TabIndex = 3
        Me.cmdSave.UseVisualStyleBackColor = False
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'frmInvSTW
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(583, 303)
        Me.Controls.Add(Me.grpDebit)
        Me.Controls.Add(Me.grpDebit2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmInvSTW"
        Me.Text = "Stock Transfer Window"
        Me.grpDebit.ResumeLayout(False)
        Me.grpDebit.PerformLayout()
        Me.grpDebit2.ResumeLayout(False)
        Me.grpDebit2.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
