<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStockOrdersAllocationDLG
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStockOrdersAllocationDLG))
        Me.dgOnOrder = New System.Windows.Forms.DataGrid
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdUpdateSupplierDetails = New System.Windows.Forms.Button
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        CType(Me.dgOnOrder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgOnOrder
        '
        Me.dgOnOrder.AllowSorting = False
        Me.dgOnOrder.AlternatingBackColor = System.Drawing.Color.AliceBlue
        Me.dgOnOrder.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgOnOrder.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.dgOnOrder.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgOnOrder.CaptionForeColor = System.Drawing.SystemColors.Desktop
        Me.dgOnOrder.CaptionText = "Production and Purchase Orders"
        Me.dgOnOrder.DataMember = ""
        Me.dgOnOrder.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgOnOrder.Location = New System.Drawing.Point(8, 16)
        Me.dgOnOrder.Name = "dgOnOrder"
        Me.dgOnOrder.PreferredColumnWidth = 85
        Me.dgOnOrder.ReadOnly = True
        Me.dgOnOrder.SelectionBackColor = System.Drawing.Color.Cornsilk
        Me.dgOnOrder.SelectionForeColor = System.Drawing.SystemColors.ControlText
        Me.dgOnOrder.Size = New System.Drawing.Size(816, 224)
        Me.dgOnOrder.TabIndex = 124
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.dgOnOrder)
        Me.GroupBox1.Controls.Add(Me.cmdCancel)
        Me.GroupBox1.Controls.Add(Me.cmdUpdateSupplierDetails)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 16)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(832, 272)
        Me.GroupBox1.TabIndex = 125
        Me.GroupBox1.TabStop = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.Linen
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.Desktop
        Me.cmdCancel.Location = New System.Drawing.Point(112, 248)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(104, 19)
        Me.cmdCancel.TabIndex = 8
        Me.cmdCancel.Text = "OK / Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdUpdateSupplierDetails
        '
        Me.cmdUpdateSupplierDetails.BackColor = System.Drawing.Color.SteelBlue
        Me.cmdUpdateSupplierDetails.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.cmdUpdateSupplierDetails.Location = New System.Drawing.Point(8, 248)
        Me.cmdUpdateSupplierDetails.Name = "cmdUpdateSupplierDetails"
        Me.cmdUpdateSupplierDetails.Size = New System.Drawing.Size(104, 19)
        Me.cmdUpdateSupplierDetails.TabIndex = 9
        Me.cmdUpdateSupplierDetails.Text = "Allocate"
        Me.cmdUpdateSupplierDetails.UseVisualStyleBackColor = False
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
        'frmStockOrdersAllocationDLG
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(846, 293)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmStockOrdersAllocationDLG"
        Me.Text = "Stock Orders Allocation Function"
        CType(Me.dgOnOrder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgOnOrder As System.Windows.Forms.DataGrid
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdUpdateSupplierDetails As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToClipboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
