Imports System.ComponentModel

Partial Class frmInvSearch1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInvSearch1))
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.chkSave = New System.Windows.Forms.CheckBox
        Me.chkBarcodeMode = New System.Windows.Forms.CheckBox
        Me.RadioBarCodeDesc2 = New System.Windows.Forms.RadioButton
        Me.RadioBarCodeItemNo = New System.Windows.Forms.RadioButton
        Me.DataGrid1 = New System.Windows.Forms.DataGrid
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.chkCalcCheckSum = New System.Windows.Forms.CheckBox
        Me.ToolStrip4 = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel15 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel16 = New System.Windows.Forms.ToolStripLabel
        Me.txtQuietZoneLeftRight = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel17 = New System.Windows.Forms.ToolStripLabel
        Me.txtQuietZoneTop = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel18 = New System.Windows.Forms.ToolStripLabel
        Me.txtQuietZoneBottom = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripBarCodeSettings = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel14 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel10 = New System.Windows.Forms.ToolStripLabel
        Me.cmbBarcodeType = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel11 = New System.Windows.Forms.ToolStripLabel
        Me.txtBarHeight = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel12 = New System.Windows.Forms.ToolStripLabel
        Me.txtBarWidth = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel13 = New System.Windows.Forms.ToolStripLabel
        Me.cmbCharSetCode128 = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel21 = New System.Windows.Forms.ToolStripLabel
        Me.cmbBarCodeRatio = New System.Windows.Forms.ToolStripComboBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel5 = New System.Windows.Forms.ToolStripLabel
        Me.cmbPrinters = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel6 = New System.Windows.Forms.ToolStripLabel
        Me.cmbPaperSize = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel7 = New System.Windows.Forms.ToolStripLabel
        Me.txtLeft = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel8 = New System.Windows.Forms.ToolStripLabel
        Me.txtTop = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel9 = New System.Windows.Forms.ToolStripLabel
        Me.cmbPrintCopies = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel4 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.btnPrintBarcode = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.btnPrintBarcodePreview = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.btnBarcodeFile = New System.Windows.Forms.ToolStripButton
        Me.Label31 = New System.Windows.Forms.Label
        Me.RadioPortrait = New System.Windows.Forms.RadioButton
        Me.RadioLandscape = New System.Windows.Forms.RadioButton
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtAdditionalText = New System.Windows.Forms.TextBox
        Me.lblBarcodeSymbology = New System.Windows.Forms.Label
        Me.BarcodeProfessional1 = New Neodynamic.WinControls.BarcodeProfessional.BarcodeProfessional
        Me.txtBarcodeData = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FileToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel
        Me.txtFindItem = New System.Windows.Forms.ToolStripTextBox
        Me.cmdFindItem = New System.Windows.Forms.ToolStripButton
        Me.cmdInvSearch1 = New System.Windows.Forms.ToolStripButton
        Me.cmdClear = New System.Windows.Forms.ToolStripButton
        Me.PrintToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonCancel = New System.Windows.Forms.ToolStripButton
        Me.cmdOK = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
        Me.cmbTarget = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel
        Me.HelpToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.cmbAttributeValues = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.FontDialog2 = New System.Windows.Forms.FontDialog
        Me.FontDialog3 = New System.Windows.Forms.FontDialog
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.ToolStrip4.SuspendLayout()
        Me.ToolStripBarCodeSettings.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(8, 52)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(912, 464)
        Me.TabControl1.TabIndex = 18
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(904, 435)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Search Results"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkSave)
        Me.GroupBox1.Controls.Add(Me.chkBarcodeMode)
        Me.GroupBox1.Controls.Add(Me.RadioBarCodeDesc2)
        Me.GroupBox1.Controls.Add(Me.RadioBarCodeItemNo)
        Me.GroupBox1.Controls.Add(Me.DataGrid1)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(904, 432)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        '
        'chkSave
        '
        Me.chkSave.AutoSize = True
        Me.chkSave.Location = New System.Drawing.Point(8, 24)
        Me.chkSave.Name = "chkSave"
        Me.chkSave.Size = New System.Drawing.Size(155, 17)
        Me.chkSave.TabIndex = 4
        Me.chkSave.Text = "Save Search When Closed"
        Me.chkSave.UseVisualStyleBackColor = True
        '
        'chkBarcodeMode
        '
        Me.chkBarcodeMode.AutoSize = True
        Me.chkBarcodeMode.ForeColor = System.Drawing.SystemColors.InactiveCaption
        Me.chkBarcodeMode.Location = New System.Drawing.Point(432, 24)
        Me.chkBarcodeMode.Name = "chkBarcodeMode"
        Me.chkBarcodeMode.Size = New System.Drawing.Size(96, 17)
        Me.chkBarcodeMode.TabIndex = 3
        Me.chkBarcodeMode.Text = "Barcode Mode"
        Me.chkBarcodeMode.UseVisualStyleBackColor = True
        '
        'RadioBarCodeDesc2
        '
        Me.RadioBarCodeDesc2.AutoSize = True
        Me.RadioBarCodeDesc2.ForeColor = System.Drawing.SystemColors.InactiveCaption
        Me.RadioBarCodeDesc2.Location = New System.Drawing.Point(688, 24)
        Me.RadioBarCodeDesc2.Name = "RadioBarCodeDesc2"
        Me.RadioBarCodeDesc2.Size = New System.Drawing.Size(130, 17)
        Me.RadioBarCodeDesc2.TabIndex = 2
        Me.RadioBarCodeDesc2.Text = "Barcode Description 2"
        Me.RadioBarCodeDesc2.UseVisualStyleBackColor = True
        '
        'RadioBarCodeItemNo
        '
        Me.RadioBarCodeItemNo.AutoSize = True
        Me.RadioBarCodeItemNo.Checked = True
        Me.RadioBarCodeItemNo.ForeColor = System.Drawing.SystemColors.InactiveCaption
        Me.RadioBarCodeItemNo.Location = New System.Drawing.Point(544, 24)
        Me.RadioBarCodeItemNo.Name = "RadioBarCodeItemNo"
        Me.RadioBarCodeItemNo.Size = New System.Drawing.Size(125, 17)
        Me.RadioBarCodeItemNo.TabIndex = 1
        Me.RadioBarCodeItemNo.TabStop = True
        Me.RadioBarCodeItemNo.Text = "Barcode ItemNumber"
        Me.RadioBarCodeItemNo.UseVisualStyleBackColor = True
        '
        'DataGrid1
        '
        Me.DataGrid1.AlternatingBackColor = System.Drawing.Color.AliceBlue
        Me.DataGrid1.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DataGrid1.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.DataGrid1.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGrid1.CaptionForeColor = System.Drawing.SystemColors.Desktop
        Me.DataGrid1.CaptionText = "Records: "
        Me.DataGrid1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.DataGrid1.DataMember = ""
        Me.DataGrid1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid1.Location = New System.Drawing.Point(8, 48)
        Me.DataGrid1.Name = "DataGrid1"
        Me.DataGrid1.PreferredColumnWidth = 93
        Me.DataGrid1.ReadOnly = True
        Me.DataGrid1.SelectionBackColor = System.Drawing.Color.Cornsilk
        Me.DataGrid1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid1.Size = New System.Drawing.Size(880, 376)
        Me.DataGrid1.TabIndex = 0
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToClipboardToolStripMenuItem, Me.CopyToExcelToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(158, 48)
        '
        'CopyToClipboardToolStripMenuItem
        '
        Me.CopyToClipboardToolStripMenuItem.Name = "CopyToClipboardToolStripMenuItem"
        Me.CopyToClipboardToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.CopyToClipboardToolStripMenuItem.Text = "Copy to Clipboard"
        '
        'CopyToExcelToolStripMenuItem
        '
        Me.CopyToExcelToolStripMenuItem.Name = "CopyToExcelToolStripMenuItem"
        Me.CopyToExcelToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.CopyToExcelToolStripMenuItem.Text = "Copy to Excel"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox4)
        Me.TabPage2.Controls.Add(Me.GroupBox2)
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(904, 435)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Barcode Labels"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.chkCalcCheckSum)
        Me.GroupBox4.Controls.Add(Me.ToolStrip4)
        Me.GroupBox4.Controls.Add(Me.ToolStripBarCodeSettings)
        Me.GroupBox4.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(904, 104)
        Me.GroupBox4.TabIndex = 141
        Me.GroupBox4.TabStop = False
        '
        'chkCalcCheckSum
        '
        Me.chkCalcCheckSum.AutoSize = True
        Me.chkCalcCheckSum.Checked = True
        Me.chkCalcCheckSum.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCalcCheckSum.Location = New System.Drawing.Point(656, 80)
        Me.chkCalcCheckSum.Name = "chkCalcCheckSum"
        Me.chkCalcCheckSum.Size = New System.Drawing.Size(182, 17)
        Me.chkCalcCheckSum.TabIndex = 7
        Me.chkCalcCheckSum.Text = "Calculate and append checksum"
        Me.chkCalcCheckSum.UseVisualStyleBackColor = True
        '
        'ToolStrip4
        '
        Me.ToolStrip4.AutoSize = False
        Me.ToolStrip4.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip4.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel15, Me.ToolStripSeparator15, Me.ToolStripLabel16, Me.txtQuietZoneLeftRight, Me.ToolStripSeparator16, Me.ToolStripLabel17, Me.txtQuietZoneTop, Me.ToolStripSeparator17, Me.ToolStripLabel18, Me.txtQuietZoneBottom})
        Me.ToolStrip4.Location = New System.Drawing.Point(3, 44)
        Me.ToolStrip4.Name = "ToolStrip4"
        Me.ToolStrip4.Size = New System.Drawing.Size(898, 26)
        Me.ToolStrip4.TabIndex = 10
        Me.ToolStrip4.Text = "ToolStrip4"
        '
        'ToolStripLabel15
        '
        Me.ToolStripLabel15.AutoSize = False
        Me.ToolStripLabel15.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.ToolStripLabel15.Name = "ToolStripLabel15"
        Me.ToolStripLabel15.Size = New System.Drawing.Size(75, 22)
        Me.ToolStripLabel15.Text = "Quiet Zones"
        Me.ToolStripLabel15.ToolTipText = "Basic settings - quiet zones (inactive space)"
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.AutoSize = False
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(25, 25)
        '
        'ToolStripLabel16
        '
        Me.ToolStripLabel16.AutoToolTip = True
        Me.ToolStripLabel16.Name = "ToolStripLabel16"
        Me.ToolStripLabel16.Size = New System.Drawing.Size(77, 23)
        Me.ToolStripLabel16.Text = "Left and Right "
        Me.ToolStripLabel16.ToolTipText = "Left and Right quiet zone in inches  - see manual for settings"
        '
        'txtQuietZoneLeftRight
        '
        Me.txtQuietZoneLeftRight.AutoSize = False
        Me.txtQuietZoneLeftRight.Name = "txtQuietZoneLeftRight"
        Me.txtQuietZoneLeftRight.Size = New System.Drawing.Size(50, 21)
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.AutoSize = False
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(25, 25)
        '
        'ToolStripLabel17
        '
        Me.ToolStripLabel17.AutoToolTip = True
        Me.ToolStripLabel17.Name = "ToolStripLabel17"
        Me.ToolStripLabel17.Size = New System.Drawing.Size(32, 23)
        Me.ToolStripLabel17.Text = "Top  "
        Me.ToolStripLabel17.ToolTipText = "Quite zone top in inches"
        '
        'txtQuietZoneTop
        '
        Me.txtQuietZoneTop.AutoSize = False
        Me.txtQuietZoneTop.Name = "txtQuietZoneTop"
        Me.txtQuietZoneTop.Size = New System.Drawing.Size(50, 21)
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.AutoSize = False
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.ToolStripSeparator17.Size = New System.Drawing.Size(25, 25)
        '
        'ToolStripLabel18
        '
        Me.ToolStripLabel18.AutoToolTip = True
        Me.ToolStripLabel18.Name = "ToolStripLabel18"
        Me.ToolStripLabel18.Size = New System.Drawing.Size(49, 23)
        Me.ToolStripLabel18.Text = " Bottom  "
        Me.ToolStripLabel18.ToolTipText = "Quite zone bottom in inches"
        '
        'txtQuietZoneBottom
        '
        Me.txtQuietZoneBottom.AutoSize = False
        Me.txtQuietZoneBottom.Name = "txtQuietZoneBottom"
        Me.txtQuietZoneBottom.Size = New System.Drawing.Size(50, 21)
        '
        'ToolStripBarCodeSettings
        '
        Me.ToolStripBarCodeSettings.AutoSize = False
        Me.ToolStripBarCodeSettings.BackColor = System.Drawing.Color.Bisque
        Me.ToolStripBarCodeSettings.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripBarCodeSettings.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel14, Me.ToolStripSeparator14, Me.ToolStripLabel10, Me.cmbBarcodeType, Me.ToolStripSeparator10, Me.ToolStripLabel11, Me.txtBarHeight, Me.ToolStripSeparator11, Me.ToolStripLabel12, Me.txtBarWidth, Me.ToolStripSeparator12, Me.ToolStripLabel13, Me.cmbCharSetCode128, Me.ToolStripSeparator13, Me.ToolStripLabel21, Me.cmbBarCodeRatio})
        Me.ToolStripBarCodeSettings.Location = New System.Drawing.Point(3, 16)
        Me.ToolStripBarCodeSettings.Name = "ToolStripBarCodeSettings"
        Me.ToolStripBarCodeSettings.Size = New System.Drawing.Size(898, 28)
        Me.ToolStripBarCodeSettings.TabIndex = 9
        Me.ToolStripBarCodeSettings.Text = "ToolStrip4"
        '
        'ToolStripLabel14
        '
        Me.ToolStripLabel14.AutoSize = False
        Me.ToolStripLabel14.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.ToolStripLabel14.Name = "ToolStripLabel14"
        Me.ToolStripLabel14.Size = New System.Drawing.Size(75, 25)
        Me.ToolStripLabel14.Text = "Basic Settings"
        Me.ToolStripLabel14.ToolTipText = "Basic Settings"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.AutoSize = False
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(25, 25)
        '
        'ToolStripLabel10
        '
        Me.ToolStripLabel10.AutoToolTip = True
        Me.ToolStripLabel10.Name = "ToolStripLabel10"
        Me.ToolStripLabel10.Size = New System.Drawing.Size(77, 25)
        Me.ToolStripLabel10.Text = "Barcode Type "
        Me.ToolStripLabel10.ToolTipText = "Available barcode types "
        '
        'cmbBarcodeType
        '
        Me.cmbBarcodeType.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbBarcodeType.Items.AddRange(New Object() {"CODE 128", "EAN-13"})
        Me.cmbBarcodeType.Name = "cmbBarcodeType"
        Me.cmbBarcodeType.Size = New System.Drawing.Size(165, 28)
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.AutoSize = False
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(25, 25)
        '
        'ToolStripLabel11
        '
        Me.ToolStripLabel11.AutoToolTip = True
        Me.ToolStripLabel11.Name = "ToolStripLabel11"
        Me.ToolStripLabel11.Size = New System.Drawing.Size(74, 25)
        Me.ToolStripLabel11.Text = "Bar Height (in)"
        Me.ToolStripLabel11.ToolTipText = "Bar height in inches - see manual for settings"
        '
        'txtBarHeight
        '
        Me.txtBarHeight.AutoSize = False
        Me.txtBarHeight.Name = "txtBarHeight"
        Me.txtBarHeight.Size = New System.Drawing.Size(45, 21)
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.AutoSize = False
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(25, 25)
        '
        'ToolStripLabel12
        '
        Me.ToolStripLabel12.AutoToolTip = True
        Me.ToolStripLabel12.Name = "ToolStripLabel12"
        Me.ToolStripLabel12.Size = New System.Drawing.Size(74, 25)
        Me.ToolStripLabel12.Text = "Bar width  (in) "
        Me.ToolStripLabel12.ToolTipText = "Bar width in inches - see manual for settings"
        '
        'txtBarWidth
        '
        Me.txtBarWidth.AutoSize = False
        Me.txtBarWidth.Name = "txtBarWidth"
        Me.txtBarWidth.Size = New System.Drawing.Size(45, 21)
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.AutoSize = False
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(25, 25)
        '
        'ToolStripLabel13
        '
        Me.ToolStripLabel13.AutoToolTip = True
        Me.ToolStripLabel13.Name = "ToolStripLabel13"
        Me.ToolStripLabel13.Size = New System.Drawing.Size(32, 25)
        Me.ToolStripLabel13.Text = "Char "
        Me.ToolStripLabel13.ToolTipText = "Code 128 Character Set (A:  ASCI from 0-95),  (B:  ASCI from 32 to 127),  (C= digi" & _
            "t pairs)"
        '
        'cmbCharSetCode128
        '
        Me.cmbCharSetCode128.AutoSize = False
        Me.cmbCharSetCode128.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbCharSetCode128.Items.AddRange(New Object() {"A", "B", "C"})
        Me.cmbCharSetCode128.Name = "cmbCharSetCode128"
        Me.cmbCharSetCode128.Size = New System.Drawing.Size(55, 21)
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.AutoSize = False
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(25, 25)
        '
        'ToolStripLabel21
        '
        Me.ToolStripLabel21.AutoToolTip = True
        Me.ToolStripLabel21.Name = "ToolStripLabel21"
        Me.ToolStripLabel21.Size = New System.Drawing.Size(38, 25)
        Me.ToolStripLabel21.Text = "Ratio  "
        Me.ToolStripLabel21.ToolTipText = "Wide bar to narrow bar width ratio"
        '
        'cmbBarCodeRatio
        '
        Me.cmbBarCodeRatio.AutoSize = False
        Me.cmbBarCodeRatio.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbBarCodeRatio.Items.AddRange(New Object() {"1", "2", "3", "4", "5"})
        Me.cmbBarCodeRatio.Name = "cmbBarCodeRatio"
        Me.cmbBarCodeRatio.Size = New System.Drawing.Size(55, 21)
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.ToolStrip3)
        Me.GroupBox2.Controls.Add(Me.ToolStrip2)
        Me.GroupBox2.Controls.Add(Me.Label31)
        Me.GroupBox2.Controls.Add(Me.RadioPortrait)
        Me.GroupBox2.Controls.Add(Me.RadioLandscape)
        Me.GroupBox2.Location = New System.Drawing.Point(0, 328)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(904, 104)
        Me.GroupBox2.TabIndex = 140
        Me.GroupBox2.TabStop = False
        '
        'ToolStrip3
        '
        Me.ToolStrip3.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip3.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel5, Me.cmbPrinters, Me.ToolStripSeparator6, Me.ToolStripLabel6, Me.cmbPaperSize, Me.ToolStripSeparator7, Me.ToolStripLabel7, Me.txtLeft, Me.ToolStripSeparator8, Me.ToolStripLabel8, Me.txtTop, Me.ToolStripSeparator9, Me.ToolStripLabel9, Me.cmbPrintCopies})
        Me.ToolStrip3.Location = New System.Drawing.Point(3, 16)
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolStrip3.Size = New System.Drawing.Size(898, 25)
        Me.ToolStrip3.TabIndex = 161
        Me.ToolStrip3.Text = "ToolStrip3"
        '
        'ToolStripLabel5
        '
        Me.ToolStripLabel5.AutoToolTip = True
        Me.ToolStripLabel5.Name = "ToolStripLabel5"
        Me.ToolStripLabel5.Size = New System.Drawing.Size(43, 22)
        Me.ToolStripLabel5.Text = " Printer "
        Me.ToolStripLabel5.ToolTipText = "Select default barcode label printer"
        '
        'cmbPrinters
        '
        Me.cmbPrinters.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbPrinters.Name = "cmbPrinters"
        Me.cmbPrinters.Size = New System.Drawing.Size(180, 25)
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.AutoSize = False
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(20, 25)
        '
        'ToolStripLabel6
        '
        Me.ToolStripLabel6.AutoToolTip = True
        Me.ToolStripLabel6.Name = "ToolStripLabel6"
        Me.ToolStripLabel6.Size = New System.Drawing.Size(61, 22)
        Me.ToolStripLabel6.Text = "Paper Size "
        Me.ToolStripLabel6.ToolTipText = "Select barcode paper"
        '
        'cmbPaperSize
        '
        Me.cmbPaperSize.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbPaperSize.Name = "cmbPaperSize"
        Me.cmbPaperSize.Size = New System.Drawing.Size(155, 25)
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.AutoSize = False
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(20, 25)
        '
        'ToolStripLabel7
        '
        Me.ToolStripLabel7.AutoToolTip = True
        Me.ToolStripLabel7.Name = "ToolStripLabel7"
        Me.ToolStripLabel7.Size = New System.Drawing.Size(62, 22)
        Me.ToolStripLabel7.Text = "Left margin "
        Me.ToolStripLabel7.ToolTipText = "Left margin in hundreths of inch "
        '
        'txtLeft
        '
        Me.txtLeft.AutoSize = False
        Me.txtLeft.Name = "txtLeft"
        Me.txtLeft.Size = New System.Drawing.Size(50, 21)
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.AutoSize = False
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(20, 25)
        '
        'ToolStripLabel8
        '
        Me.ToolStripLabel8.AutoToolTip = True
        Me.ToolStripLabel8.Name = "ToolStripLabel8"
        Me.ToolStripLabel8.Size = New System.Drawing.Size(63, 22)
        Me.ToolStripLabel8.Text = "Top margin "
        Me.ToolStripLabel8.ToolTipText = "Top margin in hundreths of inch "
        '
        'txtTop
        '
        Me.txtTop.AutoSize = False
        Me.txtTop.Name = "txtTop"
        Me.txtTop.Size = New System.Drawing.Size(50, 21)
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.AutoSize = False
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(20, 25)
        '
        'ToolStripLabel9
        '
        Me.ToolStripLabel9.AutoToolTip = True
        Me.ToolStripLabel9.Name = "ToolStripLabel9"
        Me.ToolStripLabel9.Size = New System.Drawing.Size(71, 22)
        Me.ToolStripLabel9.Text = " Print copies  "
        Me.ToolStripLabel9.ToolTipText = "Top margin in hundreths of inch "
        '
        'cmbPrintCopies
        '
        Me.cmbPrintCopies.AutoSize = False
        Me.cmbPrintCopies.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbPrintCopies.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10"})
        Me.cmbPrintCopies.Name = "cmbPrintCopies"
        Me.cmbPrintCopies.Size = New System.Drawing.Size(55, 21)
        '
        'ToolStrip2
        '
        Me.ToolStrip2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel4, Me.ToolStripSeparator2, Me.btnPrintBarcode, Me.ToolStripSeparator4, Me.btnPrintBarcodePreview, Me.ToolStripSeparator5, Me.btnBarcodeFile})
        Me.ToolStrip2.Location = New System.Drawing.Point(3, 76)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(898, 25)
        Me.ToolStrip2.TabIndex = 160
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'ToolStripLabel4
        '
        Me.ToolStripLabel4.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.ToolStripLabel4.Name = "ToolStripLabel4"
        Me.ToolStripLabel4.Size = New System.Drawing.Size(87, 22)
        Me.ToolStripLabel4.Text = "    Save Barcode"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.AutoSize = False
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(25, 25)
        '
        'btnPrintBarcode
        '
        Me.btnPrintBarcode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPrintBarcode.Image = CType(resources.GetObject("btnPrintBarcode.Image"), System.Drawing.Image)
        Me.btnPrintBarcode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPrintBarcode.Name = "btnPrintBarcode"
        Me.btnPrintBarcode.Size = New System.Drawing.Size(23, 22)
        Me.btnPrintBarcode.ToolTipText = "Print barcode on label"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.AutoSize = False
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(25, 25)
        '
        'btnPrintBarcodePreview
        '
        Me.btnPrintBarcodePreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPrintBarcodePreview.Image = CType(resources.GetObject("btnPrintBarcodePreview.Image"), System.Drawing.Image)
        Me.btnPrintBarcodePreview.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPrintBarcodePreview.Name = "btnPrintBarcodePreview"
        Me.btnPrintBarcodePreview.Size = New System.Drawing.Size(23, 22)
        Me.btnPrintBarcodePreview.ToolTipText = "Print barcode preview"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.AutoSize = False
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(25, 25)
        '
        'btnBarcodeFile
        '
        Me.btnBarcodeFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnBarcodeFile.Image = CType(resources.GetObject("btnBarcodeFile.Image"), System.Drawing.Image)
        Me.btnBarcodeFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBarcodeFile.Name = "btnBarcodeFile"
        Me.btnBarcodeFile.Size = New System.Drawing.Size(23, 22)
        Me.btnBarcodeFile.ToolTipText = "Save barcode as image"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.ForeColor = System.Drawing.SystemColors.GrayText
        Me.Label31.Location = New System.Drawing.Point(648, 54)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(180, 13)
        Me.Label31.TabIndex = 155
        Me.Label31.Text = "Print Margins in hundredths of a Inch"
        '
        'RadioPortrait
        '
        Me.RadioPortrait.AutoSize = True
        Me.RadioPortrait.Checked = True
        Me.RadioPortrait.Location = New System.Drawing.Point(48, 52)
        Me.RadioPortrait.Name = "RadioPortrait"
        Me.RadioPortrait.Size = New System.Drawing.Size(58, 17)
        Me.RadioPortrait.TabIndex = 150
        Me.RadioPortrait.TabStop = True
        Me.RadioPortrait.Text = "Portrait"
        Me.RadioPortrait.UseVisualStyleBackColor = True
        '
        'RadioLandscape
        '
        Me.RadioLandscape.AutoSize = True
        Me.RadioLandscape.Location = New System.Drawing.Point(136, 52)
        Me.RadioLandscape.Name = "RadioLandscape"
        Me.RadioLandscape.Size = New System.Drawing.Size(78, 17)
        Me.RadioLandscape.TabIndex = 149
        Me.RadioLandscape.Text = "Landscape"
        Me.RadioLandscape.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.txtAdditionalText)
        Me.GroupBox3.Controls.Add(Me.lblBarcodeSymbology)
        Me.GroupBox3.Controls.Add(Me.BarcodeProfessional1)
        Me.GroupBox3.Controls.Add(Me.txtBarcodeData)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Location = New System.Drawing.Point(0, 96)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(912, 240)
        Me.GroupBox3.TabIndex = 21
        Me.GroupBox3.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(32, 126)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Additional Text"
        '
        'txtAdditionalText
        '
        Me.txtAdditionalText.Location = New System.Drawing.Point(32, 144)
        Me.txtAdditionalText.Name = "txtAdditionalText"
        Me.txtAdditionalText.Size = New System.Drawing.Size(184, 20)
        Me.txtAdditionalText.TabIndex = 5
        '
        'lblBarcodeSymbology
        '
        Me.lblBarcodeSymbology.AutoSize = True
        Me.lblBarcodeSymbology.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBarcodeSymbology.ForeColor = System.Drawing.Color.DarkRed
        Me.lblBarcodeSymbology.Location = New System.Drawing.Point(32, 32)
        Me.lblBarcodeSymbology.Name = "lblBarcodeSymbology"
        Me.lblBarcodeSymbology.Size = New System.Drawing.Size(116, 15)
        Me.lblBarcodeSymbology.TabIndex = 4
        Me.lblBarcodeSymbology.Text = "Barcode Symbology"
        '
        'BarcodeProfessional1
        '
        Me.BarcodeProfessional1.BackColor = System.Drawing.Color.White
        Me.BarcodeProfessional1.Code = "123456789"
        Me.BarcodeProfessional1.ForeColor = System.Drawing.Color.Black
        Me.BarcodeProfessional1.Location = New System.Drawing.Point(256, 88)
        Me.BarcodeProfessional1.Name = "BarcodeProfessional1"
        Me.BarcodeProfessional1.Size = New System.Drawing.Size(129, 50)
        Me.BarcodeProfessional1.Symbology = CType(5, Neodynamic.WinControls.BarcodeProfessional.Symbology)
        Me.BarcodeProfessional1.TabIndex = 3
        '
        'txtBarcodeData
        '
        Me.txtBarcodeData.Location = New System.Drawing.Point(32, 88)
        Me.txtBarcodeData.Name = "txtBarcodeData"
        Me.txtBarcodeData.Size = New System.Drawing.Size(184, 20)
        Me.txtBarcodeData.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(32, 72)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(86, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Value to Encode"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(920, 24)
        Me.MenuStrip1.TabIndex = 28
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem1, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'FileToolStripMenuItem1
        '
        Me.FileToolStripMenuItem1.Name = "FileToolStripMenuItem1"
        Me.FileToolStripMenuItem1.Size = New System.Drawing.Size(100, 22)
        Me.FileToolStripMenuItem1.Text = "Close"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(100, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContentsToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(41, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'ContentsToolStripMenuItem
        '
        Me.ContentsToolStripMenuItem.Name = "ContentsToolStripMenuItem"
        Me.ContentsToolStripMenuItem.Size = New System.Drawing.Size(116, 22)
        Me.ContentsToolStripMenuItem.Text = "Contents"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel2, Me.txtFindItem, Me.cmdFindItem, Me.cmdInvSearch1, Me.cmdClear, Me.PrintToolStripButton, Me.ToolStripButtonCancel, Me.cmdOK, Me.ToolStripSeparator1, Me.ToolStripLabel1, Me.cmbTarget, Me.ToolStripLabel3, Me.HelpToolStripButton, Me.cmbAttributeValues, Me.ToolStripSeparator3})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(920, 25)
        Me.ToolStrip1.TabIndex = 167
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(63, 22)
        Me.ToolStripLabel2.Text = "          Find  "
        '
        'txtFindItem
        '
        Me.txtFindItem.AutoSize = False
        Me.txtFindItem.Name = "txtFindItem"
        Me.txtFindItem.Size = New System.Drawing.Size(150, 21)
        '
        'cmdFindItem
        '
        Me.cmdFindItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdFindItem.Image = CType(resources.GetObject("cmdFindItem.Image"), System.Drawing.Image)
        Me.cmdFindItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdFindItem.Name = "cmdFindItem"
        Me.cmdFindItem.Size = New System.Drawing.Size(23, 22)
        Me.cmdFindItem.Tag = ""
        Me.cmdFindItem.ToolTipText = "Find"
        '
        'cmdInvSearch1
        '
        Me.cmdInvSearch1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdInvSearch1.Image = CType(resources.GetObject("cmdInvSearch1.Image"), System.Drawing.Image)
        Me.cmdInvSearch1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdInvSearch1.Name = "cmdInvSearch1"
        Me.cmdInvSearch1.Size = New System.Drawing.Size(23, 22)
        Me.cmdInvSearch1.Tag = "Find Next"
        Me.cmdInvSearch1.ToolTipText = "Find Next 10"
        '
        'cmdClear
        '
        Me.cmdClear.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdClear.Image = CType(resources.GetObject("cmdClear.Image"), System.Drawing.Image)
        Me.cmdClear.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdClear.Name = "cmdClear"
        Me.cmdClear.Size = New System.Drawing.Size(23, 22)
        Me.cmdClear.Tag = ""
        Me.cmdClear.ToolTipText = "Clear"
        '
        'PrintToolStripButton
        '
        Me.PrintToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PrintToolStripButton.Image = CType(resources.GetObject("PrintToolStripButton.Image"), System.Drawing.Image)
        Me.PrintToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintToolStripButton.Name = "PrintToolStripButton"
        Me.PrintToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.PrintToolStripButton.Text = "&Print"
        Me.PrintToolStripButton.ToolTipText = "Print Search Results"
        '
        'ToolStripButtonCancel
        '
        Me.ToolStripButtonCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonCancel.Image = CType(resources.GetObject("ToolStripButtonCancel.Image"), System.Drawing.Image)
        Me.ToolStripButtonCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonCancel.Name = "ToolStripButtonCancel"
        Me.ToolStripButtonCancel.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButtonCancel.Text = "Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(23, 22)
        Me.cmdOK.Text = "ToolStripButton1"
        Me.cmdOK.ToolTipText = "OK "
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.AutoSize = False
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(20, 25)
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(71, 22)
        Me.ToolStripLabel1.Text = "   Select Filter"
        '
        'cmbTarget
        '
        Me.cmbTarget.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbTarget.Items.AddRange(New Object() {"Category", "Material", "Bill of Material", "Build Buy", "NonStock", "ItemIndex", "Discontinued"})
        Me.cmbTarget.Name = "cmbTarget"
        Me.cmbTarget.Size = New System.Drawing.Size(175, 25)
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(57, 22)
        Me.ToolStripLabel3.Text = "      Range"
        '
        'HelpToolStripButton
        '
        Me.HelpToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.HelpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HelpToolStripButton.Image = CType(resources.GetObject("HelpToolStripButton.Image"), System.Drawing.Image)
        Me.HelpToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.HelpToolStripButton.Name = "HelpToolStripButton"
        Me.HelpToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.HelpToolStripButton.Text = "He&lp"
        '
        'cmbAttributeValues
        '
        Me.cmbAttributeValues.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbAttributeValues.Items.AddRange(New Object() {"Category", "Material", "Bill of Material", "Build Buy", "NonStock", "ItemIndex"})
        Me.cmbAttributeValues.Name = "cmbAttributeValues"
        Me.cmbAttributeValues.Size = New System.Drawing.Size(175, 25)
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.AutoSize = False
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(23, 25)
        '
        'frmInvSearch1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(920, 522)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmInvSearch1"
        Me.Text = "Inventory Product Search"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ToolStrip4.ResumeLayout(False)
        Me.ToolStrip4.PerformLayout()
        Me.ToolStripBarCodeSettings.ResumeLayout(False)
        Me.ToolStripBarCodeSettings.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
