<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInvProCostsDLG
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInvProCostsDLG))
        Me.grpFixedCosts = New System.Windows.Forms.GroupBox()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel4 = New System.Windows.Forms.ToolStripLabel()
        Me.lblRow = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnPrevious = New System.Windows.Forms.ToolStripButton()
        Me.btnNext = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnUpdate = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnDelete = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnSave = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnAddNewItem = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnClose = New System.Windows.Forms.ToolStripButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtUnits = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbCostType = New System.Windows.Forms.ComboBox()
        Me.lblFixedCostValue = New System.Windows.Forms.Label()
        Me.txtFixedCostValue = New System.Windows.Forms.TextBox()
        Me.dgOtherFixedCosts = New System.Windows.Forms.DataGrid()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.grpFixedCosts.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.dgOtherFixedCosts, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grpFixedCosts
        '
        Me.grpFixedCosts.Controls.Add(Me.ToolStrip1)
        Me.grpFixedCosts.Controls.Add(Me.Label3)
        Me.grpFixedCosts.Controls.Add(Me.Label2)
        Me.grpFixedCosts.Controls.Add(Me.txtUnits)
        Me.grpFixedCosts.Controls.Add(Me.Label1)
        Me.grpFixedCosts.Controls.Add(Me.cmbCostType)
        Me.grpFixedCosts.Controls.Add(Me.lblFixedCostValue)
        Me.grpFixedCosts.Controls.Add(Me.txtFixedCostValue)
        Me.grpFixedCosts.Controls.Add(Me.dgOtherFixedCosts)
        Me.grpFixedCosts.Location = New System.Drawing.Point(8, 0)
        Me.grpFixedCosts.Name = "grpFixedCosts"
        Me.grpFixedCosts.Size = New System.Drawing.Size(680, 288)
        Me.grpFixedCosts.TabIndex = 0
        Me.grpFixedCosts.TabStop = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel4, Me.lblRow, Me.ToolStripSeparator6, Me.btnPrevious, Me.btnNext, Me.ToolStripSeparator7, Me.btnUpdate, Me.ToolStripSeparator5, Me.btnDelete, Me.ToolStripSeparator2, Me.btnSave, Me.ToolStripSeparator1, Me.btnAddNewItem, Me.ToolStripSeparator3, Me.btnClose})
        Me.ToolStrip1.Location = New System.Drawing.Point(3, 259)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(674, 26)
        Me.ToolStrip1.TabIndex = 209
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripLabel4
        '
        Me.ToolStripLabel4.AutoSize = False
        Me.ToolStripLabel4.Name = "ToolStripLabel4"
        Me.ToolStripLabel4.Size = New System.Drawing.Size(5, 23)
        '
        'lblRow
        '
        Me.lblRow.AutoToolTip = True
        Me.lblRow.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.lblRow.Name = "lblRow"
        Me.lblRow.Size = New System.Drawing.Size(28, 23)
        Me.lblRow.Text = "Row"
        Me.lblRow.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRow.ToolTipText = "Item-cost codes index"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.AutoSize = False
        Me.ToolStripSeparator6.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(28, 25)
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
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.AutoSize = False
        Me.ToolStripSeparator7.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(28, 25)
        '
        'btnUpdate
        '
        Me.btnUpdate.Image = CType(resources.GetObject("btnUpdate.Image"), System.Drawing.Image)
        Me.btnUpdate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(68, 23)
        Me.btnUpdate.Text = "  Update"
        Me.btnUpdate.ToolTipText = "Update item-cost code changes"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.AutoSize = False
        Me.ToolStripSeparator5.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(28, 25)
        '
        'btnDelete
        '
        Me.btnDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnDelete.Image = CType(resources.GetObject("btnDelete.Image"), System.Drawing.Image)
        Me.btnDelete.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(23, 23)
        Me.btnDelete.ToolTipText = "Delete item-cost code"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.AutoSize = False
        Me.ToolStripSeparator2.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(28, 25)
        '
        'btnSave
        '
        Me.btnSave.Image = CType(resources.GetObject("btnSave.Image"), System.Drawing.Image)
        Me.btnSave.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(144, 23)
        Me.btnSave.Text = "  Save New Item -  Code"
        Me.btnSave.ToolTipText = "Enter new item-cost code and save"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.AutoSize = False
        Me.ToolStripSeparator1.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(28, 25)
        '
        'btnAddNewItem
        '
        Me.btnAddNewItem.Image = CType(resources.GetObject("btnAddNewItem.Image"), System.Drawing.Image)
        Me.btnAddNewItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAddNewItem.Name = "btnAddNewItem"
        Me.btnAddNewItem.Size = New System.Drawing.Size(87, 23)
        Me.btnAddNewItem.Text = "  Select Item"
        Me.btnAddNewItem.ToolTipText = "Select item for new item-cost code"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.AutoSize = False
        Me.ToolStripSeparator3.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(28, 25)
        '
        'btnClose
        '
        Me.btnClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(23, 23)
        Me.btnClose.Text = "ToolStripButton1"
        Me.btnClose.ToolTipText = "Close"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.SystemColors.GrayText
        Me.Label3.Location = New System.Drawing.Point(8, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(127, 13)
        Me.Label3.TabIndex = 147
        Me.Label3.Text = "Labour Units are in Hours"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(576, 216)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 16)
        Me.Label2.TabIndex = 146
        Me.Label2.Text = "Units"
        '
        'txtUnits
        '
        Me.txtUnits.Location = New System.Drawing.Point(576, 232)
        Me.txtUnits.Name = "txtUnits"
        Me.txtUnits.Size = New System.Drawing.Size(72, 20)
        Me.txtUnits.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 215)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 13)
        Me.Label1.TabIndex = 144
        Me.Label1.Text = "Code"
        '
        'cmbCostType
        '
        Me.cmbCostType.BackColor = System.Drawing.SystemColors.Window
        Me.cmbCostType.FormattingEnabled = True
        Me.cmbCostType.Location = New System.Drawing.Point(8, 232)
        Me.cmbCostType.Name = "cmbCostType"
        Me.cmbCostType.Size = New System.Drawing.Size(440, 21)
        Me.cmbCostType.TabIndex = 0
        '
        'lblFixedCostValue
        '
        Me.lblFixedCostValue.Location = New System.Drawing.Point(464, 216)
        Me.lblFixedCostValue.Name = "lblFixedCostValue"
        Me.lblFixedCostValue.Size = New System.Drawing.Size(100, 16)
        Me.lblFixedCostValue.TabIndex = 138
        Me.lblFixedCostValue.Text = "Unit Value"
        '
        'txtFixedCostValue
        '
        Me.txtFixedCostValue.Location = New System.Drawing.Point(464, 232)
        Me.txtFixedCostValue.Name = "txtFixedCostValue"
        Me.txtFixedCostValue.Size = New System.Drawing.Size(96, 20)
        Me.txtFixedCostValue.TabIndex = 2
        '
        'dgOtherFixedCosts
        '
        Me.dgOtherFixedCosts.AllowSorting = False
        Me.dgOtherFixedCosts.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgOtherFixedCosts.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.dgOtherFixedCosts.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgOtherFixedCosts.CaptionForeColor = System.Drawing.SystemColors.Desktop
        Me.dgOtherFixedCosts.ContextMenuStrip = Me.ContextMenuStrip1
        Me.dgOtherFixedCosts.DataMember = ""
        Me.dgOtherFixedCosts.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgOtherFixedCosts.Location = New System.Drawing.Point(8, 32)
        Me.dgOtherFixedCosts.Name = "dgOtherFixedCosts"
        Me.dgOtherFixedCosts.PreferredColumnWidth = 122
        Me.dgOtherFixedCosts.ReadOnly = True
        Me.dgOtherFixedCosts.SelectionBackColor = System.Drawing.Color.Cornsilk
        Me.dgOtherFixedCosts.SelectionForeColor = System.Drawing.SystemColors.ControlText
        Me.dgOtherFixedCosts.Size = New System.Drawing.Size(656, 176)
        Me.dgOtherFixedCosts.TabIndex = 129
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
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'frmInvProCostsDLG
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(695, 289)
        Me.ControlBox = False
        Me.Controls.Add(Me.grpFixedCosts)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInvProCostsDLG"
        Me.ShowInTaskbar = False
        Me.Text = "Item fixed costs"
        Me.grpFixedCosts.ResumeLayout(False)
        Me.grpFixedCosts.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.dgOtherFixedCosts, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpFixedCosts As System.Windows.Forms.GroupBox
    Friend WithEvents dgOtherFixedCosts As System.Windows.Forms.DataGrid
    Friend WithEvents txtFixedCostValue As System.Windows.Forms.TextBox
    Friend WithEvents lblFixedCostValue As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtUnits As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbCostType As System.Windows.Forms.ComboBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToClipboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnAddNewItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnUpdate As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel4 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents lblRow As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnClose As System.Windows.Forms.ToolStripButton
End Class
