<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmcuContractsDLG
#Region "Windows Form Designer generated code "
    Inherits System.Windows.Forms.Form

    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblImportRecordsStatus As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripDropDownButton2 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Public dtRecords As New DataTable
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents ToolStrip3 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnAdditionalSearch As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents HelpToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnUpdateContract As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDeleteContract As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnNewcontract As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnAddNewItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents DateTimeEffectiveTill As System.Windows.Forms.DateTimePicker
    Friend WithEvents DateTimeEffectiveFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents dgCurrentContracts As System.Windows.Forms.DataGrid
    Friend WithEvents lblSelectedContract As System.Windows.Forms.Label
    Friend WithEvents txtSelectedContractNo As System.Windows.Forms.TextBox
    Friend WithEvents lblMinQty As System.Windows.Forms.Label
    Friend WithEvents txtMinQty As System.Windows.Forms.TextBox
    Friend WithEvents lblEffectiveFrom As System.Windows.Forms.Label
    Friend WithEvents txtEffectiveFrom As System.Windows.Forms.TextBox
    Friend WithEvents lblEffectiveTill As System.Windows.Forms.Label
    Friend WithEvents txtEffectiveTill As System.Windows.Forms.TextBox
    Friend WithEvents cmbContractStatus As System.Windows.Forms.ComboBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents txtUnitPrice As System.Windows.Forms.TextBox
    Friend WithEvents lblUnitPrice As System.Windows.Forms.Label
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents lblNotes As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents txtLeadtime As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Public WithEvents bmbSelectContract As System.Windows.Forms.BindingManagerBase
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents lblImportStatus As System.Windows.Forms.Label
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripImport As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel12 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents txtWorkSheetName As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnSaveNewItems As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdDeleteAllContracts As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnremoveImport As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents lblRow As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblNewItem As System.Windows.Forms.ToolStripLabel
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmcuContractsDLG))
        Me.DateTimeEffectiveTill = New System.Windows.Forms.DateTimePicker
        Me.DateTimeEffectiveFrom = New System.Windows.Forms.DateTimePicker
        Me.dgCurrentContracts = New System.Windows.Forms.DataGrid
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.lblSelectedContract = New System.Windows.Forms.Label
        Me.txtSelectedContractNo = New System.Windows.Forms.TextBox
        Me.lblMinQty = New System.Windows.Forms.Label
        Me.txtMinQty = New System.Windows.Forms.TextBox
        Me.lblEffectiveFrom = New System.Windows.Forms.Label
        Me.txtEffectiveFrom = New System.Windows.Forms.TextBox
        Me.lblEffectiveTill = New System.Windows.Forms.Label
        Me.txtEffectiveTill = New System.Windows.Forms.TextBox
        Me.cmbContractStatus = New System.Windows.Forms.ComboBox
        Me.lblStatus = New System.Windows.Forms.Label
        Me.txtUnitPrice = New System.Windows.Forms.TextBox
        Me.lblUnitPrice = New System.Windows.Forms.Label
        Me.txtNotes = New System.Windows.Forms.TextBox
        Me.lblNotes = New System.Windows.Forms.Label
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.txtLeadtime = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblImportStatus = New System.Windows.Forms.Label
        Me.ToolStripImport = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel
        Me.btnSaveNewItems = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.btnremoveImport = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripDropDownButton2 = New System.Windows.Forms.ToolStripDropDownButton
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripLabel12 = New System.Windows.Forms.ToolStripLabel
        Me.txtWorkSheetName = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.cmdDeleteAllContracts = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.lblImportRecordsStatus = New System.Windows.Forms.ToolStripLabel
        Me.ToolStrip3 = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel
        Me.lblRow = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.btnPrevious = New System.Windows.Forms.ToolStripButton
        Me.btnNext = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator
        Me.btnUpdateContract = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.btnDeleteContract = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.btnOK = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator
        Me.HelpToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator
        Me.btnAddNewItem = New System.Windows.Forms.ToolStripButton
        Me.btnAdditionalSearch = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
        Me.btnNewcontract = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator
        Me.lblNewItem = New System.Windows.Forms.ToolStripLabel
        CType(Me.dgCurrentContracts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.ToolStripImport.SuspendLayout()
        Me.ToolStrip3.SuspendLayout()
        Me.SuspendLayout()
        '
        'DateTimeEffectiveTill
        '
        Me.DateTimeEffectiveTill.Location = New System.Drawing.Point(416, 72)
        Me.DateTimeEffectiveTill.Name = "DateTimeEffectiveTill"
        Me.DateTimeEffectiveTill.Size = New System.Drawing.Size(144, 20)
        Me.DateTimeEffectiveTill.TabIndex = 150
        '
        'DateTimeEffectiveFrom
        '
        Me.DateTimeEffectiveFrom.Location = New System.Drawing.Point(56, 72)
        Me.DateTimeEffectiveFrom.Name = "DateTimeEffectiveFrom"
        Me.DateTimeEffectiveFrom.Size = New System.Drawing.Size(144, 20)
        Me.DateTimeEffectiveFrom.TabIndex = 151
        '
        'dgCurrentContracts
        '
        Me.dgCurrentContracts.AllowSorting = False
        Me.dgCurrentContracts.AlternatingBackColor = System.Drawing.Color.AliceBlue
        Me.dgCurrentContracts.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgCurrentContracts.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.dgCurrentContracts.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgCurrentContracts.CaptionForeColor = System.Drawing.SystemColors.Desktop
        Me.dgCurrentContracts.CaptionText = "Contracts for Supply:"
        Me.dgCurrentContracts.ContextMenu = Me.ContextMenu1
        Me.dgCurrentContracts.DataMember = ""
        Me.dgCurrentContracts.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgCurrentContracts.Location = New System.Drawing.Point(8, 8)
        Me.dgCurrentContracts.Name = "dgCurrentContracts"
        Me.dgCurrentContracts.PreferredColumnWidth = 85
        Me.dgCurrentContracts.ReadOnly = True
        Me.dgCurrentContracts.SelectionBackColor = System.Drawing.Color.Cornsilk
        Me.dgCurrentContracts.SelectionForeColor = System.Drawing.SystemColors.ControlText
        Me.dgCurrentContracts.Size = New System.Drawing.Size(944, 288)
        Me.dgCurrentContracts.TabIndex = 144
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.Text = "Copy to clipboard"
        '
        'lblSelectedContract
        '
        Me.lblSelectedContract.AutoSize = True
        Me.lblSelectedContract.Location = New System.Drawing.Point(16, 15)
        Me.lblSelectedContract.Name = "lblSelectedContract"
        Me.lblSelectedContract.Size = New System.Drawing.Size(134, 13)
        Me.lblSelectedContract.TabIndex = 145
        Me.lblSelectedContract.Text = "Customer No - Contract No"
        '
        'txtSelectedContractNo
        '
        Me.txtSelectedContractNo.BackColor = System.Drawing.Color.PaleGreen
        Me.txtSelectedContractNo.Location = New System.Drawing.Point(16, 32)
        Me.txtSelectedContractNo.Name = "txtSelectedContractNo"
        Me.txtSelectedContractNo.Size = New System.Drawing.Size(168, 20)
        Me.txtSelectedContractNo.TabIndex = 0
        '
        'lblMinQty
        '
        Me.lblMinQty.Location = New System.Drawing.Point(456, 16)
        Me.lblMinQty.Name = "lblMinQty"
        Me.lblMinQty.Size = New System.Drawing.Size(56, 16)
        Me.lblMinQty.TabIndex = 146
        Me.lblMinQty.Text = "Min. Qty"
        '
        'txtMinQty
        '
        Me.txtMinQty.Location = New System.Drawing.Point(456, 32)
        Me.txtMinQty.Name = "txtMinQty"
        Me.txtMinQty.Size = New System.Drawing.Size(120, 20)
        Me.txtMinQty.TabIndex = 5
        '
        'lblEffectiveFrom
        '
        Me.lblEffectiveFrom.Location = New System.Drawing.Point(16, 56)
        Me.lblEffectiveFrom.Name = "lblEffectiveFrom"
        Me.lblEffectiveFrom.Size = New System.Drawing.Size(136, 16)
        Me.lblEffectiveFrom.TabIndex = 149
        Me.lblEffectiveFrom.Text = "Effective From *"
        '
        'txtEffectiveFrom
        '
        Me.txtEffectiveFrom.BackColor = System.Drawing.SystemColors.Window
        Me.txtEffectiveFrom.Location = New System.Drawing.Point(16, 72)
        Me.txtEffectiveFrom.Name = "txtEffectiveFrom"
        Me.txtEffectiveFrom.ReadOnly = True
        Me.txtEffectiveFrom.Size = New System.Drawing.Size(168, 20)
        Me.txtEffectiveFrom.TabIndex = 1
        '
        'lblEffectiveTill
        '
        Me.lblEffectiveTill.Location = New System.Drawing.Point(320, 56)
        Me.lblEffectiveTill.Name = "lblEffectiveTill"
        Me.lblEffectiveTill.Size = New System.Drawing.Size(88, 16)
        Me.lblEffectiveTill.TabIndex = 153
        Me.lblEffectiveTill.Text = "Effective Till"
        '
        'txtEffectiveTill
        '
        Me.txtEffectiveTill.BackColor = System.Drawing.SystemColors.Window
        Me.txtEffectiveTill.Location = New System.Drawing.Point(320, 72)
        Me.txtEffectiveTill.Name = "txtEffectiveTill"
        Me.txtEffectiveTill.Size = New System.Drawing.Size(160, 20)
        Me.txtEffectiveTill.TabIndex = 3
        '
        'cmbContractStatus
        '
        Me.cmbContractStatus.BackColor = System.Drawing.Color.PaleGreen
        Me.cmbContractStatus.Items.AddRange(New Object() {"Active", "InActive"})
        Me.cmbContractStatus.Location = New System.Drawing.Point(320, 32)
        Me.cmbContractStatus.Name = "cmbContractStatus"
        Me.cmbContractStatus.Size = New System.Drawing.Size(120, 21)
        Me.cmbContractStatus.TabIndex = 7
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(320, 15)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(44, 13)
        Me.lblStatus.TabIndex = 154
        Me.lblStatus.Text = "Status *"
        '
        'txtUnitPrice
        '
        Me.txtUnitPrice.BackColor = System.Drawing.Color.PaleGreen
        Me.txtUnitPrice.Location = New System.Drawing.Point(200, 32)
        Me.txtUnitPrice.Name = "txtUnitPrice"
        Me.txtUnitPrice.Size = New System.Drawing.Size(104, 20)
        Me.txtUnitPrice.TabIndex = 0
        '
        'lblUnitPrice
        '
        Me.lblUnitPrice.AutoSize = True
        Me.lblUnitPrice.Location = New System.Drawing.Point(200, 16)
        Me.lblUnitPrice.Name = "lblUnitPrice"
        Me.lblUnitPrice.Size = New System.Drawing.Size(53, 13)
        Me.lblUnitPrice.TabIndex = 155
        Me.lblUnitPrice.Text = "Unit Price"
        '
        'txtNotes
        '
        Me.txtNotes.Location = New System.Drawing.Point(592, 32)
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(336, 20)
        Me.txtNotes.TabIndex = 9
        '
        'lblNotes
        '
        Me.lblNotes.AutoSize = True
        Me.lblNotes.Location = New System.Drawing.Point(592, 16)
        Me.lblNotes.Name = "lblNotes"
        Me.lblNotes.Size = New System.Drawing.Size(35, 13)
        Me.lblNotes.TabIndex = 157
        Me.lblNotes.Text = "Notes"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(0, 0)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(100, 20)
        Me.TextBox1.TabIndex = 0
        Me.TextBox1.Text = "TextBox1"
        '
        'txtLeadtime
        '
        Me.txtLeadtime.Location = New System.Drawing.Point(200, 72)
        Me.txtLeadtime.Name = "txtLeadtime"
        Me.txtLeadtime.Size = New System.Drawing.Size(104, 20)
        Me.txtLeadtime.TabIndex = 8
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(200, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 16)
        Me.Label2.TabIndex = 162
        Me.Label2.Text = "Leadtime *"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.DateTimeEffectiveFrom)
        Me.GroupBox1.Controls.Add(Me.DateTimeEffectiveTill)
        Me.GroupBox1.Controls.Add(Me.lblEffectiveFrom)
        Me.GroupBox1.Controls.Add(Me.txtEffectiveFrom)
        Me.GroupBox1.Controls.Add(Me.lblStatus)
        Me.GroupBox1.Controls.Add(Me.txtEffectiveTill)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.lblSelectedContract)
        Me.GroupBox1.Controls.Add(Me.lblEffectiveTill)
        Me.GroupBox1.Controls.Add(Me.cmbContractStatus)
        Me.GroupBox1.Controls.Add(Me.txtUnitPrice)
        Me.GroupBox1.Controls.Add(Me.txtSelectedContractNo)
        Me.GroupBox1.Controls.Add(Me.lblUnitPrice)
        Me.GroupBox1.Controls.Add(Me.txtLeadtime)
        Me.GroupBox1.Controls.Add(Me.lblMinQty)
        Me.GroupBox1.Controls.Add(Me.txtNotes)
        Me.GroupBox1.Controls.Add(Me.txtMinQty)
        Me.GroupBox1.Controls.Add(Me.lblNotes)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(936, 100)
        Me.GroupBox1.TabIndex = 163
        Me.GroupBox1.TabStop = False
        '
        'TabControl1
        '
        Me.TabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(8, 304)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(944, 132)
        Me.TabControl1.TabIndex = 163
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(936, 103)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Item Contract Management"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(936, 103)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Import Contracts"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.lblImportStatus)
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(936, 100)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(247, 13)
        Me.Label3.TabIndex = 35
        Me.Label3.Text = "Set import defaults * before loading file into preview"
        '
        'lblImportStatus
        '
        Me.lblImportStatus.AutoSize = True
        Me.lblImportStatus.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblImportStatus.Location = New System.Drawing.Point(16, 16)
        Me.lblImportStatus.Name = "lblImportStatus"
        Me.lblImportStatus.Size = New System.Drawing.Size(94, 13)
        Me.lblImportStatus.TabIndex = 30
        Me.lblImportStatus.Text = "Import Error Status"
        '
        'ToolStripImport
        '
        Me.ToolStripImport.AutoSize = False
        Me.ToolStripImport.BackColor = System.Drawing.Color.Bisque
        Me.ToolStripImport.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStripImport.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripImport.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel2, Me.btnSaveNewItems, Me.ToolStripSeparator7, Me.btnremoveImport, Me.ToolStripSeparator8, Me.ToolStripDropDownButton1, Me.ToolStripSeparator11, Me.ToolStripDropDownButton2, Me.ToolStripLabel12, Me.txtWorkSheetName, Me.ToolStripSeparator6, Me.cmdDeleteAllContracts, Me.ToolStripSeparator5, Me.lblImportRecordsStatus})
        Me.ToolStripImport.Location = New System.Drawing.Point(0, 404)
        Me.ToolStripImport.Name = "ToolStripImport"
        Me.ToolStripImport.Size = New System.Drawing.Size(961, 28)
        Me.ToolStripImport.TabIndex = 206
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.AutoSize = False
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(20, 23)
        '
        'btnSaveNewItems
        '
        Me.btnSaveNewItems.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSaveNewItems.Image = CType(resources.GetObject("btnSaveNewItems.Image"), System.Drawing.Image)
        Me.btnSaveNewItems.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSaveNewItems.Name = "btnSaveNewItems"
        Me.btnSaveNewItems.Size = New System.Drawing.Size(23, 25)
        Me.btnSaveNewItems.ToolTipText = "Save preview as new records"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.AutoSize = False
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(30, 25)
        '
        'btnremoveImport
        '
        Me.btnremoveImport.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnremoveImport.Image = CType(resources.GetObject("btnremoveImport.Image"), System.Drawing.Image)
        Me.btnremoveImport.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnremoveImport.Name = "btnremoveImport"
        Me.btnremoveImport.Size = New System.Drawing.Size(23, 25)
        Me.btnremoveImport.Text = "ToolStripButton1"
        Me.btnremoveImport.ToolTipText = "Remove preview record"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.AutoSize = False
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(30, 25)
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1})
        Me.ToolStripDropDownButton1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToolStripDropDownButton1.Image = CType(resources.GetObject("ToolStripDropDownButton1.Image"), System.Drawing.Image)
        Me.ToolStripDropDownButton1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ToolStripDropDownButton1.Size = New System.Drawing.Size(84, 25)
        Me.ToolStripDropDownButton1.Text = " Import file"
        Me.ToolStripDropDownButton1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolStripDropDownButton1.ToolTipText = "Import file into preview"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.AutoToolTip = True
        Me.ToolStripMenuItem1.Image = CType(resources.GetObject("ToolStripMenuItem1.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(384, 22)
        Me.ToolStripMenuItem1.Text = "CSV file (ContractNo, ItemNumber, Description, UnitPrice, MinQty)"
        Me.ToolStripMenuItem1.ToolTipText = "Specify all template columns - see manual for details"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.AutoSize = False
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(30, 25)
        '
        'ToolStripDropDownButton2
        '
        Me.ToolStripDropDownButton2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem2})
        Me.ToolStripDropDownButton2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToolStripDropDownButton2.Image = CType(resources.GetObject("ToolStripDropDownButton2.Image"), System.Drawing.Image)
        Me.ToolStripDropDownButton2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolStripDropDownButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton2.Name = "ToolStripDropDownButton2"
        Me.ToolStripDropDownButton2.Size = New System.Drawing.Size(97, 25)
        Me.ToolStripDropDownButton2.Text = " Import Excel"
        Me.ToolStripDropDownButton2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolStripDropDownButton2.ToolTipText = "Import file into preview"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.AutoToolTip = True
        Me.ToolStripMenuItem2.Image = CType(resources.GetObject("ToolStripMenuItem2.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(383, 22)
        Me.ToolStripMenuItem2.Text = "XLS file (ContractNo, ItemNumber, Description, UnitPrice, MinQty)"
        Me.ToolStripMenuItem2.ToolTipText = "Specify all template columns - see manual for details"
        '
        'ToolStripLabel12
        '
        Me.ToolStripLabel12.AutoToolTip = True
        Me.ToolStripLabel12.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripLabel12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToolStripLabel12.Name = "ToolStripLabel12"
        Me.ToolStripLabel12.Size = New System.Drawing.Size(65, 25)
        Me.ToolStripLabel12.Text = " Worksheet "
        Me.ToolStripLabel12.ToolTipText = "Excel worksheet name"
        '
        'txtWorkSheetName
        '
        Me.txtWorkSheetName.AutoSize = False
        Me.txtWorkSheetName.Name = "txtWorkSheetName"
        Me.txtWorkSheetName.Size = New System.Drawing.Size(125, 21)
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.AutoSize = False
        Me.ToolStripSeparator6.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(30, 25)
        '
        'cmdDeleteAllContracts
        '
        Me.cmdDeleteAllContracts.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdDeleteAllContracts.Image = CType(resources.GetObject("cmdDeleteAllContracts.Image"), System.Drawing.Image)
        Me.cmdDeleteAllContracts.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdDeleteAllContracts.Name = "cmdDeleteAllContracts"
        Me.cmdDeleteAllContracts.Size = New System.Drawing.Size(23, 25)
        Me.cmdDeleteAllContracts.ToolTipText = "Delete all contracts for this customer"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.AutoSize = False
        Me.ToolStripSeparator5.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(30, 25)
        '
        'lblImportRecordsStatus
        '
        Me.lblImportRecordsStatus.AutoToolTip = True
        Me.lblImportRecordsStatus.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblImportRecordsStatus.Name = "lblImportRecordsStatus"
        Me.lblImportRecordsStatus.Size = New System.Drawing.Size(37, 25)
        Me.lblImportRecordsStatus.Text = "Status"
        Me.lblImportRecordsStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblImportRecordsStatus.ToolTipText = "Status"
        '
        'ToolStrip3
        '
        Me.ToolStrip3.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip3.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip3.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel3, Me.lblRow, Me.ToolStripSeparator1, Me.btnPrevious, Me.btnNext, Me.ToolStripSeparator9, Me.btnUpdateContract, Me.ToolStripSeparator3, Me.btnDeleteContract, Me.ToolStripSeparator2, Me.btnOK, Me.ToolStripSeparator12, Me.HelpToolStripButton, Me.ToolStripSeparator14, Me.btnAddNewItem, Me.btnAdditionalSearch, Me.ToolStripSeparator4, Me.ToolStripLabel1, Me.btnNewcontract, Me.ToolStripSeparator10, Me.lblNewItem})
        Me.ToolStrip3.Location = New System.Drawing.Point(0, 432)
        Me.ToolStrip3.Name = "ToolStrip3"
        Me.ToolStrip3.Size = New System.Drawing.Size(961, 26)
        Me.ToolStrip3.TabIndex = 216
        Me.ToolStrip3.Text = "ToolStrip3"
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
        Me.lblRow.ToolTipText = "Contracts Index "
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.AutoSize = False
        Me.ToolStripSeparator1.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(28, 25)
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
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.AutoSize = False
        Me.ToolStripSeparator9.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(28, 25)
        '
        'btnUpdateContract
        '
        Me.btnUpdateContract.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnUpdateContract.Image = CType(resources.GetObject("btnUpdateContract.Image"), System.Drawing.Image)
        Me.btnUpdateContract.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUpdateContract.Name = "btnUpdateContract"
        Me.btnUpdateContract.Size = New System.Drawing.Size(23, 23)
        Me.btnUpdateContract.ToolTipText = "Update selected item-contract"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.AutoSize = False
        Me.ToolStripSeparator3.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(28, 25)
        '
        'btnDeleteContract
        '
        Me.btnDeleteContract.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnDeleteContract.Image = CType(resources.GetObject("btnDeleteContract.Image"), System.Drawing.Image)
        Me.btnDeleteContract.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDeleteContract.Name = "btnDeleteContract"
        Me.btnDeleteContract.Size = New System.Drawing.Size(23, 23)
        Me.btnDeleteContract.ToolTipText = "Delete selected item-contract"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.AutoSize = False
        Me.ToolStripSeparator2.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(28, 25)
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
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.AutoSize = False
        Me.ToolStripSeparator12.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(28, 25)
        '
        'HelpToolStripButton
        '
        Me.HelpToolStripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.HelpToolStripButton.AutoSize = False
        Me.HelpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HelpToolStripButton.Image = CType(resources.GetObject("HelpToolStripButton.Image"), System.Drawing.Image)
        Me.HelpToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.HelpToolStripButton.Name = "HelpToolStripButton"
        Me.HelpToolStripButton.Size = New System.Drawing.Size(30, 23)
        Me.HelpToolStripButton.Text = "He&lp"
        Me.HelpToolStripButton.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripSeparator14.AutoSize = False
        Me.ToolStripSeparator14.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(23, 25)
        '
        'btnAddNewItem
        '
        Me.btnAddNewItem.Image = CType(resources.GetObject("btnAddNewItem.Image"), System.Drawing.Image)
        Me.btnAddNewItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAddNewItem.Name = "btnAddNewItem"
        Me.btnAddNewItem.Size = New System.Drawing.Size(86, 23)
        Me.btnAddNewItem.Text = " Select  Item"
        Me.btnAddNewItem.ToolTipText = "Select Item to create new item-contract"
        '
        'btnAdditionalSearch
        '
        Me.btnAdditionalSearch.AutoSize = False
        Me.btnAdditionalSearch.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnAdditionalSearch.Image = CType(resources.GetObject("btnAdditionalSearch.Image"), System.Drawing.Image)
        Me.btnAdditionalSearch.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAdditionalSearch.Name = "btnAdditionalSearch"
        Me.btnAdditionalSearch.Size = New System.Drawing.Size(25, 23)
        Me.btnAdditionalSearch.ToolTipText = "Additional Item Search"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.AutoSize = False
        Me.ToolStripSeparator4.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(28, 25)
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.AutoSize = False
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(5, 22)
        '
        'btnNewcontract
        '
        Me.btnNewcontract.Image = CType(resources.GetObject("btnNewcontract.Image"), System.Drawing.Image)
        Me.btnNewcontract.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnNewcontract.Name = "btnNewcontract"
        Me.btnNewcontract.Size = New System.Drawing.Size(120, 23)
        Me.btnNewcontract.Text = " Save new contract"
        Me.btnNewcontract.ToolTipText = "Enter new item-contract details and save"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.AutoSize = False
        Me.ToolStripSeparator10.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(28, 25)
        '
        'lblNewItem
        '
        Me.lblNewItem.ForeColor = System.Drawing.Color.DarkRed
        Me.lblNewItem.Name = "lblNewItem"
        Me.lblNewItem.Size = New System.Drawing.Size(55, 23)
        Me.lblNewItem.Text = "New Item:"
        Me.lblNewItem.ToolTipText = "New Item"
        '
        'frmcuContractsDLG
        '
        Me.ClientSize = New System.Drawing.Size(961, 458)
        Me.Controls.Add(Me.ToolStripImport)
        Me.Controls.Add(Me.ToolStrip3)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.dgCurrentContracts)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmcuContractsDLG"
        Me.Text = "Customer Contracts"
        CType(Me.dgCurrentContracts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ToolStripImport.ResumeLayout(False)
        Me.ToolStripImport.PerformLayout()
        Me.ToolStrip3.ResumeLayout(False)
        Me.ToolStrip3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region


End Class
