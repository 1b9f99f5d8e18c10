<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHelpDLG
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHelpDLG))
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.PageSetupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PrintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PrintPreviewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.PropertiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabelBack = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripLabelForward = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripComboBoxAddress = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripLabelGo = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripLabelLoad = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripLabelGet = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripLabelRefresh = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripLabelStop = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripLabelHome = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripButtonCheck = New System.Windows.Forms.ToolStripButton
        Me.PrintToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabelStatus = New System.Windows.Forms.ToolStripStatusLabel
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(920, 24)
        Me.MenuStrip1.TabIndex = 30
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.OpenToolStripMenuItem, Me.ToolStripSeparator1, Me.PageSetupToolStripMenuItem, Me.PrintToolStripMenuItem, Me.PrintPreviewToolStripMenuItem, Me.ToolStripSeparator2, Me.PropertiesToolStripMenuItem, Me.ToolStripSeparator3, Me.CloseToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(136, 22)
        Me.ToolStripMenuItem1.Text = "Clear"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.OpenToolStripMenuItem.Text = "Save As"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(133, 6)
        '
        'PageSetupToolStripMenuItem
        '
        Me.PageSetupToolStripMenuItem.Name = "PageSetupToolStripMenuItem"
        Me.PageSetupToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.PageSetupToolStripMenuItem.Text = "Page Setup"
        '
        'PrintToolStripMenuItem
        '
        Me.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        Me.PrintToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.PrintToolStripMenuItem.Text = "Print"
        '
        'PrintPreviewToolStripMenuItem
        '
        Me.PrintPreviewToolStripMenuItem.Name = "PrintPreviewToolStripMenuItem"
        Me.PrintPreviewToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.PrintPreviewToolStripMenuItem.Text = "Print Preview"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(133, 6)
        '
        'PropertiesToolStripMenuItem
        '
        Me.PropertiesToolStripMenuItem.Name = "PropertiesToolStripMenuItem"
        Me.PropertiesToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.PropertiesToolStripMenuItem.Text = "Properties"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(133, 6)
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.CloseToolStripMenuItem.Text = "Close"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(136, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabelBack, Me.ToolStripLabelForward, Me.ToolStripComboBoxAddress, Me.ToolStripLabelGo, Me.ToolStripLabelLoad, Me.ToolStripLabelGet, Me.ToolStripLabelRefresh, Me.ToolStripLabelStop, Me.ToolStripLabelHome, Me.ToolStripButtonCheck, Me.PrintToolStripButton})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(920, 25)
        Me.ToolStrip1.TabIndex = 33
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripLabelBack
        '
        Me.ToolStripLabelBack.AutoSize = False
        Me.ToolStripLabelBack.AutoToolTip = True
        Me.ToolStripLabelBack.Image = CType(resources.GetObject("ToolStripLabelBack.Image"), System.Drawing.Image)
        Me.ToolStripLabelBack.Name = "ToolStripLabelBack"
        Me.ToolStripLabelBack.Size = New System.Drawing.Size(20, 22)
        Me.ToolStripLabelBack.ToolTipText = "Previous"
        '
        'ToolStripLabelForward
        '
        Me.ToolStripLabelForward.AutoSize = False
        Me.ToolStripLabelForward.AutoToolTip = True
        Me.ToolStripLabelForward.Image = CType(resources.GetObject("ToolStripLabelForward.Image"), System.Drawing.Image)
        Me.ToolStripLabelForward.Name = "ToolStripLabelForward"
        Me.ToolStripLabelForward.Size = New System.Drawing.Size(20, 22)
        Me.ToolStripLabelForward.ToolTipText = "Next"
        '
        'ToolStripComboBoxAddress
        '
        Me.ToolStripComboBoxAddress.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.ToolStripComboBoxAddress.Name = "ToolStripComboBoxAddress"
        Me.ToolStripComboBoxAddress.Size = New System.Drawing.Size(700, 25)
        '
        'ToolStripLabelGo
        '
        Me.ToolStripLabelGo.Name = "ToolStripLabelGo"
        Me.ToolStripLabelGo.Size = New System.Drawing.Size(0, 22)
        '
        'ToolStripLabelLoad
        '
        Me.ToolStripLabelLoad.Name = "ToolStripLabelLoad"
        Me.ToolStripLabelLoad.Size = New System.Drawing.Size(0, 22)
        '
        'ToolStripLabelGet
        '
        Me.ToolStripLabelGet.AutoToolTip = True
        Me.ToolStripLabelGet.Image = CType(resources.GetObject("ToolStripLabelGet.Image"), System.Drawing.Image)
        Me.ToolStripLabelGet.Name = "ToolStripLabelGet"
        Me.ToolStripLabelGet.Size = New System.Drawing.Size(16, 22)
        Me.ToolStripLabelGet.ToolTipText = "Go"
        '
        'ToolStripLabelRefresh
        '
        Me.ToolStripLabelRefresh.AutoSize = False
        Me.ToolStripLabelRefresh.AutoToolTip = True
        Me.ToolStripLabelRefresh.Image = CType(resources.GetObject("ToolStripLabelRefresh.Image"), System.Drawing.Image)
        Me.ToolStripLabelRefresh.Name = "ToolStripLabelRefresh"
        Me.ToolStripLabelRefresh.Size = New System.Drawing.Size(20, 22)
        Me.ToolStripLabelRefresh.ToolTipText = "Refresh"
        '
        'ToolStripLabelStop
        '
        Me.ToolStripLabelStop.AutoSize = False
        Me.ToolStripLabelStop.AutoToolTip = True
        Me.ToolStripLabelStop.Image = CType(resources.GetObject("ToolStripLabelStop.Image"), System.Drawing.Image)
        Me.ToolStripLabelStop.Name = "ToolStripLabelStop"
        Me.ToolStripLabelStop.Size = New System.Drawing.Size(20, 22)
        Me.ToolStripLabelStop.ToolTipText = "Stop"
        '
        'ToolStripLabelHome
        '
        Me.ToolStripLabelHome.AutoSize = False
        Me.ToolStripLabelHome.AutoToolTip = True
        Me.ToolStripLabelHome.Image = CType(resources.GetObject("ToolStripLabelHome.Image"), System.Drawing.Image)
        Me.ToolStripLabelHome.Name = "ToolStripLabelHome"
        Me.ToolStripLabelHome.Size = New System.Drawing.Size(20, 22)
        Me.ToolStripLabelHome.ToolTipText = "Home"
        '
        'ToolStripButtonCheck
        '
        Me.ToolStripButtonCheck.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonCheck.ForeColor = System.Drawing.SystemColors.Control
        Me.ToolStripButtonCheck.Image = CType(resources.GetObject("ToolStripButtonCheck.Image"), System.Drawing.Image)
        Me.ToolStripButtonCheck.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonCheck.Name = "ToolStripButtonCheck"
        Me.ToolStripButtonCheck.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButtonCheck.ToolTipText = "OK"
        '
        'PrintToolStripButton
        '
        Me.PrintToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PrintToolStripButton.Image = CType(resources.GetObject("PrintToolStripButton.Image"), System.Drawing.Image)
        Me.PrintToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintToolStripButton.Name = "PrintToolStripButton"
        Me.PrintToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.PrintToolStripButton.Text = "&Print"
        Me.PrintToolStripButton.ToolTipText = "Print"
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Top
        Me.WebBrowser1.Location = New System.Drawing.Point(0, 49)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(920, 599)
        Me.WebBrowser1.TabIndex = 21
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabelStatus})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 667)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(920, 22)
        Me.StatusStrip1.TabIndex = 34
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabelStatus
        '
        Me.ToolStripStatusLabelStatus.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.ToolStripStatusLabelStatus.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ToolStripStatusLabelStatus.Name = "ToolStripStatusLabelStatus"
        Me.ToolStripStatusLabelStatus.Size = New System.Drawing.Size(41, 17)
        Me.ToolStripStatusLabelStatus.Text = "Status"
        '
        'frmHelpDLG
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(920, 689)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.WebBrowser1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmHelpDLG"
        Me.Text = "Help"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PageSetupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrintToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintPreviewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PropertiesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabelBack As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripLabelForward As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripLabelHome As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripLabelStop As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripLabelRefresh As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripComboBoxAddress As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripLabelGo As System.Windows.Forms.ToolStripLabel
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabelStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripLabelLoad As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripLabelGet As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripButtonCheck As System.Windows.Forms.ToolStripButton
    Friend WithEvents PrintToolStripButton As System.Windows.Forms.ToolStripButton
End Class
