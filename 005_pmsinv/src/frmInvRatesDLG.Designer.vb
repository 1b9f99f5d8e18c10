<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInvRatesDLG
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInvRatesDLG))
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.cmdSelectNewItem = New System.Windows.Forms.Button
        Me.lblSelectedItem = New System.Windows.Forms.Label
        Me.dgItems = New System.Windows.Forms.DataGrid
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdItemTaxCodeDelete = New System.Windows.Forms.Button
        Me.Label9 = New System.Windows.Forms.Label
        Me.cmbTaxCode = New System.Windows.Forms.ComboBox
        Me.GroupBox3.SuspendLayout()
        CType(Me.dgItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cmdSelectNewItem)
        Me.GroupBox3.Controls.Add(Me.lblSelectedItem)
        Me.GroupBox3.Controls.Add(Me.dgItems)
        Me.GroupBox3.Controls.Add(Me.GroupBox1)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 56)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(776, 424)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        '
        'cmdSelectNewItem
        '
        Me.cmdSelectNewItem.BackColor = System.Drawing.Color.SteelBlue
        Me.cmdSelectNewItem.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.cmdSelectNewItem.Location = New System.Drawing.Point(8, 400)
        Me.cmdSelectNewItem.Name = "cmdSelectNewItem"
        Me.cmdSelectNewItem.Size = New System.Drawing.Size(72, 18)
        Me.cmdSelectNewItem.TabIndex = 0
        Me.cmdSelectNewItem.Text = "Add"
        Me.cmdSelectNewItem.UseVisualStyleBackColor = False
        '
        'lblSelectedItem
        '
        Me.lblSelectedItem.AutoSize = True
        Me.lblSelectedItem.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblSelectedItem.Location = New System.Drawing.Point(8, 376)
        Me.lblSelectedItem.Name = "lblSelectedItem"
        Me.lblSelectedItem.Size = New System.Drawing.Size(72, 13)
        Me.lblSelectedItem.TabIndex = 12
        Me.lblSelectedItem.Text = "Selected Item"
        '
        'dgItems
        '
        Me.dgItems.AllowSorting = False
        Me.dgItems.AlternatingBackColor = System.Drawing.Color.AliceBlue
        Me.dgItems.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgItems.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.dgItems.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgItems.CaptionForeColor = System.Drawing.SystemColors.Desktop
        Me.dgItems.CaptionText = "Inventory Items"
        Me.dgItems.ContextMenuStrip = Me.ContextMenuStrip1
        Me.dgItems.DataMember = ""
        Me.dgItems.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgItems.Location = New System.Drawing.Point(8, 24)
        Me.dgItems.Name = "dgItems"
        Me.dgItems.PreferredColumnWidth = 175
        Me.dgItems.ReadOnly = True
        Me.dgItems.SelectionBackColor = System.Drawing.Color.Cornsilk
        Me.dgItems.SelectionForeColor = System.Drawing.SystemColors.ControlText
        Me.dgItems.Size = New System.Drawing.Size(752, 328)
        Me.dgItems.TabIndex = 11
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
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdOK)
        Me.GroupBox1.Controls.Add(Me.cmdItemTaxCodeDelete)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 360)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(776, 64)
        Me.GroupBox1.TabIndex = 13
        Me.GroupBox1.TabStop = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.Color.Linen
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.Desktop
        Me.cmdOK.Location = New System.Drawing.Point(152, 40)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(72, 18)
        Me.cmdOK.TabIndex = 2
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdItemTaxCodeDelete
        '
        Me.cmdItemTaxCodeDelete.BackColor = System.Drawing.Color.SteelBlue
        Me.cmdItemTaxCodeDelete.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.cmdItemTaxCodeDelete.Location = New System.Drawing.Point(80, 40)
        Me.cmdItemTaxCodeDelete.Name = "cmdItemTaxCodeDelete"
        Me.cmdItemTaxCodeDelete.Size = New System.Drawing.Size(72, 18)
        Me.cmdItemTaxCodeDelete.TabIndex = 1
        Me.cmdItemTaxCodeDelete.Text = "Delete"
        Me.cmdItemTaxCodeDelete.UseVisualStyleBackColor = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(16, 15)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(53, 13)
        Me.Label9.TabIndex = 90
        Me.Label9.Text = "Tax Code"
        '
        'cmbTaxCode
        '
        Me.cmbTaxCode.BackColor = System.Drawing.Color.Cornsilk
        Me.cmbTaxCode.Location = New System.Drawing.Point(16, 32)
        Me.cmbTaxCode.Name = "cmbTaxCode"
        Me.cmbTaxCode.Size = New System.Drawing.Size(384, 21)
        Me.cmbTaxCode.TabIndex = 89
        '
        'frmInvRatesDLG
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(796, 485)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.cmbTaxCode)
        Me.Controls.Add(Me.GroupBox3)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmInvRatesDLG"
        Me.Text = "Tax Code - Inventory Items Mapping"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.dgItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents lblSelectedItem As System.Windows.Forms.Label
    Friend WithEvents dgItems As System.Windows.Forms.DataGrid
    Friend WithEvents cmdItemTaxCodeDelete As System.Windows.Forms.Button
    Friend WithEvents cmdSelectNewItem As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbTaxCode As System.Windows.Forms.ComboBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToClipboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CopyToExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
