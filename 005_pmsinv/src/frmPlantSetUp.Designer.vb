<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPlantSetUp
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cmdNewPlant As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents TabControlPlantDetails As System.Windows.Forms.TabControl
    Friend WithEvents TabPagePlantDetails As System.Windows.Forms.TabPage
    Friend WithEvents TabPageCreateNewPlant As System.Windows.Forms.TabPage
    Friend WithEvents grpCreateNewPlant As System.Windows.Forms.GroupBox
    Friend WithEvents txtNewPlantName As System.Windows.Forms.TextBox
    Friend WithEvents cmbNewPlantType As System.Windows.Forms.ComboBox
    Friend WithEvents lblNewPlantName As System.Windows.Forms.Label
    Friend WithEvents lblNewPlantType As System.Windows.Forms.Label
    Friend WithEvents lblPlantNotes As System.Windows.Forms.Label
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents cmdSave As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbType As System.Windows.Forms.ComboBox
    Friend WithEvents lblCustomerID As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents txtPlantName As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btnFind As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDeletePlant As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblRow As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents grpPlantdetails As System.Windows.Forms.GroupBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPlantSetUp))
        Me.cmdNewPlant = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.TabControlPlantDetails = New System.Windows.Forms.TabControl()
        Me.TabPagePlantDetails = New System.Windows.Forms.TabPage()
        Me.grpPlantdetails = New System.Windows.Forms.GroupBox()
        Me.lblCustomerID = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbType = New System.Windows.Forms.ComboBox()
        Me.lblPlantNotes = New System.Windows.Forms.Label()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.cmdSave = New System.Windows.Forms.Button()
        Me.TabPageCreateNewPlant = New System.Windows.Forms.TabPage()
        Me.grpCreateNewPlant = New System.Windows.Forms.GroupBox()
        Me.lblNewPlantType = New System.Windows.Forms.Label()
        Me.lblNewPlantName = New System.Windows.Forms.Label()
        Me.cmbNewPlantType = New System.Windows.Forms.ComboBox()
        Me.txtNewPlantName = New System.Windows.Forms.TextBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.lblRow = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.txtPlantName = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.btnFind = New System.Windows.Forms.ToolStripButton()
        Me.btnPrevious = New System.Windows.Forms.ToolStripButton()
        Me.btnNext = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnDeletePlant = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnClose = New System.Windows.Forms.ToolStripButton()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControlPlantDetails.SuspendLayout()
        Me.TabPagePlantDetails.SuspendLayout()
        Me.grpPlantdetails.SuspendLayout()
        Me.TabPageCreateNewPlant.SuspendLayout()
        Me.grpCreateNewPlant.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdNewPlant
        '
        Me.cmdNewPlant.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNewPlant.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdNewPlant.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdNewPlant.Image = CType(resources.GetObject("cmdNewPlant.Image"), System.Drawing.Image)
        Me.cmdNewPlant.Location = New System.Drawing.Point(8, 64)
        Me.cmdNewPlant.Name = "cmdNewPlant"
        Me.cmdNewPlant.Size = New System.Drawing.Size(23, 23)
        Me.cmdNewPlant.TabIndex = 2
        Me.cmdNewPlant.UseVisualStyleBackColor = False
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        Me.ErrorProvider1.DataMember = ""
        '
        'TabControlPlantDetails
        '
        Me.TabControlPlantDetails.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControlPlantDetails.Controls.Add(Me.TabPagePlantDetails)
        Me.TabControlPlantDetails.Controls.Add(Me.TabPageCreateNewPlant)
        Me.TabControlPlantDetails.Location = New System.Drawing.Point(0, 56)
        Me.TabControlPlantDetails.Name = "TabControlPlantDetails"
        Me.TabControlPlantDetails.SelectedIndex = 0
        Me.TabControlPlantDetails.Size = New System.Drawing.Size(664, 216)
        Me.TabControlPlantDetails.TabIndex = 102
        '
        'TabPagePlantDetails
        '
        Me.TabPagePlantDetails.Controls.Add(Me.grpPlantdetails)
        Me.TabPagePlantDetails.Location = New System.Drawing.Point(4, 25)
        Me.TabPagePlantDetails.Name = "TabPagePlantDetails"
        Me.TabPagePlantDetails.Size = New System.Drawing.Size(656, 187)
        Me.TabPagePlantDetails.TabIndex = 0
        Me.TabPagePlantDetails.Text = "Details"
        Me.TabPagePlantDetails.UseVisualStyleBackColor = True
        '
        'grpPlantdetails
        '
        Me.grpPlantdetails.Controls.Add(Me.lblCustomerID)
        Me.grpPlantdetails.Controls.Add(Me.Label2)
        Me.grpPlantdetails.Controls.Add(Me.Label1)
        Me.grpPlantdetails.Controls.Add(Me.cmbType)
        Me.grpPlantdetails.Controls.Add(Me.lblPlantNotes)
        Me.grpPlantdetails.Controls.Add(Me.txtNotes)
        Me.grpPlantdetails.Controls.Add(Me.cmdSave)
        Me.grpPlantdetails.Location = New System.Drawing.Point(0, 0)
        Me.grpPlantdetails.Name = "grpPlantdetails"
        Me.grpPlantdetails.Size = New System.Drawing.Size(656, 184)
        Me.grpPlantdetails.TabIndex = 0
        Me.grpPlantdetails.TabStop = False
        '
        'lblCustomerID
        '
        Me.lblCustomerID.AutoSize = True
        Me.lblCustomerID.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblCustomerID.Location = New System.Drawing.Point(352, 22)
        Me.lblCustomerID.Name = "lblCustomerID"
        Me.lblCustomerID.Size = New System.Drawing.Size(13, 13)
        Me.lblCustomerID.TabIndex = 95
        Me.lblCustomerID.Text = "0"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.SystemColors.Desktop
        Me.Label2.Location = New System.Drawing.Point(216, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(129, 13)
        Me.Label2.TabIndex = 94
        Me.Label2.Text = "Consignment Customer ID"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 135)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(192, 16)
        Me.Label1.TabIndex = 93
        Me.Label1.Text = "Type"
        '
        'cmbType
        '
        Me.cmbType.Items.AddRange(New Object() {"Warehouse", "Consignment", "Process"})
        Me.cmbType.Location = New System.Drawing.Point(8, 152)
        Me.cmbType.Name = "cmbType"
        Me.cmbType.Size = New System.Drawing.Size(152, 21)
        Me.cmbType.TabIndex = 92
        '
        'lblPlantNotes
        '
        Me.lblPlantNotes.Location = New System.Drawing.Point(8, 23)
        Me.lblPlantNotes.Name = "lblPlantNotes"
        Me.lblPlantNotes.Size = New System.Drawing.Size(100, 16)
        Me.lblPlantNotes.TabIndex = 91
        Me.lblPlantNotes.Text = "Notes"
        '
        'txtNotes
        '
        Me.txtNotes.Location = New System.Drawing.Point(8, 40)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(640, 88)
        Me.txtNotes.TabIndex = 0
        '
        'cmdSave
        '
        Me.cmdSave.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSave.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdSave.Image = CType(resources.GetObject("cmdSave.Image"), System.Drawing.Image)
        Me.cmdSave.Location = New System.Drawing.Point(608, 16)
        Me.cmdSave.Name = "cmdSave"
        Me.cmdSave.Size = New System.Drawing.Size(23, 23)
        Me.cmdSave.TabIndex = 5
        Me.cmdSave.UseVisualStyleBackColor = False
        '
        'TabPageCreateNewPlant
        '
        Me.TabPageCreateNewPlant.Controls.Add(Me.grpCreateNewPlant)
        Me.TabPageCreateNewPlant.Location = New System.Drawing.Point(4, 25)
        Me.TabPageCreateNewPlant.Name = "TabPageCreateNewPlant"
        Me.TabPageCreateNewPlant.Size = New System.Drawing.Size(656, 187)
        Me.TabPageCreateNewPlant.TabIndex = 1
        Me.TabPageCreateNewPlant.Text = "Create a New Warehouse"
        Me.TabPageCreateNewPlant.UseVisualStyleBackColor = True
        '
        'grpCreateNewPlant
        '
        Me.grpCreateNewPlant.Controls.Add(Me.lblNewPlantType)
        Me.grpCreateNewPlant.Controls.Add(Me.lblNewPlantName)
        Me.grpCreateNewPlant.Controls.Add(Me.cmbNewPlantType)
        Me.grpCreateNewPlant.Controls.Add(Me.txtNewPlantName)
        Me.grpCreateNewPlant.Controls.Add(Me.cmdNewPlant)
        Me.grpCreateNewPlant.Location = New System.Drawing.Point(0, 0)
        Me.grpCreateNewPlant.Name = "grpCreateNewPlant"
        Me.grpCreateNewPlant.Size = New System.Drawing.Size(656, 184)
        Me.grpCreateNewPlant.TabIndex = 0
        Me.grpCreateNewPlant.TabStop = False
        '
        'lblNewPlantType
        '
        Me.lblNewPlantType.Location = New System.Drawing.Point(208, 23)
        Me.lblNewPlantType.Name = "lblNewPlantType"
        Me.lblNewPlantType.Size = New System.Drawing.Size(192, 16)
        Me.lblNewPlantType.TabIndex = 12
        Me.lblNewPlantType.Text = "Type"
        '
        'lblNewPlantName
        '
        Me.lblNewPlantName.Location = New System.Drawing.Point(8, 23)
        Me.lblNewPlantName.Name = "lblNewPlantName"
        Me.lblNewPlantName.Size = New System.Drawing.Size(208, 16)
        Me.lblNewPlantName.TabIndex = 11
        Me.lblNewPlantName.Text = "New Warehouse Name"
        '
        'cmbNewPlantType
        '
        Me.cmbNewPlantType.Items.AddRange(New Object() {"Warehouse", "Consignment", "Process"})
        Me.cmbNewPlantType.Location = New System.Drawing.Point(208, 40)
        Me.cmbNewPlantType.Name = "cmbNewPlantType"
        Me.cmbNewPlantType.Size = New System.Drawing.Size(152, 21)
        Me.cmbNewPlantType.TabIndex = 1
        '
        'txtNewPlantName
        '
        Me.txtNewPlantName.Location = New System.Drawing.Point(8, 40)
        Me.txtNewPlantName.Name = "txtNewPlantName"
        Me.txtNewPlantName.Size = New System.Drawing.Size(184, 20)
        Me.txtNewPlantName.TabIndex = 0
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(666, 24)
        Me.MenuStrip1.TabIndex = 103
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
        'ToolStrip1
        '
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.lblRow, Me.ToolStripLabel2, Me.txtPlantName, Me.ToolStripLabel3, Me.btnFind, Me.btnPrevious, Me.btnNext, Me.ToolStripSeparator2, Me.btnDeletePlant, Me.ToolStripSeparator1, Me.btnClose})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(666, 26)
        Me.ToolStrip1.TabIndex = 115
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.AutoSize = False
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(20, 23)
        '
        'lblRow
        '
        Me.lblRow.AutoToolTip = True
        Me.lblRow.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.lblRow.Name = "lblRow"
        Me.lblRow.Size = New System.Drawing.Size(29, 23)
        Me.lblRow.Text = "Row"
        Me.lblRow.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRow.ToolTipText = "Warehouse index"
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.AutoSize = False
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(5, 22)
        '
        'txtPlantName
        '
        Me.txtPlantName.AutoSize = False
        Me.txtPlantName.AutoToolTip = True
        Me.txtPlantName.Name = "txtPlantName"
        Me.txtPlantName.Size = New System.Drawing.Size(175, 21)
        Me.txtPlantName.ToolTipText = "Warehouse / Plant Name - updateable"
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.AutoSize = False
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(5, 22)
        '
        'btnFind
        '
        Me.btnFind.AutoSize = False
        Me.btnFind.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFind.Image = CType(resources.GetObject("btnFind.Image"), System.Drawing.Image)
        Me.btnFind.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(23, 23)
        Me.btnFind.ToolTipText = "Search Index"
        '
        'btnPrevious
        '
        Me.btnPrevious.AutoSize = False
        Me.btnPrevious.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnPrevious.Image = CType(resources.GetObject("btnPrevious.Image"), System.Drawing.Image)
        Me.btnPrevious.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnPrevious.Name = "btnPrevious"
        Me.btnPrevious.Size = New System.Drawing.Size(23, 23)
        Me.btnPrevious.Text = "ToolStripButton1"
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
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.AutoSize = False
        Me.ToolStripSeparator2.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(23, 25)
        '
        'btnDeletePlant
        '
        Me.btnDeletePlant.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnDeletePlant.Image = CType(resources.GetObject("btnDeletePlant.Image"), System.Drawing.Image)
        Me.btnDeletePlant.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDeletePlant.Name = "btnDeletePlant"
        Me.btnDeletePlant.Size = New System.Drawing.Size(23, 23)
        Me.btnDeletePlant.ToolTipText = "Delete Warehouse - administrator only"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.AutoSize = False
        Me.ToolStripSeparator1.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(23, 25)
        '
        'btnClose
        '
        Me.btnClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(23, 23)
        Me.btnClose.ToolTipText = "OK"
        '
        'frmPlantSetUp
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(666, 271)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.TabControlPlantDetails)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmPlantSetUp"
        Me.Text = "Warehouses -  Plants"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControlPlantDetails.ResumeLayout(False)
        Me.TabPagePlantDetails.ResumeLayout(False)
        Me.grpPlantdetails.ResumeLayout(False)
        Me.grpPlantdetails.PerformLayout()
        Me.TabPageCreateNewPlant.ResumeLayout(False)
        Me.grpCreateNewPlant.ResumeLayout(False)
        Me.grpCreateNewPlant.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
