<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCurrency
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents grpCurrency As System.Windows.Forms.GroupBox
    Friend WithEvents cmbBaseCurrency As System.Windows.Forms.ComboBox
    Friend WithEvents lblConversionRate As System.Windows.Forms.Label
    Friend WithEvents lblBaseCurrency As System.Windows.Forms.Label
    Friend WithEvents txtConversionRate As System.Windows.Forms.TextBox
    Friend WithEvents lblCurrencySymbol As System.Windows.Forms.Label
    Friend WithEvents txtCurrencySymbol As System.Windows.Forms.TextBox
    Friend WithEvents lblCurrencyName As System.Windows.Forms.Label
    Friend WithEvents txtCurrency As System.Windows.Forms.TextBox
    Friend WithEvents dgCurrency As System.Windows.Forms.DataGrid
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnUpdateContract As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnDeleteContract As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnAddNewItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblRow As System.Windows.Forms.ToolStripLabel
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToClipboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCurrency))
        Me.grpCurrency = New System.Windows.Forms.GroupBox
        Me.cmbBaseCurrency = New System.Windows.Forms.ComboBox
        Me.lblConversionRate = New System.Windows.Forms.Label
        Me.lblBaseCurrency = New System.Windows.Forms.Label
        Me.txtConversionRate = New System.Windows.Forms.TextBox
        Me.lblCurrencySymbol = New System.Windows.Forms.Label
        Me.txtCurrencySymbol = New System.Windows.Forms.TextBox
        Me.lblCurrencyName = New System.Windows.Forms.Label
        Me.txtCurrency = New System.Windows.Forms.TextBox
        Me.dgCurrency = New System.Windows.Forms.DataGrid
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel
        Me.lblRow = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.btnPrevious = New System.Windows.Forms.ToolStripButton
        Me.btnNext = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.btnUpdateContract = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.btnDeleteContract = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator
        Me.btnAddNewItem = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.btnOK = New System.Windows.Forms.ToolStripButton
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.grpCurrency.SuspendLayout()
        CType(Me.dgCurrency, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpCurrency
        '
        Me.grpCurrency.Controls.Add(Me.cmbBaseCurrency)
        Me.grpCurrency.Controls.Add(Me.lblConversionRate)
        Me.grpCurrency.Controls.Add(Me.lblBaseCurrency)
        Me.grpCurrency.Controls.Add(Me.txtConversionRate)
        Me.grpCurrency.Controls.Add(Me.lblCurrencySymbol)
        Me.grpCurrency.Controls.Add(Me.txtCurrencySymbol)
        Me.grpCurrency.Controls.Add(Me.lblCurrencyName)
        Me.grpCurrency.Controls.Add(Me.txtCurrency)
        Me.grpCurrency.Controls.Add(Me.dgCurrency)
        Me.grpCurrency.Location = New System.Drawing.Point(8, 24)
        Me.grpCurrency.Name = "grpCurrency"
        Me.grpCurrency.Size = New System.Drawing.Size(736, 220)
        Me.grpCurrency.TabIndex = 1
        Me.grpCurrency.TabStop = False
        '
        'cmbBaseCurrency
        '
        Me.cmbBaseCurrency.BackColor = System.Drawing.Color.Cornsilk
        Me.cmbBaseCurrency.Items.AddRange(New Object() {"Yes", "No"})
        Me.cmbBaseCurrency.Location = New System.Drawing.Point(384, 192)
        Me.cmbBaseCurrency.Name = "cmbBaseCurrency"
        Me.cmbBaseCurrency.Size = New System.Drawing.Size(121, 21)
        Me.cmbBaseCurrency.TabIndex = 2
        '
        'lblConversionRate
        '
        Me.lblConversionRate.Location = New System.Drawing.Point(520, 175)
        Me.lblConversionRate.Name = "lblConversionRate"
        Me.lblConversionRate.Size = New System.Drawing.Size(100, 16)
        Me.lblConversionRate.TabIndex = 22
        Me.lblConversionRate.Text = "Conversion Rate"
        '
        'lblBaseCurrency
        '
        Me.lblBaseCurrency.Location = New System.Drawing.Point(384, 175)
        Me.lblBaseCurrency.Name = "lblBaseCurrency"
        Me.lblBaseCurrency.Size = New System.Drawing.Size(100, 16)
        Me.lblBaseCurrency.TabIndex = 21
        Me.lblBaseCurrency.Text = "Base Currency"
        '
        'txtConversionRate
        '
        Me.txtConversionRate.Location = New System.Drawing.Point(520, 192)
        Me.txtConversionRate.Name = "txtConversionRate"
        Me.txtConversionRate.Size = New System.Drawing.Size(120, 20)
        Me.txtConversionRate.TabIndex = 3
        Me.txtConversionRate.Text = "1.0000"
        '
        'lblCurrencySymbol
        '
        Me.lblCurrencySymbol.AutoSize = True
        Me.lblCurrencySymbol.Location = New System.Drawing.Point(248, 175)
        Me.lblCurrencySymbol.Name = "lblCurrencySymbol"
        Me.lblCurrencySymbol.Size = New System.Drawing.Size(86, 13)
        Me.lblCurrencySymbol.TabIndex = 18
        Me.lblCurrencySymbol.Text = "Currency Symbol"
        '
        'txtCurrencySymbol
        '
        Me.txtCurrencySymbol.Location = New System.Drawing.Point(248, 192)
        Me.txtCurrencySymbol.Name = "txtCurrencySymbol"
        Me.txtCurrencySymbol.Size = New System.Drawing.Size(120, 20)
        Me.txtCurrencySymbol.TabIndex = 1
        '
        'lblCurrencyName
        '
        Me.lblCurrencyName.AutoSize = True
        Me.lblCurrencyName.Location = New System.Drawing.Point(16, 175)
        Me.lblCurrencyName.Name = "lblCurrencyName"
        Me.lblCurrencyName.Size = New System.Drawing.Size(49, 13)
        Me.lblCurrencyName.TabIndex = 16
        Me.lblCurrencyName.Text = "Currency"
        '
        'txtCurrency
        '
        Me.txtCurrency.Location = New System.Drawing.Point(16, 192)
        Me.txtCurrency.Name = "txtCurrency"
        Me.txtCurrency.Size = New System.Drawing.Size(216, 20)
        Me.txtCurrency.TabIndex = 0
        '
        'dgCurrency
        '
        Me.dgCurrency.AllowSorting = False
        Me.dgCurrency.AlternatingBackColor = System.Drawing.Color.AliceBlue
        Me.dgCurrency.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgCurrency.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.dgCurrency.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgCurrency.CaptionForeColor = System.Drawing.SystemColors.Desktop
        Me.dgCurrency.CaptionText = "Currencies Loaded"
        Me.dgCurrency.CaptionVisible = False
        Me.dgCurrency.ContextMenuStrip = Me.ContextMenuStrip1
        Me.dgCurrency.DataMember = ""
        Me.dgCurrency.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgCurrency.Location = New System.Drawing.Point(8, 16)
        Me.dgCurrency.Name = "dgCurrency"
        Me.dgCurrency.PreferredColumnWidth = 135
        Me.dgCurrency.ReadOnly = True
        Me.dgCurrency.SelectionBackColor = System.Drawing.Color.Cornsilk
        Me.dgCurrency.SelectionForeColor = System.Drawing.SystemColors.ControlText
        Me.dgCurrency.Size = New System.Drawing.Size(720, 152)
        Me.dgCurrency.TabIndex = 14
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToClipboardToolStripMenuItem, Me.CopyToExcelToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(157, 48)
        '
        'CopyToClipboardToolStripMenuItem
        '
        Me.CopyToClipboardToolStripMenuItem.Name = "CopyToClipboardToolStripMenuItem"
        Me.CopyToClipboardToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
        Me.CopyToClipboardToolStripMenuItem.Text = "Copy to clipboard"
        '
        'CopyToExcelToolStripMenuItem
        '
        Me.CopyToExcelToolStripMenuItem.Name = "CopyToExcelToolStripMenuItem"
        Me.CopyToExcelToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
        Me.CopyToExcelToolStripMenuItem.Text = "Copy to Excel"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel3, Me.lblRow, Me.ToolStripSeparator4, Me.btnPrevious, Me.btnNext, Me.ToolStripSeparator3, Me.btnUpdateContract, Me.ToolStripSeparator2, Me.btnDeleteContract, Me.ToolStripSeparator12, Me.btnAddNewItem, Me.ToolStripSeparator1, Me.btnOK})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 247)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(754, 26)
        Me.ToolStrip1.TabIndex = 23
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.AutoSize = False
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(20, 23)
        '
        'lblRow
        '
        Me.lblRow.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.lblRow.Name = "lblRow"
        Me.lblRow.Size = New System.Drawing.Size(29, 23)
        Me.lblRow.Text = "Row"
        Me.lblRow.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRow.ToolTipText = "Base and trading currencies index"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.AutoSize = False
        Me.ToolStripSeparator4.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(30, 25)
        '
        'btnPrevious
        '
        Me.btnPrevious.AutoSize = False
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
        Me.btnNext.Text = "Forward"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.AutoSize = False
        Me.ToolStripSeparator3.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(23, 25)
        '
        'btnUpdateContract
        '
        Me.btnUpdateContract.Image = CType(resources.GetObject("btnUpdateContract.Image"), System.Drawing.Image)
        Me.btnUpdateContract.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUpdateContract.Name = "btnUpdateContract"
        Me.btnUpdateContract.Size = New System.Drawing.Size(65, 23)
        Me.btnUpdateContract.Text = " Update"
        Me.btnUpdateContract.ToolTipText = "Update selected currency - administrator only "
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.AutoSize = False
        Me.ToolStripSeparator2.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(30, 25)
        '
        'btnDeleteContract
        '
        Me.btnDeleteContract.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnDeleteContract.Image = CType(resources.GetObject("btnDeleteContract.Image"), System.Drawing.Image)
        Me.btnDeleteContract.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDeleteContract.Name = "btnDeleteContract"
        Me.btnDeleteContract.Size = New System.Drawing.Size(23, 23)
        Me.btnDeleteContract.ToolTipText = "Delete selected currency - administrator only "
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.AutoSize = False
        Me.ToolStripSeparator12.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(30, 25)
        '
        'btnAddNewItem
        '
        Me.btnAddNewItem.Image = CType(resources.GetObject("btnAddNewItem.Image"), System.Drawing.Image)
        Me.btnAddNewItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAddNewItem.Name = "btnAddNewItem"
        Me.btnAddNewItem.Size = New System.Drawing.Size(122, 23)
        Me.btnAddNewItem.Text = "  Add New Currency"
        Me.btnAddNewItem.ToolTipText = "Enter new currency details and click to save - administrator only "
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.AutoSize = False
        Me.ToolStripSeparator1.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(30, 25)
        '
        'btnOK
        '
        Me.btnOK.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnOK.Image = CType(resources.GetObject("btnOK.Image"), System.Drawing.Image)
        Me.btnOK.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(23, 23)
        Me.btnOK.ToolTipText = "OK"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(754, 24)
        Me.MenuStrip1.TabIndex = 2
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
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(100, 22)
        Me.CloseToolStripMenuItem.Text = "Close"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(100, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContentsToolStripMenuItem, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(41, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'ContentsToolStripMenuItem
        '
        Me.ContentsToolStripMenuItem.Name = "ContentsToolStripMenuItem"
        Me.ContentsToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.ContentsToolStripMenuItem.Text = "Contents"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'frmCurrency
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(754, 273)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.grpCurrency)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCurrency"
        Me.Text = "Currency"
        Me.grpCurrency.ResumeLayout(False)
        Me.grpCurrency.PerformLayout()
        CType(Me.dgCurrency, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
