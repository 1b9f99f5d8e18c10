<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOperationsCentreSubAssyDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents grpSubAssemblyItems As System.Windows.Forms.GroupBox
    Friend WithEvents dgSubAssemblyItems As System.Windows.Forms.DataGrid
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToClipboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdPrint As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOperationsCentreSubAssyDialog))
        Me.grpSubAssemblyItems = New System.Windows.Forms.GroupBox
        Me.cmdPrint = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.dgSubAssemblyItems = New System.Windows.Forms.DataGrid
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.grpSubAssemblyItems.SuspendLayout()
        CType(Me.dgSubAssemblyItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpSubAssemblyItems
        '
        Me.grpSubAssemblyItems.BackColor = System.Drawing.SystemColors.Control
        Me.grpSubAssemblyItems.Controls.Add(Me.cmdPrint)
        Me.grpSubAssemblyItems.Controls.Add(Me.cmdOK)
        Me.grpSubAssemblyItems.Controls.Add(Me.dgSubAssemblyItems)
        Me.grpSubAssemblyItems.Location = New System.Drawing.Point(8, 0)
        Me.grpSubAssemblyItems.Name = "grpSubAssemblyItems"
        Me.grpSubAssemblyItems.Size = New System.Drawing.Size(840, 264)
        Me.grpSubAssemblyItems.TabIndex = 101
        Me.grpSubAssemblyItems.TabStop = False
        '
        'cmdPrint
        '
        Me.cmdPrint.BackColor = System.Drawing.Color.Bisque
        Me.cmdPrint.ForeColor = System.Drawing.SystemColors.Desktop
        Me.cmdPrint.Location = New System.Drawing.Point(72, 240)
        Me.cmdPrint.Name = "cmdPrint"
        Me.cmdPrint.Size = New System.Drawing.Size(64, 19)
        Me.cmdPrint.TabIndex = 167
        Me.cmdPrint.Text = "Print"
        Me.cmdPrint.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.Bisque
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.Desktop
        Me.cmdOK.Location = New System.Drawing.Point(8, 240)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 19)
        Me.cmdOK.TabIndex = 166
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'dgSubAssemblyItems
        '
        Me.dgSubAssemblyItems.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgSubAssemblyItems.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.dgSubAssemblyItems.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgSubAssemblyItems.CaptionForeColor = System.Drawing.SystemColors.Highlight
        Me.dgSubAssemblyItems.ContextMenuStrip = Me.ContextMenuStrip1
        Me.dgSubAssemblyItems.DataMember = ""
        Me.dgSubAssemblyItems.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgSubAssemblyItems.Location = New System.Drawing.Point(8, 16)
        Me.dgSubAssemblyItems.Name = "dgSubAssemblyItems"
        Me.dgSubAssemblyItems.PreferredColumnWidth = 125
        Me.dgSubAssemblyItems.ReadOnly = True
        Me.dgSubAssemblyItems.SelectionBackColor = System.Drawing.Color.Cornsilk
        Me.dgSubAssemblyItems.SelectionForeColor = System.Drawing.SystemColors.ControlText
        Me.dgSubAssemblyItems.Size = New System.Drawing.Size(824, 216)
        Me.dgSubAssemblyItems.TabIndex = 1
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
        'frmOperationsCentreSubAssyDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(855, 267)
        Me.ControlBox = False
        Me.Controls.Add(Me.grpSubAssemblyItems)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOperationsCentreSubAssyDialog"
        Me.ShowInTaskbar = False
        Me.Text = "Raw Material Items"
        Me.grpSubAssemblyItems.ResumeLayout(False)
        CType(Me.dgSubAssemblyItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
