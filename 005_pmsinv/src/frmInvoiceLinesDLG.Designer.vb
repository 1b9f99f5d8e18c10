<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInvoiceLinesDLG
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents dgOrderLinesReceived As System.Windows.Forms.DataGrid
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToClipboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdPrintDetails As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInvoiceLinesDLG))
        Me.dgOrderLinesReceived = New System.Windows.Forms.DataGrid
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.cmdOK = New System.Windows.Forms.Button
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cmdPrintDetails = New System.Windows.Forms.Button
        CType(Me.dgOrderLinesReceived, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgOrderLinesReceived
        '
        Me.dgOrderLinesReceived.AllowSorting = False
        Me.dgOrderLinesReceived.AlternatingBackColor = System.Drawing.Color.AliceBlue
        Me.dgOrderLinesReceived.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgOrderLinesReceived.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.dgOrderLinesReceived.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgOrderLinesReceived.CaptionForeColor = System.Drawing.SystemColors.Desktop
        Me.dgOrderLinesReceived.CaptionText = "Order Lines"
        Me.dgOrderLinesReceived.ContextMenuStrip = Me.ContextMenuStrip1
        Me.dgOrderLinesReceived.DataMember = "receive_order_lines"
        Me.dgOrderLinesReceived.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgOrderLinesReceived.Location = New System.Drawing.Point(8, 13)
        Me.dgOrderLinesReceived.Name = "dgOrderLinesReceived"
        Me.dgOrderLinesReceived.PreferredColumnWidth = 100
        Me.dgOrderLinesReceived.ReadOnly = True
        Me.dgOrderLinesReceived.Size = New System.Drawing.Size(957, 286)
        Me.dgOrderLinesReceived.TabIndex = 3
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
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.Location = New System.Drawing.Point(8, 304)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(23, 23)
        Me.cmdOK.TabIndex = 100
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdPrintDetails)
        Me.GroupBox1.Controls.Add(Me.dgOrderLinesReceived)
        Me.GroupBox1.Controls.Add(Me.cmdOK)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(976, 332)
        Me.GroupBox1.TabIndex = 102
        Me.GroupBox1.TabStop = False
        '
        'cmdPrintDetails
        '
        Me.cmdPrintDetails.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrintDetails.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPrintDetails.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdPrintDetails.Image = CType(resources.GetObject("cmdPrintDetails.Image"), System.Drawing.Image)
        Me.cmdPrintDetails.Location = New System.Drawing.Point(32, 304)
        Me.cmdPrintDetails.Name = "cmdPrintDetails"
        Me.cmdPrintDetails.Size = New System.Drawing.Size(23, 23)
        Me.cmdPrintDetails.TabIndex = 102
        Me.cmdPrintDetails.UseVisualStyleBackColor = False
        '
        'frmInvoiceLinesDLG
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(991, 346)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInvoiceLinesDLG"
        Me.ShowInTaskbar = False
        Me.Text = "Order Lines by Invoice No"
        CType(Me.dgOrderLinesReceived, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
