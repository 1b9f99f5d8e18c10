<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewDeliveries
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmViewDeliveries))
        Me.grpDailyReport = New System.Windows.Forms.GroupBox()
        Me.chkReturnsMonth = New System.Windows.Forms.CheckBox()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.chkSortDesc = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbSort = New System.Windows.Forms.ComboBox()
        Me.cmdPrintLog = New System.Windows.Forms.Button()
        Me.CheckPurchaseReturnNotBooked = New System.Windows.Forms.CheckBox()
        Me.cmdNextDay = New System.Windows.Forms.Button()
        Me.cmdPreviousDay = New System.Windows.Forms.Button()
        Me.DateTimeDaily = New System.Windows.Forms.DateTimePicker()
        Me.dgDailyPurchasing = New System.Windows.Forms.DataGrid()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblSelectedDay = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPageDeliveries = New System.Windows.Forms.TabPage()
        Me.TabPageReturns = New System.Windows.Forms.TabPage()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PanelSuppliers = New System.Windows.Forms.Panel()
        Me.RadioAllSuppliers = New System.Windows.Forms.RadioButton()
        Me.RadioSelectSupplier = New System.Windows.Forms.RadioButton()
        Me.lblSelectedSupplier = New System.Windows.Forms.Label()
        Me.lblSelectedSupplierName2 = New System.Windows.Forms.Label()
        Me.grpDailyReport.SuspendLayout()
        CType(Me.dgDailyPurchasing, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.PanelSuppliers.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpDailyReport
        '
        Me.grpDailyReport.Controls.Add(Me.chkReturnsMonth)
        Me.grpDailyReport.Controls.Add(Me.cmdClose)
        Me.grpDailyReport.Controls.Add(Me.chkSortDesc)
        Me.grpDailyReport.Controls.Add(Me.Label3)
        Me.grpDailyReport.Controls.Add(Me.cmbSort)
        Me.grpDailyReport.Controls.Add(Me.cmdPrintLog)
        Me.grpDailyReport.Controls.Add(Me.CheckPurchaseReturnNotBooked)
        Me.grpDailyReport.Controls.Add(Me.cmdNextDay)
        Me.grpDailyReport.Controls.Add(Me.cmdPreviousDay)
        Me.grpDailyReport.Controls.Add(Me.DateTimeDaily)
        Me.grpDailyReport.Controls.Add(Me.dgDailyPurchasing)
        Me.grpDailyReport.Controls.Add(Me.lblSelectedDay)
        Me.grpDailyReport.Location = New System.Drawing.Point(8, 96)
        Me.grpDailyReport.Name = "grpDailyReport"
        Me.grpDailyReport.Size = New System.Drawing.Size(904, 504)
        Me.grpDailyReport.TabIndex = 3
        Me.grpDailyReport.TabStop = False
        '
        'chkReturnsMonth
        '
        Me.chkReturnsMonth.AutoSize = True
        Me.chkReturnsMonth.ForeColor = System.Drawing.SystemColors.GrayText
        Me.chkReturnsMonth.Location = New System.Drawing.Point(616, 32)
        Me.chkReturnsMonth.Name = "chkReturnsMonth"
        Me.chkReturnsMonth.Size = New System.Drawing.Size(114, 17)
        Me.chkReturnsMonth.TabIndex = 115
        Me.chkReturnsMonth.Text = "Returns on Month "
        '
        'cmdClose
        '
        Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.Location = New System.Drawing.Point(248, 30)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(23, 23)
        Me.cmdClose.TabIndex = 114
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'chkSortDesc
        '
        Me.chkSortDesc.AutoSize = True
        Me.chkSortDesc.ForeColor = System.Drawing.SystemColors.GrayText
        Me.chkSortDesc.Location = New System.Drawing.Point(800, 480)
        Me.chkSortDesc.Name = "chkSortDesc"
        Me.chkSortDesc.Size = New System.Drawing.Size(102, 17)
        Me.chkSortDesc.TabIndex = 100
        Me.chkSortDesc.Text = "Sort Desc Order"
        Me.chkSortDesc.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.GrayText
        Me.Label3.Location = New System.Drawing.Point(640, 60)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(32, 16)
        Me.Label3.TabIndex = 99
        Me.Label3.Text = "Sort"
        '
        'cmbSort
        '
        Me.cmbSort.Location = New System.Drawing.Point(672, 56)
        Me.cmbSort.Name = "cmbSort"
        Me.cmbSort.Size = New System.Drawing.Size(216, 21)
        Me.cmbSort.TabIndex = 98
        '
        'cmdPrintLog
        '
        Me.cmdPrintLog.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrintLog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPrintLog.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdPrintLog.Image = CType(resources.GetObject("cmdPrintLog.Image"), System.Drawing.Image)
        Me.cmdPrintLog.Location = New System.Drawing.Point(224, 30)
        Me.cmdPrintLog.Name = "cmdPrintLog"
        Me.cmdPrintLog.Size = New System.Drawing.Size(23, 23)
        Me.cmdPrintLog.TabIndex = 4
        Me.cmdPrintLog.UseVisualStyleBackColor = False
        '
        'CheckPurchaseReturnNotBooked
        '
        Me.CheckPurchaseReturnNotBooked.AutoSize = True
        Me.CheckPurchaseReturnNotBooked.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckPurchaseReturnNotBooked.Location = New System.Drawing.Point(325, 32)
        Me.CheckPurchaseReturnNotBooked.Name = "CheckPurchaseReturnNotBooked"
        Me.CheckPurchaseReturnNotBooked.Size = New System.Drawing.Size(265, 17)
        Me.CheckPurchaseReturnNotBooked.TabIndex = 3
        Me.CheckPurchaseReturnNotBooked.Text = "View Items Returned -  not booked into warehouse"
        '
        'cmdNextDay
        '
        Me.cmdNextDay.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNextDay.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdNextDay.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdNextDay.Image = CType(resources.GetObject("cmdNextDay.Image"), System.Drawing.Image)
        Me.cmdNextDay.Location = New System.Drawing.Point(200, 30)
        Me.cmdNextDay.Name = "cmdNextDay"
        Me.cmdNextDay.Size = New System.Drawing.Size(23, 23)
        Me.cmdNextDay.TabIndex = 2
        Me.cmdNextDay.UseVisualStyleBackColor = False
        '
        'cmdPreviousDay
        '
        Me.cmdPreviousDay.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPreviousDay.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPreviousDay.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdPreviousDay.Image = CType(resources.GetObject("cmdPreviousDay.Image"), System.Drawing.Image)
        Me.cmdPreviousDay.Location = New System.Drawing.Point(176, 30)
        Me.cmdPreviousDay.Name = "cmdPreviousDay"
        Me.cmdPreviousDay.Size = New System.Drawing.Size(23, 23)
        Me.cmdPreviousDay.TabIndex = 1
        Me.cmdPreviousDay.UseVisualStyleBackColor = False
        '
        'DateTimeDaily
        '
        Me.DateTimeDaily.CustomFormat = "ddd d MMM yyyy "
        Me.DateTimeDaily.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimeDaily.Location = New System.Drawing.Point(16, 32)
        Me.DateTimeDaily.Name = "DateTimeDaily"
        Me.DateTimeDaily.Size = New System.Drawing.Size(160, 20)
        Me.DateTimeDaily.TabIndex = 0
        '
        'dgDailyPurchasing
        '
        Me.dgDailyPurchasing.AlternatingBackColor = System.Drawing.Color.AliceBlue
        Me.dgDailyPurchasing.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgDailyPurchasing.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.dgDailyPurchasing.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDailyPurchasing.CaptionForeColor = System.Drawing.SystemColors.Desktop
        Me.dgDailyPurchasing.CaptionText = "Order Lines Despatched"
        Me.dgDailyPurchasing.ContextMenuStrip = Me.ContextMenuStrip1
        Me.dgDailyPurchasing.DataMember = ""
        Me.dgDailyPurchasing.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDailyPurchasing.Location = New System.Drawing.Point(16, 56)
        Me.dgDailyPurchasing.Name = "dgDailyPurchasing"
        Me.dgDailyPurchasing.PreferredColumnWidth = 95
        Me.dgDailyPurchasing.ReadOnly = True
        Me.dgDailyPurchasing.SelectionBackColor = System.Drawing.Color.Cornsilk
        Me.dgDailyPurchasing.SelectionForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDailyPurchasing.Size = New System.Drawing.Size(872, 416)
        Me.dgDailyPurchasing.TabIndex = 3
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToClipboardToolStripMenuItem, Me.CopyToExcelToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(170, 48)
        '
        'CopyToClipboardToolStripMenuItem
        '
        Me.CopyToClipboardToolStripMenuItem.Name = "CopyToClipboardToolStripMenuItem"
        Me.CopyToClipboardToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.CopyToClipboardToolStripMenuItem.Text = "Copy to clipboard"
        '
        'CopyToExcelToolStripMenuItem
        '
        Me.CopyToExcelToolStripMenuItem.Name = "CopyToExcelToolStripMenuItem"
        Me.CopyToExcelToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.CopyToExcelToolStripMenuItem.Text = "Copy to Excel"
        '
        'lblSelectedDay
        '
        Me.lblSelectedDay.Location = New System.Drawing.Point(16, 16)
        Me.lblSelectedDay.Name = "lblSelectedDay"
        Me.lblSelectedDay.Size = New System.Drawing.Size(144, 16)
        Me.lblSelectedDay.TabIndex = 2
        Me.lblSelectedDay.Text = " Day"
        '
        'TabControl1
        '
        Me.TabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl1.Controls.Add(Me.TabPageDeliveries)
        Me.TabControl1.Controls.Add(Me.TabPageReturns)
        Me.TabControl1.Location = New System.Drawing.Point(16, 64)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(864, 32)
        Me.TabControl1.TabIndex = 7
        '
        'TabPageDeliveries
        '
        Me.TabPageDeliveries.Location = New System.Drawing.Point(4, 25)
        Me.TabPageDeliveries.Name = "TabPageDeliveries"
        Me.TabPageDeliveries.Size = New System.Drawing.Size(856, 3)
        Me.TabPageDeliveries.TabIndex = 0
        Me.TabPageDeliveries.Text = "Deliveries"
        '
        'TabPageReturns
        '
        Me.TabPageReturns.Location = New System.Drawing.Point(4, 25)
        Me.TabPageReturns.Name = "TabPageReturns"
        Me.TabPageReturns.Size = New System.Drawing.Size(856, 3)
        Me.TabPageReturns.TabIndex = 1
        Me.TabPageReturns.Text = "Purchase Returns"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(920, 24)
        Me.MenuStrip1.TabIndex = 8
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CloseToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(111, 22)
        Me.CloseToolStripMenuItem.Text = "Close"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(111, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContentsToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'ContentsToolStripMenuItem
        '
        Me.ContentsToolStripMenuItem.Name = "ContentsToolStripMenuItem"
        Me.ContentsToolStripMenuItem.Size = New System.Drawing.Size(129, 22)
        Me.ContentsToolStripMenuItem.Text = "Contents"
        '
        'PanelSuppliers
        '
        Me.PanelSuppliers.BackColor = System.Drawing.Color.Bisque
        Me.PanelSuppliers.Controls.Add(Me.RadioAllSuppliers)
        Me.PanelSuppliers.Controls.Add(Me.RadioSelectSupplier)
        Me.PanelSuppliers.Controls.Add(Me.lblSelectedSupplier)
        Me.PanelSuppliers.Controls.Add(Me.lblSelectedSupplierName2)
        Me.PanelSuppliers.Location = New System.Drawing.Point(0, 32)
        Me.PanelSuppliers.Name = "PanelSuppliers"
        Me.PanelSuppliers.Size = New System.Drawing.Size(920, 24)
        Me.PanelSuppliers.TabIndex = 133
        '
        'RadioAllSuppliers
        '
        Me.RadioAllSuppliers.Checked = True
        Me.RadioAllSuppliers.Location = New System.Drawing.Point(24, 4)
        Me.RadioAllSuppliers.Name = "RadioAllSuppliers"
        Me.RadioAllSuppliers.Size = New System.Drawing.Size(104, 16)
        Me.RadioAllSuppliers.TabIndex = 111
        Me.RadioAllSuppliers.TabStop = True
        Me.RadioAllSuppliers.Text = "All Suppliers"
        '
        'RadioSelectSupplier
        '
        Me.RadioSelectSupplier.Location = New System.Drawing.Point(168, 4)
        Me.RadioSelectSupplier.Name = "RadioSelectSupplier"
        Me.RadioSelectSupplier.Size = New System.Drawing.Size(104, 16)
        Me.RadioSelectSupplier.TabIndex = 112
        Me.RadioSelectSupplier.Text = "Select Supplier"
        '
        'lblSelectedSupplier
        '
        Me.lblSelectedSupplier.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectedSupplier.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelectedSupplier.Location = New System.Drawing.Point(320, 4)
        Me.lblSelectedSupplier.Name = "lblSelectedSupplier"
        Me.lblSelectedSupplier.Size = New System.Drawing.Size(96, 16)
        Me.lblSelectedSupplier.TabIndex = 113
        Me.lblSelectedSupplier.Text = "Selected Supplier:"
        Me.lblSelectedSupplier.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSelectedSupplierName2
        '
        Me.lblSelectedSupplierName2.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblSelectedSupplierName2.Location = New System.Drawing.Point(420, 4)
        Me.lblSelectedSupplierName2.Name = "lblSelectedSupplierName2"
        Me.lblSelectedSupplierName2.Size = New System.Drawing.Size(440, 16)
        Me.lblSelectedSupplierName2.TabIndex = 110
        '
        'frmViewDeliveries
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(920, 605)
        Me.Controls.Add(Me.PanelSuppliers)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.grpDailyReport)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmViewDeliveries"
        Me.Text = "Purchasing - View Deliveries and Returns"
        Me.grpDailyReport.ResumeLayout(False)
        Me.grpDailyReport.PerformLayout()
        CType(Me.dgDailyPurchasing, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.PanelSuppliers.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents chkReturnsMonth As System.Windows.Forms.CheckBox
    Friend WithEvents PanelSuppliers As System.Windows.Forms.Panel
    Friend WithEvents RadioAllSuppliers As System.Windows.Forms.RadioButton
    Friend WithEvents RadioSelectSupplier As System.Windows.Forms.RadioButton
    Friend WithEvents lblSelectedSupplier As System.Windows.Forms.Label
    Friend WithEvents lblSelectedSupplierName2 As System.Windows.Forms.Label
    Friend WithEvents grpDailyReport As System.Windows.Forms.GroupBox
    Friend WithEvents cmdNextDay As System.Windows.Forms.Button
    Friend WithEvents cmdPreviousDay As System.Windows.Forms.Button
    Friend WithEvents lblSelectedDay As System.Windows.Forms.Label
    Friend WithEvents DateTimeDaily As System.Windows.Forms.DateTimePicker
    Friend WithEvents dgDailyPurchasing As System.Windows.Forms.DataGrid
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageDeliveries As System.Windows.Forms.TabPage
    Friend WithEvents TabPageReturns As System.Windows.Forms.TabPage
    Friend WithEvents cmdPrintLog As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbSort As System.Windows.Forms.ComboBox
    Friend WithEvents chkSortDesc As System.Windows.Forms.CheckBox
    Friend WithEvents CheckPurchaseReturnNotBooked As System.Windows.Forms.CheckBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToClipboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
