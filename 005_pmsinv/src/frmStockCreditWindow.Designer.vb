<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStockCreditWindow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents listBoxStoreLocations As System.Windows.Forms.ListBox
    Friend WithEvents cmdAssignStock As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents lblTransactionTypeCredit As System.Windows.Forms.Label
    Friend WithEvents cmbTransactionTypeCredit As System.Windows.Forms.ComboBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents lblJobNo As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblItem As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblQty As System.Windows.Forms.ToolStripLabel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStockCreditWindow))
        Me.listBoxStoreLocations = New System.Windows.Forms.ListBox()
        Me.cmdAssignStock = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.lblTransactionTypeCredit = New System.Windows.Forms.Label()
        Me.cmbTransactionTypeCredit = New System.Windows.Forms.ComboBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.lblJobNo = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblItem = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblQty = New System.Windows.Forms.ToolStripLabel()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        'listBoxStoreLocations
        '
        Me.listBoxStoreLocations.Location = New System.Drawing.Point(8, 28)
        Me.listBoxStoreLocations.Name = "listBoxStoreLocations"
        Me.listBoxStoreLocations.Size = New System.Drawing.Size(376, 121)
        Me.listBoxStoreLocations.TabIndex = 0
        '
        'cmdAssignStock
        '
        Me.cmdAssignStock.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAssignStock.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdAssignStock.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdAssignStock.Image = CType(resources.GetObject("cmdAssignStock.Image"), System.Drawing.Image)
        Me.cmdAssignStock.Location = New System.Drawing.Point(400, 72)
        Me.cmdAssignStock.Name = "cmdAssignStock"
        Me.cmdAssignStock.Size = New System.Drawing.Size(35, 35)
        Me.cmdAssignStock.TabIndex = 4
        Me.cmdAssignStock.UseVisualStyleBackColor = False
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'lblTransactionTypeCredit
        '
        Me.lblTransactionTypeCredit.Location = New System.Drawing.Point(8, 152)
        Me.lblTransactionTypeCredit.Name = "lblTransactionTypeCredit"
        Me.lblTransactionTypeCredit.Size = New System.Drawing.Size(184, 16)
        Me.lblTransactionTypeCredit.TabIndex = 36
        Me.lblTransactionTypeCredit.Text = "Transaction Type"
        '
        'cmbTransactionTypeCredit
        '
        Me.cmbTransactionTypeCredit.BackColor = System.Drawing.Color.Cornsilk
        Me.cmbTransactionTypeCredit.Location = New System.Drawing.Point(8, 168)
        Me.cmbTransactionTypeCredit.Name = "cmbTransactionTypeCredit"
        Me.cmbTransactionTypeCredit.Size = New System.Drawing.Size(376, 21)
        Me.cmbTransactionTypeCredit.TabIndex = 2
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.Location = New System.Drawing.Point(440, 72)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(35, 35)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'ToolStrip2
        '
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel3, Me.lblJobNo, Me.ToolStripSeparator3, Me.lblItem, Me.ToolStripSeparator4, Me.lblQty})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(504, 25)
        Me.ToolStrip2.TabIndex = 171
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.AutoSize = False
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(20, 22)
        '
        'lblJobNo
        '
        Me.lblJobNo.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblJobNo.Name = "lblJobNo"
        Me.lblJobNo.Size = New System.Drawing.Size(44, 22)
        Me.lblJobNo.Text = "JobNo: "
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.AutoSize = False
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(25, 25)
        '
        'lblItem
        '
        Me.lblItem.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblItem.Name = "lblItem"
        Me.lblItem.Size = New System.Drawing.Size(36, 22)
        Me.lblItem.Text = "Item: "
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.AutoSize = False
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(25, 25)
        '
        'lblQty
        '
        Me.lblQty.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblQty.Name = "lblQty"
        Me.lblQty.Size = New System.Drawing.Size(29, 22)
        Me.lblQty.Text = "Qty:"
        '
        'frmStockCreditWindow
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(504, 196)
        Me.ControlBox = False
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.lblTransactionTypeCredit)
        Me.Controls.Add(Me.cmbTransactionTypeCredit)
        Me.Controls.Add(Me.cmdAssignStock)
        Me.Controls.Add(Me.listBoxStoreLocations)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStockCreditWindow"
        Me.ShowInTaskbar = False
        Me.Text = "Stock Credit"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
