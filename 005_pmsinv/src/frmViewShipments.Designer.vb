<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmViewShipments
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents DateShipmentsBy As System.Windows.Forms.DateTimePicker
    Friend WithEvents txtJobNo As System.Windows.Forms.TextBox
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents grpDailyReport As System.Windows.Forms.GroupBox
    Friend WithEvents cmdNextDay As System.Windows.Forms.Button
    Friend WithEvents cmdPreviousDay As System.Windows.Forms.Button
    Friend WithEvents DateTimeDailySales As System.Windows.Forms.DateTimePicker
    Friend WithEvents dgDailySales As System.Windows.Forms.DataGrid
    Friend WithEvents lblSelectedDay As System.Windows.Forms.Label
    Friend WithEvents lblSelectLoc As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageShipments As System.Windows.Forms.TabPage
    Friend WithEvents TabPageReturns As System.Windows.Forms.TabPage
    Friend WithEvents txtDeliveryAddress As System.Windows.Forms.TextBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToClipboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents chkReturnsMonth As System.Windows.Forms.CheckBox
    Friend WithEvents PanelCustomers As System.Windows.Forms.Panel
    Friend WithEvents lblselectedCustomerName As System.Windows.Forms.Label
    Friend WithEvents RadioAllCustomers As System.Windows.Forms.RadioButton
    Friend WithEvents RadioSelectCustomer As System.Windows.Forms.RadioButton
    Friend WithEvents lblSelectedCustomer As System.Windows.Forms.Label
    Friend WithEvents cmdPrintLog As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmViewShipments))
        Me.DateShipmentsBy = New System.Windows.Forms.DateTimePicker
        Me.txtJobNo = New System.Windows.Forms.TextBox
        Me.grpDailyReport = New System.Windows.Forms.GroupBox
        Me.chkReturnsMonth = New System.Windows.Forms.CheckBox
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdPrintLog = New System.Windows.Forms.Button
        Me.cmdNextDay = New System.Windows.Forms.Button
        Me.cmdPreviousDay = New System.Windows.Forms.Button
        Me.DateTimeDailySales = New System.Windows.Forms.DateTimePicker
        Me.dgDailySales = New System.Windows.Forms.DataGrid
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.lblSelectedDay = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtDeliveryAddress = New System.Windows.Forms.TextBox
        Me.lblSelectLoc = New System.Windows.Forms.Label
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPageShipments = New System.Windows.Forms.TabPage
        Me.TabPageReturns = New System.Windows.Forms.TabPage
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PanelCustomers = New System.Windows.Forms.Panel
        Me.lblselectedCustomerName = New System.Windows.Forms.Label
        Me.RadioAllCustomers = New System.Windows.Forms.RadioButton
        Me.RadioSelectCustomer = New System.Windows.Forms.RadioButton
        Me.lblSelectedCustomer = New System.Windows.Forms.Label
        Me.grpDailyReport.SuspendLayout()
        CType(Me.dgDailySales, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.PanelCustomers.SuspendLayout()
        Me.SuspendLayout()
        '
        'DateShipmentsBy
        '
        Me.DateShipmentsBy.Location = New System.Drawing.Point(24, 96)
        Me.DateShipmentsBy.Name = "DateShipmentsBy"
        Me.DateShipmentsBy.Size = New System.Drawing.Size(200, 20)
        Me.DateShipmentsBy.TabIndex = 9
        '
        'txtJobNo
        '
        Me.txtJobNo.Location = New System.Drawing.Point(248, 96)
        Me.txtJobNo.Name = "txtJobNo"
        Me.txtJobNo.Size = New System.Drawing.Size(200, 20)
        Me.txtJobNo.TabIndex = 12
        Me.txtJobNo.Text = "TextBox1"
        '
        'grpDailyReport
        '
        Me.grpDailyReport.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.grpDailyReport.Controls.Add(Me.chkReturnsMonth)
        Me.grpDailyReport.Controls.Add(Me.cmdClose)
        Me.grpDailyReport.Controls.Add(Me.cmdPrintLog)
        Me.grpDailyReport.Controls.Add(Me.cmdNextDay)
        Me.grpDailyReport.Controls.Add(Me.cmdPreviousDay)
        Me.grpDailyReport.Controls.Add(Me.GroupBox1)
        Me.grpDailyReport.Controls.Add(Me.DateTimeDailySales)
        Me.grpDailyReport.Controls.Add(Me.dgDailySales)
        Me.grpDailyReport.Controls.Add(Me.lblSelectedDay)
        Me.grpDailyReport.Location = New System.Drawing.Point(8, 96)
        Me.grpDailyReport.Name = "grpDailyReport"
        Me.grpDailyReport.Size = New System.Drawing.Size(904, 520)
        Me.grpDailyReport.TabIndex = 4
        Me.grpDailyReport.TabStop = False
        '
        'chkReturnsMonth
        '
        Me.chkReturnsMonth.ForeColor = System.Drawing.SystemColors.GrayText
        Me.chkReturnsMonth.Location = New System.Drawing.Point(664, 30)
        Me.chkReturnsMonth.Name = "chkReturnsMonth"
        Me.chkReturnsMonth.Size = New System.Drawing.Size(225, 24)
        Me.chkReturnsMonth.TabIndex = 177
        Me.chkReturnsMonth.Text = "Returns on Month "
        '
        'cmdClose
        '
        Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.Location = New System.Drawing.Point(232, 30)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(23, 23)
        Me.cmdClose.TabIndex = 176
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdPrintLog
        '
        Me.cmdPrintLog.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrintLog.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPrintLog.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdPrintLog.Image = CType(resources.GetObject("cmdPrintLog.Image"), System.Drawing.Image)
        Me.cmdPrintLog.Location = New System.Drawing.Point(256, 30)
        Me.cmdPrintLog.Name = "cmdPrintLog"
        Me.cmdPrintLog.Size = New System.Drawing.Size(23, 23)
        Me.cmdPrintLog.TabIndex = 3
        Me.cmdPrintLog.UseVisualStyleBackColor = False
        '
        'cmdNextDay
        '
        Me.cmdNextDay.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNextDay.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdNextDay.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdNextDay.Image = CType(resources.GetObject("cmdNextDay.Image"), System.Drawing.Image)
        Me.cmdNextDay.Location = New System.Drawing.Point(208, 30)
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
        Me.cmdPreviousDay.Location = New System.Drawing.Point(184, 30)
        Me.cmdPreviousDay.Name = "cmdPreviousDay"
        Me.cmdPreviousDay.Size = New System.Drawing.Size(23, 23)
        Me.cmdPreviousDay.TabIndex = 1
        Me.cmdPreviousDay.UseVisualStyleBackColor = False
        '
        'DateTimeDailySales
        '
        Me.DateTimeDailySales.CustomFormat = "ddd d MMM yyyy "
        Me.DateTimeDailySales.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimeDailySales.Location = New System.Drawing.Point(16, 32)
        Me.DateTimeDailySales.Name = "DateTimeDailySales"
        Me.DateTimeDailySales.Size = New System.Drawing.Size(160, 20)
        Me.DateTimeDailySales.TabIndex = 0
        '
        'dgDailySales
        '
        Me.dgDailySales.AlternatingBackColor = System.Drawing.Color.AliceBlue
        Me.dgDailySales.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgDailySales.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.dgDailySales.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDailySales.CaptionForeColor = System.Drawing.SystemColors.Desktop
        Me.dgDailySales.CaptionText = "Order Lines Despatched"
        Me.dgDailySales.ContextMenuStrip = Me.ContextMenuStrip1
        Me.dgDailySales.DataMember = ""
        Me.dgDailySales.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgDailySales.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDailySales.Location = New System.Drawing.Point(16, 56)
        Me.dgDailySales.Name = "dgDailySales"
        Me.dgDailySales.PreferredColumnWidth = 110
        Me.dgDailySales.ReadOnly = True
        Me.dgDailySales.SelectionBackColor = System.Drawing.Color.Cornsilk
        Me.dgDailySales.SelectionForeColor = System.Drawing.SystemColors.ControlText
        Me.dgDailySales.Size = New System.Drawing.Size(880, 392)
        Me.dgDailySales.TabIndex = 3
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
        Me.lblSelectedDay.Text = "Day"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtDeliveryAddress)
        Me.GroupBox1.Controls.Add(Me.lblSelectLoc)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 448)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(920, 72)
        Me.GroupBox1.TabIndex = 175
        Me.GroupBox1.TabStop = False
        '
        'txtDeliveryAddress
        '
        Me.txtDeliveryAddress.Location = New System.Drawing.Point(16, 40)
        Me.txtDeliveryAddress.Name = "txtDeliveryAddress"
        Me.txtDeliveryAddress.Size = New System.Drawing.Size(896, 20)
        Me.txtDeliveryAddress.TabIndex = 174
        '
        'lblSelectLoc
        '
        Me.lblSelectLoc.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblSelectLoc.Location = New System.Drawing.Point(16, 24)
        Me.lblSelectLoc.Name = "lblSelectLoc"
        Me.lblSelectLoc.Size = New System.Drawing.Size(368, 16)
        Me.lblSelectLoc.TabIndex = 173
        Me.lblSelectLoc.Text = "Delivered to"
        '
        'TabControl1
        '
        Me.TabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl1.Controls.Add(Me.TabPageShipments)
        Me.TabControl1.Controls.Add(Me.TabPageReturns)
        Me.TabControl1.Location = New System.Drawing.Point(8, 64)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(904, 32)
        Me.TabControl1.TabIndex = 5
        '
        'TabPageShipments
        '
        Me.TabPageShipments.Location = New System.Drawing.Point(4, 25)
        Me.TabPageShipments.Name = "TabPageShipments"
        Me.TabPageShipments.Size = New System.Drawing.Size(896, 3)
        Me.TabPageShipments.TabIndex = 0
        Me.TabPageShipments.Text = "Shipments"
        '
        'TabPageReturns
        '
        Me.TabPageReturns.Location = New System.Drawing.Point(4, 25)
        Me.TabPageReturns.Name = "TabPageReturns"
        Me.TabPageReturns.Size = New System.Drawing.Size(896, 3)
        Me.TabPageReturns.TabIndex = 1
        Me.TabPageReturns.Text = "Customer Returns"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(920, 24)
        Me.MenuStrip1.TabIndex = 6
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
        'PanelCustomers
        '
        Me.PanelCustomers.BackColor = System.Drawing.Color.AliceBlue
        Me.PanelCustomers.Controls.Add(Me.lblselectedCustomerName)
        Me.PanelCustomers.Controls.Add(Me.RadioAllCustomers)
        Me.PanelCustomers.Controls.Add(Me.RadioSelectCustomer)
        Me.PanelCustomers.Controls.Add(Me.lblSelectedCustomer)
        Me.PanelCustomers.Location = New System.Drawing.Point(0, 32)
        Me.PanelCustomers.Name = "PanelCustomers"
        Me.PanelCustomers.Size = New System.Drawing.Size(920, 24)
        Me.PanelCustomers.TabIndex = 133
        '
        'lblselectedCustomerName
        '
        Me.lblselectedCustomerName.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblselectedCustomerName.Location = New System.Drawing.Point(424, 4)
        Me.lblselectedCustomerName.Name = "lblselectedCustomerName"
        Me.lblselectedCustomerName.Size = New System.Drawing.Size(440, 16)
        Me.lblselectedCustomerName.TabIndex = 126
        '
        'RadioAllCustomers
        '
        Me.RadioAllCustomers.Checked = True
        Me.RadioAllCustomers.Location = New System.Drawing.Point(24, 4)
        Me.RadioAllCustomers.Name = "RadioAllCustomers"
        Me.RadioAllCustomers.Size = New System.Drawing.Size(104, 16)
        Me.RadioAllCustomers.TabIndex = 124
        Me.RadioAllCustomers.TabStop = True
        Me.RadioAllCustomers.Text = "All Customers"
        '
        'RadioSelectCustomer
        '
        Me.RadioSelectCustomer.Location = New System.Drawing.Point(168, 4)
        Me.RadioSelectCustomer.Name = "RadioSelectCustomer"
        Me.RadioSelectCustomer.Size = New System.Drawing.Size(120, 16)
        Me.RadioSelectCustomer.TabIndex = 125
        Me.RadioSelectCustomer.Text = "Select Customer"
        '
        'lblSelectedCustomer
        '
        Me.lblSelectedCustomer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectedCustomer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelectedCustomer.Location = New System.Drawing.Point(312, 4)
        Me.lblSelectedCustomer.Name = "lblSelectedCustomer"
        Me.lblSelectedCustomer.Size = New System.Drawing.Size(104, 16)
        Me.lblSelectedCustomer.TabIndex = 120
        Me.lblSelectedCustomer.Text = "Selected Customer:"
        Me.lblSelectedCustomer.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmViewShipments
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(920, 622)
        Me.Controls.Add(Me.PanelCustomers)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.grpDailyReport)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmViewShipments"
        Me.Text = "Shipping -View Shipments and Returns"
        Me.grpDailyReport.ResumeLayout(False)
        CType(Me.dgDailySales, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.PanelCustomers.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
