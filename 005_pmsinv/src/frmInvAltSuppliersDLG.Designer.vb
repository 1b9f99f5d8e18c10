<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInvAltSuppliersDLG
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInvAltSuppliersDLG))
        Me.dgAlternateSuppliers = New System.Windows.Forms.DataGrid()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblLeadTime = New System.Windows.Forms.Label()
        Me.txtLeadTimePurch = New System.Windows.Forms.TextBox()
        Me.txtUnitPricePurch = New System.Windows.Forms.TextBox()
        Me.lblUnitPrice = New System.Windows.Forms.Label()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.cmbDefaultShipMethod = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtMinQty = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel4 = New System.Windows.Forms.ToolStripLabel()
        Me.btnPrevious = New System.Windows.Forms.ToolStripButton()
        Me.btnNext = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnUpdateItemdetails = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdSetAsCurrent = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.btncancel = New System.Windows.Forms.ToolStripButton()
        CType(Me.dgAlternateSuppliers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgAlternateSuppliers
        '
        Me.dgAlternateSuppliers.AllowSorting = False
        Me.dgAlternateSuppliers.AlternatingBackColor = System.Drawing.Color.AliceBlue
        Me.dgAlternateSuppliers.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgAlternateSuppliers.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.dgAlternateSuppliers.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgAlternateSuppliers.CaptionForeColor = System.Drawing.SystemColors.Desktop
        Me.dgAlternateSuppliers.ContextMenuStrip = Me.ContextMenuStrip1
        Me.dgAlternateSuppliers.DataMember = ""
        Me.dgAlternateSuppliers.GridLineStyle = System.Windows.Forms.DataGridLineStyle.None
        Me.dgAlternateSuppliers.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgAlternateSuppliers.Location = New System.Drawing.Point(8, 8)
        Me.dgAlternateSuppliers.Name = "dgAlternateSuppliers"
        Me.dgAlternateSuppliers.PreferredColumnWidth = 102
        Me.dgAlternateSuppliers.ReadOnly = True
        Me.dgAlternateSuppliers.SelectionBackColor = System.Drawing.Color.Cornsilk
        Me.dgAlternateSuppliers.SelectionForeColor = System.Drawing.SystemColors.ControlText
        Me.dgAlternateSuppliers.Size = New System.Drawing.Size(768, 168)
        Me.dgAlternateSuppliers.TabIndex = 78
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToClipboardToolStripMenuItem, Me.CopyToExcelToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(159, 48)
        '
        'CopyToClipboardToolStripMenuItem
        '
        Me.CopyToClipboardToolStripMenuItem.Name = "CopyToClipboardToolStripMenuItem"
        Me.CopyToClipboardToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.CopyToClipboardToolStripMenuItem.Text = "Copy to clipboard"
        '
        'CopyToExcelToolStripMenuItem
        '
        Me.CopyToExcelToolStripMenuItem.Name = "CopyToExcelToolStripMenuItem"
        Me.CopyToExcelToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.CopyToExcelToolStripMenuItem.Text = "Copy to Excel"
        '
        'lblLeadTime
        '
        Me.lblLeadTime.Location = New System.Drawing.Point(8, 184)
        Me.lblLeadTime.Name = "lblLeadTime"
        Me.lblLeadTime.Size = New System.Drawing.Size(104, 16)
        Me.lblLeadTime.TabIndex = 81
        Me.lblLeadTime.Text = "Lead Time (days)"
        '
        'txtLeadTimePurch
        '
        Me.txtLeadTimePurch.Location = New System.Drawing.Point(8, 200)
        Me.txtLeadTimePurch.Name = "txtLeadTimePurch"
        Me.txtLeadTimePurch.Size = New System.Drawing.Size(120, 20)
        Me.txtLeadTimePurch.TabIndex = 0
        '
        'txtUnitPricePurch
        '
        Me.txtUnitPricePurch.Location = New System.Drawing.Point(144, 200)
        Me.txtUnitPricePurch.Name = "txtUnitPricePurch"
        Me.txtUnitPricePurch.Size = New System.Drawing.Size(120, 20)
        Me.txtUnitPricePurch.TabIndex = 1
        '
        'lblUnitPrice
        '
        Me.lblUnitPrice.Location = New System.Drawing.Point(144, 184)
        Me.lblUnitPrice.Name = "lblUnitPrice"
        Me.lblUnitPrice.Size = New System.Drawing.Size(120, 16)
        Me.lblUnitPrice.TabIndex = 82
        Me.lblUnitPrice.Text = "Unit Price"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'cmbDefaultShipMethod
        '
        Me.cmbDefaultShipMethod.BackColor = System.Drawing.Color.Cornsilk
        Me.cmbDefaultShipMethod.Location = New System.Drawing.Point(432, 200)
        Me.cmbDefaultShipMethod.Name = "cmbDefaultShipMethod"
        Me.cmbDefaultShipMethod.Size = New System.Drawing.Size(168, 21)
        Me.cmbDefaultShipMethod.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(432, 184)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(160, 16)
        Me.Label1.TabIndex = 100
        Me.Label1.Text = "Ship Method"
        '
        'txtMinQty
        '
        Me.txtMinQty.Location = New System.Drawing.Point(288, 200)
        Me.txtMinQty.Name = "txtMinQty"
        Me.txtMinQty.Size = New System.Drawing.Size(120, 20)
        Me.txtMinQty.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(288, 183)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(43, 13)
        Me.Label2.TabIndex = 103
        Me.Label2.Text = "Min Qty"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel4, Me.btnPrevious, Me.btnNext, Me.ToolStripSeparator4, Me.btnUpdateItemdetails, Me.ToolStripSeparator1, Me.cmdSetAsCurrent, Me.ToolStripSeparator5, Me.btncancel})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 228)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(784, 26)
        Me.ToolStrip1.TabIndex = 211
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripLabel4
        '
        Me.ToolStripLabel4.AutoSize = False
        Me.ToolStripLabel4.Name = "ToolStripLabel4"
        Me.ToolStripLabel4.Size = New System.Drawing.Size(15, 23)
        '
        'btnPrevious
        '
        Me.btnPrevious.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPrevious.Image = CType(resources.GetObject("btnPrevious.Image"), System.Drawing.Image)
        Me.btnPrevious.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPrevious.Name = "btnPrevious"
        Me.btnPrevious.Size = New System.Drawing.Size(23, 23)
        Me.btnPrevious.ToolTipText = "Previous"
        '
        'btnNext
        '
        Me.btnNext.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnNext.Image = CType(resources.GetObject("btnNext.Image"), System.Drawing.Image)
        Me.btnNext.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(23, 23)
        Me.btnNext.ToolTipText = "Next"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.AutoSize = False
        Me.ToolStripSeparator4.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(23, 25)
        '
        'btnUpdateItemdetails
        '
        Me.btnUpdateItemdetails.Image = CType(resources.GetObject("btnUpdateItemdetails.Image"), System.Drawing.Image)
        Me.btnUpdateItemdetails.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUpdateItemdetails.Name = "btnUpdateItemdetails"
        Me.btnUpdateItemdetails.Size = New System.Drawing.Size(141, 23)
        Me.btnUpdateItemdetails.Text = "  Update Item - Supplier"
        Me.btnUpdateItemdetails.ToolTipText = "Update inventory with new default supplier"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.AutoSize = False
        Me.ToolStripSeparator1.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(23, 25)
        '
        'cmdSetAsCurrent
        '
        Me.cmdSetAsCurrent.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSetAsCurrent.Image = CType(resources.GetObject("cmdSetAsCurrent.Image"), System.Drawing.Image)
        Me.cmdSetAsCurrent.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdSetAsCurrent.Name = "cmdSetAsCurrent"
        Me.cmdSetAsCurrent.Size = New System.Drawing.Size(140, 23)
        Me.cmdSetAsCurrent.Text = " Update this order only "
        Me.cmdSetAsCurrent.ToolTipText = "Update this order with new supplier"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.AutoSize = False
        Me.ToolStripSeparator5.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(23, 25)
        '
        'btncancel
        '
        Me.btncancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btncancel.Image = CType(resources.GetObject("btncancel.Image"), System.Drawing.Image)
        Me.btncancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btncancel.Name = "btncancel"
        Me.btncancel.Size = New System.Drawing.Size(23, 23)
        Me.btncancel.ToolTipText = "Cancel"
        '
        'frmInvAltSuppliersDLG
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(784, 254)
        Me.ControlBox = False
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.cmbDefaultShipMethod)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtMinQty)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dgAlternateSuppliers)
        Me.Controls.Add(Me.lblLeadTime)
        Me.Controls.Add(Me.lblUnitPrice)
        Me.Controls.Add(Me.txtLeadTimePurch)
        Me.Controls.Add(Me.txtUnitPricePurch)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "frmInvAltSuppliersDLG"
        Me.ShowInTaskbar = False
        Me.Text = "Alternate Suppliers"
        CType(Me.dgAlternateSuppliers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgAlternateSuppliers As System.Windows.Forms.DataGrid
    Friend WithEvents lblLeadTime As System.Windows.Forms.Label
    Friend WithEvents txtLeadTimePurch As System.Windows.Forms.TextBox
    Friend WithEvents txtUnitPricePurch As System.Windows.Forms.TextBox
    Friend WithEvents lblUnitPrice As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbDefaultShipMethod As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtMinQty As System.Windows.Forms.TextBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToClipboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel4 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btnPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnUpdateItemdetails As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdSetAsCurrent As System.Windows.Forms.ToolStripButton
    Friend WithEvents btncancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
End Class
