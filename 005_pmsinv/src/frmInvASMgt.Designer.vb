<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInvASMgt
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInvASMgt))
        Me.cmdDeAllocateStockItem = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPageDeAllocateStock = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TabPageAllocStockIssue = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmbTransactionType = New System.Windows.Forms.ComboBox()
        Me.lblTransactionTypeDebit = New System.Windows.Forms.Label()
        Me.cmdCancel2 = New System.Windows.Forms.Button()
        Me.cmdAllocatedStockIssue = New System.Windows.Forms.Button()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.lblJobNo = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblItem = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblQty = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblLocation = New System.Windows.Forms.ToolStripLabel()
        Me.TabControl1.SuspendLayout()
        Me.TabPageDeAllocateStock.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPageAllocStockIssue.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdDeAllocateStockItem
        '
        Me.cmdDeAllocateStockItem.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDeAllocateStockItem.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdDeAllocateStockItem.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdDeAllocateStockItem.Image = CType(resources.GetObject("cmdDeAllocateStockItem.Image"), System.Drawing.Image)
        Me.cmdDeAllocateStockItem.Location = New System.Drawing.Point(16, 16)
        Me.cmdDeAllocateStockItem.Name = "cmdDeAllocateStockItem"
        Me.cmdDeAllocateStockItem.Size = New System.Drawing.Size(30, 30)
        Me.cmdDeAllocateStockItem.TabIndex = 0
        Me.cmdDeAllocateStockItem.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.Location = New System.Drawing.Point(48, 16)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(30, 30)
        Me.cmdCancel.TabIndex = 1
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'TabControl1
        '
        Me.TabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl1.Controls.Add(Me.TabPageDeAllocateStock)
        Me.TabControl1.Controls.Add(Me.TabPageAllocStockIssue)
        Me.TabControl1.Location = New System.Drawing.Point(8, 28)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(536, 92)
        Me.TabControl1.TabIndex = 3
        '
        'TabPageDeAllocateStock
        '
        Me.TabPageDeAllocateStock.Controls.Add(Me.GroupBox1)
        Me.TabPageDeAllocateStock.Location = New System.Drawing.Point(4, 25)
        Me.TabPageDeAllocateStock.Name = "TabPageDeAllocateStock"
        Me.TabPageDeAllocateStock.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageDeAllocateStock.Size = New System.Drawing.Size(528, 63)
        Me.TabPageDeAllocateStock.TabIndex = 1
        Me.TabPageDeAllocateStock.Text = "De - Reserve Stock"
        Me.TabPageDeAllocateStock.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdCancel)
        Me.GroupBox1.Controls.Add(Me.cmdDeAllocateStockItem)
        Me.GroupBox1.Location = New System.Drawing.Point(0, -3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(528, 59)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'TabPageAllocStockIssue
        '
        Me.TabPageAllocStockIssue.Controls.Add(Me.GroupBox2)
        Me.TabPageAllocStockIssue.Location = New System.Drawing.Point(4, 25)
        Me.TabPageAllocStockIssue.Name = "TabPageAllocStockIssue"
        Me.TabPageAllocStockIssue.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageAllocStockIssue.Size = New System.Drawing.Size(528, 63)
        Me.TabPageAllocStockIssue.TabIndex = 0
        Me.TabPageAllocStockIssue.Text = "Stock Issue"
        Me.TabPageAllocStockIssue.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmbTransactionType)
        Me.GroupBox2.Controls.Add(Me.lblTransactionTypeDebit)
        Me.GroupBox2.Controls.Add(Me.cmdCancel2)
        Me.GroupBox2.Controls.Add(Me.cmdAllocatedStockIssue)
        Me.GroupBox2.Location = New System.Drawing.Point(0, -3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(528, 59)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        '
        'cmbTransactionType
        '
        Me.cmbTransactionType.BackColor = System.Drawing.Color.Cornsilk
        Me.cmbTransactionType.Location = New System.Drawing.Point(312, 16)
        Me.cmbTransactionType.Name = "cmbTransactionType"
        Me.cmbTransactionType.Size = New System.Drawing.Size(192, 21)
        Me.cmbTransactionType.TabIndex = 0
        '
        'lblTransactionTypeDebit
        '
        Me.lblTransactionTypeDebit.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lblTransactionTypeDebit.Location = New System.Drawing.Point(208, 24)
        Me.lblTransactionTypeDebit.Name = "lblTransactionTypeDebit"
        Me.lblTransactionTypeDebit.Size = New System.Drawing.Size(100, 16)
        Me.lblTransactionTypeDebit.TabIndex = 31
        Me.lblTransactionTypeDebit.Text = "Transaction Type"
        '
        'cmdCancel2
        '
        Me.cmdCancel2.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel2.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdCancel2.Image = CType(resources.GetObject("cmdCancel2.Image"), System.Drawing.Image)
        Me.cmdCancel2.Location = New System.Drawing.Point(48, 16)
        Me.cmdCancel2.Name = "cmdCancel2"
        Me.cmdCancel2.Size = New System.Drawing.Size(30, 30)
        Me.cmdCancel2.TabIndex = 2
        Me.cmdCancel2.UseVisualStyleBackColor = False
        '
        'cmdAllocatedStockIssue
        '
        Me.cmdAllocatedStockIssue.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAllocatedStockIssue.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdAllocatedStockIssue.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdAllocatedStockIssue.Image = CType(resources.GetObject("cmdAllocatedStockIssue.Image"), System.Drawing.Image)
        Me.cmdAllocatedStockIssue.Location = New System.Drawing.Point(16, 16)
        Me.cmdAllocatedStockIssue.Name = "cmdAllocatedStockIssue"
        Me.cmdAllocatedStockIssue.Size = New System.Drawing.Size(30, 30)
        Me.cmdAllocatedStockIssue.TabIndex = 1
        Me.cmdAllocatedStockIssue.UseVisualStyleBackColor = False
        '
        'ToolStrip2
        '
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel3, Me.lblJobNo, Me.ToolStripSeparator3, Me.lblItem, Me.ToolStripSeparator4, Me.lblQty, Me.ToolStripSeparator1, Me.lblLocation})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(552, 25)
        Me.ToolStrip2.TabIndex = 4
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
        Me.lblJobNo.AutoToolTip = True
        Me.lblJobNo.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblJobNo.Name = "lblJobNo"
        Me.lblJobNo.Size = New System.Drawing.Size(44, 22)
        Me.lblJobNo.Text = "JobNo: "
        Me.lblJobNo.ToolTipText = "Reserved job no"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.AutoSize = False
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(25, 25)
        '
        'lblItem
        '
        Me.lblItem.AutoToolTip = True
        Me.lblItem.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblItem.Name = "lblItem"
        Me.lblItem.Size = New System.Drawing.Size(33, 22)
        Me.lblItem.Text = "Item: "
        Me.lblItem.ToolTipText = "Reserved item"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.AutoSize = False
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(25, 25)
        '
        'lblQty
        '
        Me.lblQty.AutoToolTip = True
        Me.lblQty.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblQty.Name = "lblQty"
        Me.lblQty.Size = New System.Drawing.Size(26, 22)
        Me.lblQty.Text = "Qty:"
        Me.lblQty.ToolTipText = "Reserved stock qty"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.AutoSize = False
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(25, 25)
        '
        'lblLocation
        '
        Me.lblLocation.AutoToolTip = True
        Me.lblLocation.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblLocation.Name = "lblLocation"
        Me.lblLocation.Size = New System.Drawing.Size(51, 22)
        Me.lblLocation.Text = "Location:"
        Me.lblLocation.ToolTipText = "Reserved location"
        '
        'frmInvASMgt
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(552, 125)
        Me.ControlBox = False
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmInvASMgt"
        Me.Text = "Reserved Stock Update"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageDeAllocateStock.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.TabPageAllocStockIssue.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdDeAllocateStockItem As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageAllocStockIssue As System.Windows.Forms.TabPage
    Friend WithEvents TabPageDeAllocateStock As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCancel2 As System.Windows.Forms.Button
    Friend WithEvents cmdAllocatedStockIssue As System.Windows.Forms.Button
    Friend WithEvents cmbTransactionType As System.Windows.Forms.ComboBox
    Friend WithEvents lblTransactionTypeDebit As System.Windows.Forms.Label
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents lblJobNo As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblItem As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblQty As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblLocation As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
