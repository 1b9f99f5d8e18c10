<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTaxCodesModify
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTaxCodesModify))
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.dgTaxCodes = New System.Windows.Forms.DataGrid()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripTaxCodes = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.lblRow = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnPrevious = New System.Windows.Forms.ToolStripButton()
        Me.btnNext = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.btndeleteTaxcode = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnUpdateTaxCode = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnAddNewItem = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnSelectItemCode = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnOK = New System.Windows.Forms.ToolStripButton()
        Me.chkAccum = New System.Windows.Forms.CheckBox()
        Me.ChkTaxShipping = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtTaxRate = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtCodeDescription = New System.Windows.Forms.TextBox()
        Me.txtTaxCode = New System.Windows.Forms.TextBox()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.GroupBox2.SuspendLayout()
        CType(Me.dgTaxCodes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ToolStripTaxCodes.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.dgTaxCodes)
        Me.GroupBox2.Controls.Add(Me.ToolStripTaxCodes)
        Me.GroupBox2.Controls.Add(Me.chkAccum)
        Me.GroupBox2.Controls.Add(Me.ChkTaxShipping)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.txtTaxRate)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.txtCodeDescription)
        Me.GroupBox2.Controls.Add(Me.txtTaxCode)
        Me.GroupBox2.Location = New System.Drawing.Point(1, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(816, 437)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        '
        'dgTaxCodes
        '
        Me.dgTaxCodes.AllowSorting = False
        Me.dgTaxCodes.AlternatingBackColor = System.Drawing.Color.AliceBlue
        Me.dgTaxCodes.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgTaxCodes.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.dgTaxCodes.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.dgTaxCodes.CaptionForeColor = System.Drawing.SystemColors.Desktop
        Me.dgTaxCodes.CaptionText = "Tax Codes"
        Me.dgTaxCodes.ContextMenuStrip = Me.ContextMenuStrip1
        Me.dgTaxCodes.DataMember = ""
        Me.dgTaxCodes.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgTaxCodes.Location = New System.Drawing.Point(11, 19)
        Me.dgTaxCodes.Name = "dgTaxCodes"
        Me.dgTaxCodes.PreferredColumnWidth = 125
        Me.dgTaxCodes.ReadOnly = True
        Me.dgTaxCodes.SelectionBackColor = System.Drawing.Color.Cornsilk
        Me.dgTaxCodes.SelectionForeColor = System.Drawing.SystemColors.ControlText
        Me.dgTaxCodes.Size = New System.Drawing.Size(792, 338)
        Me.dgTaxCodes.TabIndex = 216
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToExcelToolStripMenuItem, Me.CopyToClipboardToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(158, 48)
        '
        'CopyToExcelToolStripMenuItem
        '
        Me.CopyToExcelToolStripMenuItem.Name = "CopyToExcelToolStripMenuItem"
        Me.CopyToExcelToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.CopyToExcelToolStripMenuItem.Text = "Copy to Excel"
        '
        'CopyToClipboardToolStripMenuItem
        '
        Me.CopyToClipboardToolStripMenuItem.Name = "CopyToClipboardToolStripMenuItem"
        Me.CopyToClipboardToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.CopyToClipboardToolStripMenuItem.Text = "Copy to Clipboard"
        '
        'ToolStripTaxCodes
        '
        Me.ToolStripTaxCodes.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripTaxCodes.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStripTaxCodes.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripTaxCodes.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel3, Me.lblRow, Me.ToolStripSeparator3, Me.btnPrevious, Me.btnNext, Me.ToolStripSeparator4, Me.btndeleteTaxcode, Me.ToolStripSeparator6, Me.btnUpdateTaxCode, Me.ToolStripSeparator1, Me.btnAddNewItem, Me.ToolStripSeparator8, Me.btnSelectItemCode, Me.ToolStripSeparator2, Me.btnOK})
        Me.ToolStripTaxCodes.Location = New System.Drawing.Point(3, 408)
        Me.ToolStripTaxCodes.Name = "ToolStripTaxCodes"
        Me.ToolStripTaxCodes.Size = New System.Drawing.Size(810, 26)
        Me.ToolStripTaxCodes.TabIndex = 215
        Me.ToolStripTaxCodes.Text = "ToolStrip5"
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.AutoSize = False
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(5, 22)
        '
        'lblRow
        '
        Me.lblRow.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.lblRow.Name = "lblRow"
        Me.lblRow.Size = New System.Drawing.Size(29, 23)
        Me.lblRow.Text = "Row"
        Me.lblRow.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRow.ToolTipText = "Index "
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.AutoSize = False
        Me.ToolStripSeparator3.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(23, 25)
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
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.AutoSize = False
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(30, 25)
        '
        'btndeleteTaxcode
        '
        Me.btndeleteTaxcode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btndeleteTaxcode.Image = CType(resources.GetObject("btndeleteTaxcode.Image"), System.Drawing.Image)
        Me.btndeleteTaxcode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btndeleteTaxcode.Name = "btndeleteTaxcode"
        Me.btndeleteTaxcode.Size = New System.Drawing.Size(23, 23)
        Me.btndeleteTaxcode.ToolTipText = "Delete selected tax code"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.AutoSize = False
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(30, 25)
        '
        'btnUpdateTaxCode
        '
        Me.btnUpdateTaxCode.Image = CType(resources.GetObject("btnUpdateTaxCode.Image"), System.Drawing.Image)
        Me.btnUpdateTaxCode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUpdateTaxCode.Name = "btnUpdateTaxCode"
        Me.btnUpdateTaxCode.Size = New System.Drawing.Size(96, 23)
        Me.btnUpdateTaxCode.Text = "  Update Code"
        Me.btnUpdateTaxCode.ToolTipText = "Update selected tax code - administrator only"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.AutoSize = False
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(30, 25)
        '
        'btnAddNewItem
        '
        Me.btnAddNewItem.Image = CType(resources.GetObject("btnAddNewItem.Image"), System.Drawing.Image)
        Me.btnAddNewItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAddNewItem.Name = "btnAddNewItem"
        Me.btnAddNewItem.Size = New System.Drawing.Size(125, 23)
        Me.btnAddNewItem.Text = "  Add New Tax code"
        Me.btnAddNewItem.ToolTipText = "Enter new tax code below and save - administrator only"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.AutoSize = False
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(30, 25)
        '
        'btnSelectItemCode
        '
        Me.btnSelectItemCode.Image = CType(resources.GetObject("btnSelectItemCode.Image"), System.Drawing.Image)
        Me.btnSelectItemCode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSelectItemCode.Name = "btnSelectItemCode"
        Me.btnSelectItemCode.Size = New System.Drawing.Size(107, 23)
        Me.btnSelectItemCode.Text = "  Item Tax Codes"
        Me.btnSelectItemCode.ToolTipText = "Assign special item tax codes - sales only"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.AutoSize = False
        Me.ToolStripSeparator2.ForeColor = System.Drawing.SystemColors.ControlLight
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(23, 25)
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
        'chkAccum
        '
        Me.chkAccum.AutoSize = True
        Me.chkAccum.Location = New System.Drawing.Point(706, 363)
        Me.chkAccum.Name = "chkAccum"
        Me.chkAccum.Size = New System.Drawing.Size(90, 17)
        Me.chkAccum.TabIndex = 174
        Me.chkAccum.Text = "Accumulative"
        Me.chkAccum.UseVisualStyleBackColor = True
        '
        'ChkTaxShipping
        '
        Me.ChkTaxShipping.AutoSize = True
        Me.ChkTaxShipping.Location = New System.Drawing.Point(578, 363)
        Me.ChkTaxShipping.Name = "ChkTaxShipping"
        Me.ChkTaxShipping.Size = New System.Drawing.Size(88, 17)
        Me.ChkTaxShipping.TabIndex = 173
        Me.ChkTaxShipping.Text = "Tax Shipping"
        Me.ChkTaxShipping.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(122, 363)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(68, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Tax Rate (%)"
        '
        'txtTaxRate
        '
        Me.txtTaxRate.Location = New System.Drawing.Point(122, 381)
        Me.txtTaxRate.Name = "txtTaxRate"
        Me.txtTaxRate.Size = New System.Drawing.Size(100, 20)
        Me.txtTaxRate.TabIndex = 9
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(234, 363)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Description"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 363)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Tax Code"
        '
        'txtCodeDescription
        '
        Me.txtCodeDescription.Location = New System.Drawing.Point(234, 381)
        Me.txtCodeDescription.Name = "txtCodeDescription"
        Me.txtCodeDescription.Size = New System.Drawing.Size(560, 20)
        Me.txtCodeDescription.TabIndex = 2
        '
        'txtTaxCode
        '
        Me.txtTaxCode.Location = New System.Drawing.Point(10, 381)
        Me.txtTaxCode.Name = "txtTaxCode"
        Me.txtTaxCode.Size = New System.Drawing.Size(100, 20)
        Me.txtTaxCode.TabIndex = 1
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'frmTaxCodesModify
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(818, 444)
        Me.Controls.Add(Me.GroupBox2)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmTaxCodesModify"
        Me.Text = "Company Tax Codes"
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.dgTaxCodes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ToolStripTaxCodes.ResumeLayout(False)
        Me.ToolStripTaxCodes.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ToolStripTaxCodes As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btndeleteTaxcode As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnUpdateTaxCode As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnAddNewItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnSelectItemCode As System.Windows.Forms.ToolStripButton
    Friend WithEvents chkAccum As System.Windows.Forms.CheckBox
    Friend WithEvents ChkTaxShipping As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtTaxRate As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtCodeDescription As System.Windows.Forms.TextBox
    Friend WithEvents txtTaxCode As System.Windows.Forms.TextBox
    Friend WithEvents lblRow As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnOK As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnPrevious As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnNext As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents dgTaxCodes As System.Windows.Forms.DataGrid
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CopyToExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToClipboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
