<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInvSAW
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TabControlStockAdjustments As System.Windows.Forms.TabControl
    Friend WithEvents lblTransactionTypeDebit As System.Windows.Forms.Label
    Friend WithEvents lblQtyDebit As System.Windows.Forms.Label
    Friend WithEvents grpDebit As System.Windows.Forms.GroupBox
    Friend WithEvents lblReferenceDebit As System.Windows.Forms.Label
    Friend WithEvents grpDebit2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmbTransactionType As System.Windows.Forms.ComboBox
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents txtReference As System.Windows.Forms.TextBox
    Friend WithEvents ListBoxStoreLocations As System.Windows.Forms.ListBox
    Friend WithEvents TabPageStockDebit As System.Windows.Forms.TabPage
    Friend WithEvents TabPageStockCredit As System.Windows.Forms.TabPage
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents txtInitialCreditValue As System.Windows.Forms.TextBox
    Friend WithEvents chkOS As System.Windows.Forms.CheckBox
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents txtQty As System.Windows.Forms.TextBox
    Friend WithEvents chkSaveRef As System.Windows.Forms.CheckBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInvSAW))
        Me.lblTransactionTypeDebit = New System.Windows.Forms.Label
        Me.cmbTransactionType = New System.Windows.Forms.ComboBox
        Me.lblQtyDebit = New System.Windows.Forms.Label
        Me.cmdSave = New System.Windows.Forms.Button
        Me.TabControlStockAdjustments = New System.Windows.Forms.TabControl
        Me.TabPageStockDebit = New System.Windows.Forms.TabPage
        Me.TabPageStockCredit = New System.Windows.Forms.TabPage
        Me.grpDebit = New System.Windows.Forms.GroupBox
        Me.cmdClose = New System.Windows.Forms.Button
        Me.ListBoxStoreLocations = New System.Windows.Forms.ListBox
        Me.txtQty = New System.Windows.Forms.TextBox
        Me.grpDebit2 = New System.Windows.Forms.GroupBox
        Me.chkOS = New System.Windows.Forms.CheckBox
        Me.chkSaveRef = New System.Windows.Forms.CheckBox
        Me.txtInitialCreditValue = New System.Windows.Forms.TextBox
        Me.lblReferenceDebit = New System.Windows.Forms.Label
        Me.txtReference = New System.Windows.Forms.TextBox
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.TabControlStockAdjustments.SuspendLayout()
        Me.grpDebit.SuspendLayout()
        Me.grpDebit2.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTransactionTypeDebit
        '
        Me.lblTransactionTypeDebit.Location = New System.Drawing.Point(8, 16)
        Me.lblTransactionTypeDebit.Name = "lblTransactionTypeDebit"
        Me.lblTransactionTypeDebit.Size = New System.Drawing.Size(184, 16)
        Me.lblTransactionTypeDebit.TabIndex = 29
        Me.lblTransactionTypeDebit.Text = "Transaction Type"
        '
        'cmbTransactionType
        '
        Me.cmbTransactionType.BackColor = System.Drawing.Color.Cornsilk
        Me.cmbTransactionType.Location = New System.Drawing.Point(8, 32)
        Me.cmbTransactionType.Name = "cmbTransactionType"
        Me.cmbTransactionType.Size = New System.Drawing.Size(192, 21)
        Me.cmbTransactionType.TabIndex = 2
        '
        'lblQtyDebit
        '
        Me.lblQtyDebit.Location = New System.Drawing.Point(8, 176)
        Me.lblQtyDebit.Name = "lblQtyDebit"
        Me.lblQtyDebit.Size = New System.Drawing.Size(48, 16)
        Me.lblQtyDebit.TabIndex = 27
        Me.lblQtyDebit.Text = "Qty"
        '
        'cmdSave
        '
        Me.cmdSave.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSave.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdSave.Image = CType(resources.GetObject("cmdSave.Image"), System.Drawing.Image)
        Me.cmdSave.Location = New System.Drawing.Point(160, 184)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(30, 30)
        Me.cmdSave.TabIndex = 3
        Me.cmdSave.UseVisualStyleBackColor = False
        '
        'TabControlStockAdjustments
        '
        Me.TabControlStockAdjustments.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControlStockAdjustments.Controls.Add(Me.TabPageStockDebit)
        Me.TabControlStockAdjustments.Controls.Add(Me.TabPageStockCredit)
        Me.TabControlStockAdjustments.Location = New System.Drawing.Point(8, 8)
        Me.TabControlStockAdjustments.Name = "TabControlStockAdjustments"
        Me.TabControlStockAdjustments.SelectedIndex = 0
        Me.TabControlStockAdjustments.Size = New System.Drawing.Size(536, 32)
        Me.TabControlStockAdjustments.TabIndex = 31
        '
        'TabPageStockDebit
        '
        Me.TabPageStockDebit.Location = New System.Drawing.Point(4, 25)
        Me.TabPageStockDebit.Name = "TabPageStockDebit"
        Me.TabPageStockDebit.Size = New System.Drawing.Size(528, 3)
        Me.TabPageStockDebit.TabIndex = 0
        Me.TabPageStockDebit.Text = "Debit"
        '
        'TabPageStockCredit
        '
        Me.TabPageStockCredit.Location = New System.Drawing.Point(4, 25)
        Me.TabPageStockCredit.Name = "TabPageStockCredit"
        Me.TabPageStockCredit.Size = New System.Drawing.Size(528, 3)
        Me.TabPageStockCredit.TabIndex = 2
        Me.TabPageStockCredit.Text = "Credit"
        '
        'grpDebit
        '
        Me.grpDebit.Controls.Add(Me.cmdClose)
        Me.grpDebit.Controls.Add(Me.ListBoxStoreLocations)
        Me.grpDebit.Controls.Add(Me.txtQty)
        Me.grpDebit.Controls.Add(Me.lblQtyDebit)
        Me.grpDebit.Controls.Add(Me.cmdSave)
        Me.grpDebit.Controls.Add(Me.grpDebit2)
        Me.grpDebit.Location = New System.Drawing.Point(8, 40)
        Me.grpDebit.Name = "grpDebit"
        Me.grpDebit.Size = New System.Drawing.Size(552, 224)
        Me.grpDebit.TabIndex = 31
        Me.grpDebit.TabStop = False
        '
        'cmdClose
        '
        Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.Location = New System.Drawing.Point(192, 184)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(30, 30)
        Me.cmdClose.TabIndex = 187
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'ListBoxStoreLocations
        '
        Me.ListBoxStoreLocations.Location = New System.Drawing.Point(8, 16)
        Me.ListBoxStoreLocations.Name = "ListBoxStoreLocations"
        Me.ListBoxStoreLocations.Size = New System.Drawing.Size(320, 147)
        Me.ListBoxStoreLocations.TabIndex = 30
        '
        'txtQty
        '
        Me.txtQty.BackColor = System.Drawing.SystemColors.Window
        Me.txtQty.Location = New System.Drawing.Point(8, 192)
        Me.txtQty.Name = "txtQty"
        Me.txtQty.Size = New System.Drawing.Size(144, 20)
        Me.txtQty.TabIndex = 1
        '
        'grpDebit2
        '
        Me.grpDebit2.BackColor = System.Drawing.SystemColors.Control
        Me.grpDebit2.Controls.Add(Me.chkOS)
        Me.grpDebit2.Controls.Add(Me.chkSaveRef)
        Me.grpDebit2.Controls.Add(Me.txtInitialCreditValue)
        Me.grpDebit2.Controls.Add(Me.lblReferenceDebit)
        Me.grpDebit2.Controls.Add(Me.lblTransactionTypeDebit)
        Me.grpDebit2.Controls.Add(Me.txtReference)
        Me.grpDebit2.Controls.Add(Me.cmbTransactionType)
        Me.grpDebit2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpDebit2.Location = New System.Drawing.Point(336, 0)
        Me.grpDebit2.Name = "grpDebit2"
        Me.grpDebit2.Size = New System.Drawing.Size(216, 224)
        Me.grpDebit2.TabIndex = 33
        Me.grpDebit2.TabStop = False
        '
        'chkOS
        '
        Me.chkOS.AutoSize = True
        Me.chkOS.Location = New System.Drawing.Point(8, 70)
        Me.chkOS.Name = "chkOS"
        Me.chkOS.Size = New System.Drawing.Size(106, 17)
        Me.chkOS.TabIndex = 30
        Me.chkOS.Text = "Stock Unit Value"
        Me.chkOS.UseVisualStyleBackColor = True
        '
        'chkSaveRef
        '
        Me.chkSaveRef.AutoSize = True
        Me.chkSaveRef.Location = New System.Drawing.Point(128, 174)
        Me.chkSaveRef.Name = "chkSaveRef"
        Me.chkSaveRef.Size = New System.Drawing.Size(71, 17)
        Me.chkSaveRef.TabIndex = 182
        Me.chkSaveRef.Text = "Save Ref"
        Me.chkSaveRef.UseVisualStyleBackColor = True
        '
        'txtInitialCreditValue
        '
        Me.txtInitialCreditValue.Location = New System.Drawing.Point(8, 88)
        Me.txtInitialCreditValue.Name = "txtInitialCreditValue"
        Me.txtInitialCreditValue.Size = New System.Drawing.Size(136, 20)
        Me.txtInitialCreditValue.TabIndex = 1
        '
        'lblReferenceDebit
        '
        Me.lblReferenceDebit.Location = New System.Drawing.Point(8, 176)
        Me.lblReferenceDebit.Name = "lblReferenceDebit"
        Me.lblReferenceDebit.Size = New System.Drawing.Size(104, 16)
        Me.lblReferenceDebit.TabIndex = 32
        Me.lblReferenceDebit.Text = "Reference"
        '
        'txtReference
        '
        Me.txtReference.BackColor = System.Drawing.SystemColors.Window
        Me.txtReference.Location = New System.Drawing.Point(8, 192)
        Me.txtReference.Name = "txtReference"
        Me.txtReference.Size = New System.Drawing.Size(192, 20)
        Me.txtReference.TabIndex = 0
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'frmInvSAW
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(566, 274)
        Me.Controls.Add(Me.grpDebit)
        Me.Controls.Add(Me.TabControlStockAdjustments)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInvSAW"
        Me.ShowInTaskbar = False
        Me.Text = "Inventory Stock Adjustments"
        Me.TabControlStockAdjustments.ResumeLayout(False)
        Me.grpDebit.ResumeLayout(False)
        Me.grpDebit.PerformLayout()
        Me.grpDebit2.ResumeLayout(False)
        Me.grpDebit2.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
