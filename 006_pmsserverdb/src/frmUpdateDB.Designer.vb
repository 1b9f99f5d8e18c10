Imports System.Data.SqlClient
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdateDB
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUpdateDB))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmbdbVersions = New System.Windows.Forms.ComboBox()
        Me.lblprevDatabase = New System.Windows.Forms.Label()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmdDetachCurrentDB = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblPreviousVersion = New System.Windows.Forms.Label()
        Me.cmdPrevVerRunUpdate = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtUpdateStatus = New System.Windows.Forms.TextBox()
        Me.lblrsStatus = New System.Windows.Forms.Label()
        Me.cmdSelectPrevVerDB = New System.Windows.Forms.Button()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.txtCopyStatus = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cmdStartdbCopy = New System.Windows.Forms.Button()
        Me.chkCopyWithData = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtNewDatabaseName = New System.Windows.Forms.TextBox()
        Me.lblCopyDatabase = New System.Windows.Forms.Label()
        Me.cmdSelectCopyDatabase = New System.Windows.Forms.Button()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(787, 24)
        Me.MenuStrip1.TabIndex = 0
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
        'cmbdbVersions
        '
        Me.cmbdbVersions.AutoCompleteCustomSource.AddRange(New String() {"Inventory and Production Pro v2_8"})
        Me.cmbdbVersions.BackColor = System.Drawing.Color.Yellow
        Me.cmbdbVersions.FormattingEnabled = True
        Me.cmbdbVersions.Items.AddRange(New Object() {"Version Pro", "Version Standard "})
        Me.cmbdbVersions.Location = New System.Drawing.Point(24, 40)
        Me.cmbdbVersions.Name = "cmbdbVersions"
        Me.cmbdbVersions.Size = New System.Drawing.Size(288, 21)
        Me.cmbdbVersions.TabIndex = 2
        '
        'lblprevDatabase
        '
        Me.lblprevDatabase.AutoSize = True
        Me.lblprevDatabase.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblprevDatabase.Location = New System.Drawing.Point(24, 23)
        Me.lblprevDatabase.Name = "lblprevDatabase"
        Me.lblprevDatabase.Size = New System.Drawing.Size(210, 13)
        Me.lblprevDatabase.TabIndex = 1
        Me.lblprevDatabase.Text = "Select Previous Version - Allowable Imports"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'TabControl1
        '
        Me.TabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(8, 32)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(776, 384)
        Me.TabControl1.TabIndex = 3
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(768, 355)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Update Database"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmdDetachCurrentDB)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.lblPreviousVersion)
        Me.GroupBox2.Controls.Add(Me.lblprevDatabase)
        Me.GroupBox2.Controls.Add(Me.cmdPrevVerRunUpdate)
        Me.GroupBox2.Controls.Add(Me.cmbdbVersions)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.txtUpdateStatus)
        Me.GroupBox2.Controls.Add(Me.lblrsStatus)
        Me.GroupBox2.Controls.Add(Me.cmdSelectPrevVerDB)
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(768, 352)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        '
        'cmdDetachCurrentDB
        '
        Me.cmdDetachCurrentDB.BackColor = System.Drawing.Color.Yellow
        Me.cmdDetachCurrentDB.ForeColor = System.Drawing.SystemColors.Highlight
        Me.cmdDetachCurrentDB.Location = New System.Drawing.Point(632, 112)
        Me.cmdDetachCurrentDB.Name = "cmdDetachCurrentDB"
        Me.cmdDetachCurrentDB.Size = New System.Drawing.Size(104, 18)
        Me.cmdDetachCurrentDB.TabIndex = 35
        Me.cmdDetachCurrentDB.Text = "Detach Current DB"
        Me.cmdDetachCurrentDB.UseVisualStyleBackColor = False
        Me.cmdDetachCurrentDB.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.Label2.Location = New System.Drawing.Point(487, 192)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(205, 13)
        Me.Label2.TabIndex = 34
        Me.Label2.Text = "Data in target database will be overwritten"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.Label1.Location = New System.Drawing.Point(487, 220)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(249, 13)
        Me.Label1.TabIndex = 33
        Me.Label1.Text = "This may take a few minutes, depending on file size"
        '
        'lblPreviousVersion
        '
        Me.lblPreviousVersion.AutoSize = True
        Me.lblPreviousVersion.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblPreviousVersion.Location = New System.Drawing.Point(24, 152)
        Me.lblPreviousVersion.Name = "lblPreviousVersion"
        Me.lblPreviousVersion.Size = New System.Drawing.Size(86, 13)
        Me.lblPreviousVersion.TabIndex = 31
        Me.lblPreviousVersion.Text = "Previous Version"
        '
        'cmdPrevVerRunUpdate
        '
        Me.cmdPrevVerRunUpdate.BackColor = System.Drawing.Color.SteelBlue
        Me.cmdPrevVerRunUpdate.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.cmdPrevVerRunUpdate.Location = New System.Drawing.Point(24, 216)
        Me.cmdPrevVerRunUpdate.Name = "cmdPrevVerRunUpdate"
        Me.cmdPrevVerRunUpdate.Size = New System.Drawing.Size(88, 20)
        Me.cmdPrevVerRunUpdate.TabIndex = 30
        Me.cmdPrevVerRunUpdate.Text = "Start"
        Me.cmdPrevVerRunUpdate.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.Label3.Location = New System.Drawing.Point(16, 192)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(164, 13)
        Me.Label3.TabIndex = 29
        Me.Label3.Text = "2. Run Database Import Function"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.Label7.Location = New System.Drawing.Point(16, 88)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(153, 13)
        Me.Label7.TabIndex = 28
        Me.Label7.Text = "1. Select Previous Version File "
        '
        'txtUpdateStatus
        '
        Me.txtUpdateStatus.Location = New System.Drawing.Point(24, 272)
        Me.txtUpdateStatus.Multiline = True
        Me.txtUpdateStatus.Name = "txtUpdateStatus"
        Me.txtUpdateStatus.Size = New System.Drawing.Size(712, 48)
        Me.txtUpdateStatus.TabIndex = 23
        '
        'lblrsStatus
        '
        Me.lblrsStatus.AutoSize = True
        Me.lblrsStatus.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblrsStatus.Location = New System.Drawing.Point(24, 256)
        Me.lblrsStatus.Name = "lblrsStatus"
        Me.lblrsStatus.Size = New System.Drawing.Size(37, 13)
        Me.lblrsStatus.TabIndex = 22
        Me.lblrsStatus.Text = "Status"
        '
        'cmdSelectPrevVerDB
        '
        Me.cmdSelectPrevVerDB.BackColor = System.Drawing.Color.Linen
        Me.cmdSelectPrevVerDB.ForeColor = System.Drawing.SystemColors.Highlight
        Me.cmdSelectPrevVerDB.Location = New System.Drawing.Point(24, 112)
        Me.cmdSelectPrevVerDB.Name = "cmdSelectPrevVerDB"
        Me.cmdSelectPrevVerDB.Size = New System.Drawing.Size(88, 20)
        Me.cmdSelectPrevVerDB.TabIndex = 19
        Me.cmdSelectPrevVerDB.Text = "Select"
        Me.cmdSelectPrevVerDB.UseVisualStyleBackColor = False
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GroupBox3)
        Me.TabPage3.Location = New System.Drawing.Point(4, 25)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(768, 355)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Database Copy"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.txtCopyStatus)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.cmdStartdbCopy)
        Me.GroupBox3.Controls.Add(Me.chkCopyWithData)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.txtNewDatabaseName)
        Me.GroupBox3.Controls.Add(Me.lblCopyDatabase)
        Me.GroupBox3.Controls.Add(Me.cmdSelectCopyDatabase)
        Me.GroupBox3.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(768, 352)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        '
        'txtCopyStatus
        '
        Me.txtCopyStatus.Location = New System.Drawing.Point(24, 184)
        Me.txtCopyStatus.Multiline = True
        Me.txtCopyStatus.Name = "txtCopyStatus"
        Me.txtCopyStatus.Size = New System.Drawing.Size(712, 48)
        Me.txtCopyStatus.TabIndex = 27
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ForeColor = System.Drawing.SystemColors.Highlight
        Me.Label8.Location = New System.Drawing.Point(24, 168)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(37, 13)
        Me.Label8.TabIndex = 26
        Me.Label8.Text = "Status"
        '
        'cmdStartdbCopy
        '
        Me.cmdStartdbCopy.BackColor = System.Drawing.Color.SteelBlue
        Me.cmdStartdbCopy.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.cmdStartdbCopy.Location = New System.Drawing.Point(104, 112)
        Me.cmdStartdbCopy.Name = "cmdStartdbCopy"
        Me.cmdStartdbCopy.Size = New System.Drawing.Size(80, 20)
        Me.cmdStartdbCopy.TabIndex = 25
        Me.cmdStartdbCopy.Text = "Start"
        Me.cmdStartdbCopy.UseVisualStyleBackColor = False
        '
        'chkCopyWithData
        '
        Me.chkCopyWithData.AutoSize = True
        Me.chkCopyWithData.Location = New System.Drawing.Point(272, 40)
        Me.chkCopyWithData.Name = "chkCopyWithData"
        Me.chkCopyWithData.Size = New System.Drawing.Size(98, 17)
        Me.chkCopyWithData.TabIndex = 24
        Me.chkCopyWithData.Text = "Copy with Data"
        Me.chkCopyWithData.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(24, 23)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(109, 13)
        Me.Label6.TabIndex = 23
        Me.Label6.Text = "New Database Name"
        '
        'txtNewDatabaseName
        '
        Me.txtNewDatabaseName.Location = New System.Drawing.Point(24, 40)
        Me.txtNewDatabaseName.Name = "txtNewDatabaseName"
        Me.txtNewDatabaseName.Size = New System.Drawing.Size(224, 20)
        Me.txtNewDatabaseName.TabIndex = 22
        '
        'lblCopyDatabase
        '
        Me.lblCopyDatabase.AutoSize = True
        Me.lblCopyDatabase.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblCopyDatabase.Location = New System.Drawing.Point(24, 88)
        Me.lblCopyDatabase.Name = "lblCopyDatabase"
        Me.lblCopyDatabase.Size = New System.Drawing.Size(93, 13)
        Me.lblCopyDatabase.TabIndex = 21
        Me.lblCopyDatabase.Text = "Source Database:"
        '
        'cmdSelectCopyDatabase
        '
        Me.cmdSelectCopyDatabase.BackColor = System.Drawing.Color.Linen
        Me.cmdSelectCopyDatabase.ForeColor = System.Drawing.SystemColors.Highlight
        Me.cmdSelectCopyDatabase.Location = New System.Drawing.Point(24, 112)
        Me.cmdSelectCopyDatabase.Name = "cmdSelectCopyDatabase"
        Me.cmdSelectCopyDatabase.Size = New System.Drawing.Size(80, 20)
        Me.cmdSelectCopyDatabase.TabIndex = 20
        Me.cmdSelectCopyDatabase.Text = "Select"
        Me.cmdSelectCopyDatabase.UseVisualStyleBackColor = False
        '
        'frmUpdateDB
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(787, 415)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmUpdateDB"
        Me.Text = "Database Update"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblprevDatabase As System.Windows.Forms.Label
    Friend WithEvents cmbdbVersions As System.Windows.Forms.ComboBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtUpdateStatus As System.Windows.Forms.TextBox
    Friend WithEvents lblrsStatus As System.Windows.Forms.Label
    Friend WithEvents cmdSelectPrevVerDB As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cmdPrevVerRunUpdate As System.Windows.Forms.Button
    Friend WithEvents lblPreviousVersion As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents lblCopyDatabase As System.Windows.Forms.Label
    Friend WithEvents cmdSelectCopyDatabase As System.Windows.Forms.Button
    Friend WithEvents cmdStartdbCopy As System.Windows.Forms.Button
    Friend WithEvents chkCopyWithData As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtNewDatabaseName As System.Windows.Forms.TextBox
    Friend WithEvents txtCopyStatus As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmdDetachCurrentDB As System.Windows.Forms.Button
End Class
