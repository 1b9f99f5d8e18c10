<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBackup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBackup))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkOverWriteFile = New System.Windows.Forms.CheckBox()
        Me.lbllastBackup = New System.Windows.Forms.Label()
        Me.txtbkStatus = New System.Windows.Forms.TextBox()
        Me.lblbkStatus = New System.Windows.Forms.Label()
        Me.lblbkLoc = New System.Windows.Forms.Label()
        Me.cmdFilePath = New System.Windows.Forms.Button()
        Me.cmdbkDB = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdTimerStop = New System.Windows.Forms.Button()
        Me.lblTimerStatus = New System.Windows.Forms.Label()
        Me.cmdTimerStart = New System.Windows.Forms.Button()
        Me.numTimer = New System.Windows.Forms.NumericUpDown()
        Me.lbltimer = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtRestoreLocation = New System.Windows.Forms.TextBox()
        Me.lblBackupFile = New System.Windows.Forms.Label()
        Me.txtrsStatus = New System.Windows.Forms.TextBox()
        Me.lblUpdateStatus = New System.Windows.Forms.Label()
        Me.cmSelectrs = New System.Windows.Forms.Button()
        Me.cmdrsDB = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.numTimer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkOverWriteFile)
        Me.GroupBox1.Controls.Add(Me.lbllastBackup)
        Me.GroupBox1.Controls.Add(Me.txtbkStatus)
        Me.GroupBox1.Controls.Add(Me.lblbkStatus)
        Me.GroupBox1.Controls.Add(Me.lblbkLoc)
        Me.GroupBox1.Controls.Add(Me.cmdFilePath)
        Me.GroupBox1.Controls.Add(Me.cmdbkDB)
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(760, 368)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'chkOverWriteFile
        '
        Me.chkOverWriteFile.AutoSize = True
        Me.chkOverWriteFile.Location = New System.Drawing.Point(16, 64)
        Me.chkOverWriteFile.Name = "chkOverWriteFile"
        Me.chkOverWriteFile.Size = New System.Drawing.Size(161, 17)
        Me.chkOverWriteFile.TabIndex = 23
        Me.chkOverWriteFile.Text = "Overwrite previous  backups"
        Me.chkOverWriteFile.UseVisualStyleBackColor = True
        '
        'lbllastBackup
        '
        Me.lbllastBackup.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbllastBackup.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lbllastBackup.Location = New System.Drawing.Point(16, 24)
        Me.lbllastBackup.Name = "lbllastBackup"
        Me.lbllastBackup.Size = New System.Drawing.Size(496, 16)
        Me.lbllastBackup.TabIndex = 16
        Me.lbllastBackup.Text = "Last Backup"
        '
        'txtbkStatus
        '
        Me.txtbkStatus.Location = New System.Drawing.Point(16, 152)
        Me.txtbkStatus.Multiline = True
        Me.txtbkStatus.Name = "txtbkStatus"
        Me.txtbkStatus.Size = New System.Drawing.Size(720, 24)
        Me.txtbkStatus.TabIndex = 13
        '
        'lblbkStatus
        '
        Me.lblbkStatus.AutoSize = True
        Me.lblbkStatus.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblbkStatus.Location = New System.Drawing.Point(16, 136)
        Me.lblbkStatus.Name = "lblbkStatus"
        Me.lblbkStatus.Size = New System.Drawing.Size(37, 13)
        Me.lblbkStatus.TabIndex = 12
        Me.lblbkStatus.Text = "Status"
        '
        'lblbkLoc
        '
        Me.lblbkLoc.AutoSize = True
        Me.lblbkLoc.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblbkLoc.Location = New System.Drawing.Point(224, 102)
        Me.lblbkLoc.Name = "lblbkLoc"
        Me.lblbkLoc.Size = New System.Drawing.Size(91, 13)
        Me.lblbkLoc.TabIndex = 8
        Me.lblbkLoc.Text = "Back up Location"
        '
        'cmdFilePath
        '
        Me.cmdFilePath.BackColor = System.Drawing.Color.Linen
        Me.cmdFilePath.ForeColor = System.Drawing.SystemColors.Desktop
        Me.cmdFilePath.Location = New System.Drawing.Point(104, 96)
        Me.cmdFilePath.Name = "cmdFilePath"
        Me.cmdFilePath.Size = New System.Drawing.Size(88, 20)
        Me.cmdFilePath.TabIndex = 7
        Me.cmdFilePath.Text = "FilePath"
        Me.cmdFilePath.UseVisualStyleBackColor = False
        '
        'cmdbkDB
        '
        Me.cmdbkDB.BackColor = System.Drawing.Color.Linen
        Me.cmdbkDB.ForeColor = System.Drawing.SystemColors.Desktop
        Me.cmdbkDB.Location = New System.Drawing.Point(16, 96)
        Me.cmdbkDB.Name = "cmdbkDB"
        Me.cmdbkDB.Size = New System.Drawing.Size(88, 20)
        Me.cmdbkDB.TabIndex = 3
        Me.cmdbkDB.Text = "Start"
        Me.cmdbkDB.UseVisualStyleBackColor = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.cmdTimerStop)
        Me.GroupBox3.Controls.Add(Me.lblTimerStatus)
        Me.GroupBox3.Controls.Add(Me.cmdTimerStart)
        Me.GroupBox3.Controls.Add(Me.numTimer)
        Me.GroupBox3.Controls.Add(Me.lbltimer)
        Me.GroupBox3.Location = New System.Drawing.Point(0, 200)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(760, 168)
        Me.GroupBox3.TabIndex = 24
        Me.GroupBox3.TabStop = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(693, 13)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "To auto create back up files, set backup filepath directory above and select Time" & _
            "r Start and leave this form open. Minimum backup interval 1 hour"
        '
        'cmdTimerStop
        '
        Me.cmdTimerStop.BackColor = System.Drawing.Color.Linen
        Me.cmdTimerStop.ForeColor = System.Drawing.SystemColors.Desktop
        Me.cmdTimerStop.Location = New System.Drawing.Point(104, 96)
        Me.cmdTimerStop.Name = "cmdTimerStop"
        Me.cmdTimerStop.Size = New System.Drawing.Size(88, 20)
        Me.cmdTimerStop.TabIndex = 18
        Me.cmdTimerStop.Text = "Timer Stop"
        Me.cmdTimerStop.UseVisualStyleBackColor = False
        '
        'lblTimerStatus
        '
        Me.lblTimerStatus.AutoSize = True
        Me.lblTimerStatus.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblTimerStatus.Location = New System.Drawing.Point(232, 96)
        Me.lblTimerStatus.Name = "lblTimerStatus"
        Me.lblTimerStatus.Size = New System.Drawing.Size(47, 13)
        Me.lblTimerStatus.TabIndex = 22
        Me.lblTimerStatus.Text = "Stopped"
        '
        'cmdTimerStart
        '
        Me.cmdTimerStart.BackColor = System.Drawing.Color.Linen
        Me.cmdTimerStart.ForeColor = System.Drawing.SystemColors.Desktop
        Me.cmdTimerStart.Location = New System.Drawing.Point(16, 96)
        Me.cmdTimerStart.Name = "cmdTimerStart"
        Me.cmdTimerStart.Size = New System.Drawing.Size(88, 20)
        Me.cmdTimerStart.TabIndex = 17
        Me.cmdTimerStart.Text = "Timer Start"
        Me.cmdTimerStart.UseVisualStyleBackColor = False
        '
        'numTimer
        '
        Me.numTimer.Location = New System.Drawing.Point(16, 72)
        Me.numTimer.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        Me.numTimer.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numTimer.Name = "numTimer"
        Me.numTimer.Size = New System.Drawing.Size(200, 20)
        Me.numTimer.TabIndex = 21
        Me.numTimer.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lbltimer
        '
        Me.lbltimer.AutoSize = True
        Me.lbltimer.Location = New System.Drawing.Point(16, 56)
        Me.lbltimer.Name = "lbltimer"
        Me.lbltimer.Size = New System.Drawing.Size(107, 13)
        Me.lbltimer.TabIndex = 20
        Me.lbltimer.Text = "Timer - Interval in Hrs"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.txtRestoreLocation)
        Me.GroupBox2.Controls.Add(Me.lblBackupFile)
        Me.GroupBox2.Controls.Add(Me.txtrsStatus)
        Me.GroupBox2.Controls.Add(Me.lblUpdateStatus)
        Me.GroupBox2.Controls.Add(Me.cmSelectrs)
        Me.GroupBox2.Controls.Add(Me.cmdrsDB)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(760, 368)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.SystemColors.Highlight
        Me.Label3.Location = New System.Drawing.Point(16, 151)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(104, 13)
        Me.Label3.TabIndex = 17
        Me.Label3.Text = "Restore To Location"
        '
        'txtRestoreLocation
        '
        Me.txtRestoreLocation.Location = New System.Drawing.Point(16, 168)
        Me.txtRestoreLocation.Multiline = True
        Me.txtRestoreLocation.Name = "txtRestoreLocation"
        Me.txtRestoreLocation.Size = New System.Drawing.Size(720, 24)
        Me.txtRestoreLocation.TabIndex = 16
        '
        'lblBackupFile
        '
        Me.lblBackupFile.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblBackupFile.Location = New System.Drawing.Point(16, 56)
        Me.lblBackupFile.Name = "lblBackupFile"
        Me.lblBackupFile.Size = New System.Drawing.Size(720, 13)
        Me.lblBackupFile.TabIndex = 15
        Me.lblBackupFile.Text = ".Bak"
        '
        'txtrsStatus
        '
        Me.txtrsStatus.Location = New System.Drawing.Point(16, 232)
        Me.txtrsStatus.Multiline = True
        Me.txtrsStatus.Name = "txtrsStatus"
        Me.txtrsStatus.Size = New System.Drawing.Size(720, 24)
        Me.txtrsStatus.TabIndex = 14
        '
        'lblUpdateStatus
        '
        Me.lblUpdateStatus.AutoSize = True
        Me.lblUpdateStatus.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblUpdateStatus.Location = New System.Drawing.Point(16, 216)
        Me.lblUpdateStatus.Name = "lblUpdateStatus"
        Me.lblUpdateStatus.Size = New System.Drawing.Size(37, 13)
        Me.lblUpdateStatus.TabIndex = 11
        Me.lblUpdateStatus.Text = "Status"
        '
        'cmSelectrs
        '
        Me.cmSelectrs.BackColor = System.Drawing.Color.Linen
        Me.cmSelectrs.ForeColor = System.Drawing.SystemColors.Desktop
        Me.cmSelectrs.Location = New System.Drawing.Point(16, 96)
        Me.cmSelectrs.Name = "cmSelectrs"
        Me.cmSelectrs.Size = New System.Drawing.Size(88, 20)
        Me.cmSelectrs.TabIndex = 10
        Me.cmSelectrs.Text = "Select"
        Me.cmSelectrs.UseVisualStyleBackColor = False
        '
        'cmdrsDB
        '
        Me.cmdrsDB.BackColor = System.Drawing.Color.SteelBlue
        Me.cmdrsDB.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.cmdrsDB.Location = New System.Drawing.Point(104, 96)
        Me.cmdrsDB.Name = "cmdrsDB"
        Me.cmdrsDB.Size = New System.Drawing.Size(88, 20)
        Me.cmdrsDB.TabIndex = 3
        Me.cmdrsDB.Text = "Start"
        Me.cmdrsDB.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.SystemColors.GrayText
        Me.Label4.Location = New System.Drawing.Point(16, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(96, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Select Backup File"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(779, 24)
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
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'TabControl1
        '
        Me.TabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(8, 32)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(768, 400)
        Me.TabControl1.TabIndex = 3
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(760, 371)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Backup"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(760, 371)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Restore"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'frmBackup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(779, 432)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmBackup"
        Me.Text = "Database - Backup and Restore"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.numTimer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdbkDB As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdrsDB As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmdFilePath As System.Windows.Forms.Button
    Friend WithEvents lblbkLoc As System.Windows.Forms.Label
    Friend WithEvents cmSelectrs As System.Windows.Forms.Button
    Friend WithEvents lblUpdateStatus As System.Windows.Forms.Label
    Friend WithEvents lblbkStatus As System.Windows.Forms.Label
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtbkStatus As System.Windows.Forms.TextBox
    Friend WithEvents txtrsStatus As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lblBackupFile As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents lbllastBackup As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents cmdTimerStart As System.Windows.Forms.Button
    Friend WithEvents lbltimer As System.Windows.Forms.Label
    Friend WithEvents cmdTimerStop As System.Windows.Forms.Button
    Friend WithEvents numTimer As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblTimerStatus As System.Windows.Forms.Label
    Friend WithEvents txtRestoreLocation As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents chkOverWriteFile As System.Windows.Forms.CheckBox
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
