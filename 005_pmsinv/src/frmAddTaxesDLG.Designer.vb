<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddTaxesDLG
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAddTaxesDLG))
        Me.dgTaxCodes = New System.Windows.Forms.DataGrid()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.lblTaxCode = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblTaxCharged = New System.Windows.Forms.ToolStripLabel()
        Me.txtTaxCharged = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnClose = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton()
        Me.chkReCalc = New System.Windows.Forms.CheckBox()
        Me.chkTaxTotal = New System.Windows.Forms.CheckBox()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        CType(Me.dgTaxCodes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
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
        Me.dgTaxCodes.DataMember = ""
        Me.dgTaxCodes.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgTaxCodes.Location = New System.Drawing.Point(16, 24)
        Me.dgTaxCodes.Name = "dgTaxCodes"
        Me.dgTaxCodes.PreferredColumnWidth = 134
        Me.dgTaxCodes.ReadOnly = True
        Me.dgTaxCodes.SelectionBackColor = System.Drawing.Color.Cornsilk
        Me.dgTaxCodes.SelectionForeColor = System.Drawing.SystemColors.ControlText
        Me.dgTaxCodes.Size = New System.Drawing.Size(712, 248)
        Me.dgTaxCodes.TabIndex = 12
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ToolStrip1)
        Me.GroupBox1.Controls.Add(Me.chkReCalc)
        Me.GroupBox1.Controls.Add(Me.chkTaxTotal)
        Me.GroupBox1.Controls.Add(Me.dgTaxCodes)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(736, 336)
        Me.GroupBox1.TabIndex = 13
        Me.GroupBox1.TabStop = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel3, Me.lblTaxCode, Me.ToolStripSeparator2, Me.lblTaxCharged, Me.txtTaxCharged, Me.ToolStripSeparator1, Me.btnClose, Me.ToolStripSeparator3, Me.cmdCancel})
        Me.ToolStrip1.Location = New System.Drawing.Point(3, 307)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(730, 26)
        Me.ToolStrip1.TabIndex = 20
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.AutoSize = False
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(10, 23)
        '
        'lblTaxCode
        '
        Me.lblTaxCode.AutoSize = False
        Me.lblTaxCode.AutoToolTip = True
        Me.lblTaxCode.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblTaxCode.Name = "lblTaxCode"
        Me.lblTaxCode.Size = New System.Drawing.Size(100, 23)
        Me.lblTaxCode.Text = "Tax Code: "
        Me.lblTaxCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTaxCode.ToolTipText = "Selected tax code"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.AutoSize = False
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(30, 25)
        '
        'lblTaxCharged
        '
        Me.lblTaxCharged.AutoSize = False
        Me.lblTaxCharged.AutoToolTip = True
        Me.lblTaxCharged.Name = "lblTaxCharged"
        Me.lblTaxCharged.Size = New System.Drawing.Size(80, 23)
        Me.lblTaxCharged.Text = "Tax Charged: "
        Me.lblTaxCharged.ToolTipText = "Tax charged on net value plus shipping if specified by default"
        '
        'txtTaxCharged
        '
        Me.txtTaxCharged.Name = "txtTaxCharged"
        Me.txtTaxCharged.Size = New System.Drawing.Size(100, 26)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.AutoSize = False
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(30, 25)
        '
        'btnClose
        '
        Me.btnClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(23, 23)
        Me.btnClose.ToolTipText = "Use selected tax code"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.AutoSize = False
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(30, 25)
        '
        'cmdCancel
        '
        Me.cmdCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(23, 23)
        Me.cmdCancel.ToolTipText = "Cancel"
        '
        'chkReCalc
        '
        Me.chkReCalc.AutoSize = True
        Me.chkReCalc.ForeColor = System.Drawing.Color.DarkRed
        Me.chkReCalc.Location = New System.Drawing.Point(600, 280)
        Me.chkReCalc.Name = "chkReCalc"
        Me.chkReCalc.Size = New System.Drawing.Size(121, 17)
        Me.chkReCalc.TabIndex = 19
        Me.chkReCalc.Tag = ""
        Me.chkReCalc.Text = "Do not Re-calculate"
        Me.chkReCalc.UseVisualStyleBackColor = True
        '
        'chkTaxTotal
        '
        Me.chkTaxTotal.AutoSize = True
        Me.chkTaxTotal.ForeColor = System.Drawing.Color.DarkRed
        Me.chkTaxTotal.Location = New System.Drawing.Point(16, 280)
        Me.chkTaxTotal.Name = "chkTaxTotal"
        Me.chkTaxTotal.Size = New System.Drawing.Size(213, 17)
        Me.chkTaxTotal.TabIndex = 15
        Me.chkTaxTotal.Text = "Tax on Total Value  (Accumulative Tax)"
        Me.chkTaxTotal.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'frmAddTaxesDLG
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(753, 341)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAddTaxesDLG"
        Me.Text = "Additional Taxes"
        CType(Me.dgTaxCodes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgTaxCodes As System.Windows.Forms.DataGrid
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkTaxTotal As System.Windows.Forms.CheckBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents chkReCalc As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents lblTaxCharged As System.Windows.Forms.ToolStripLabel
    Friend WithEvents txtTaxCharged As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblTaxCode As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
End Class
