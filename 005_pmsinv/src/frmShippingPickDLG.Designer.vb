<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShippingPickDLG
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmShippingPickDLG))
        Me.lblCancel = New System.Windows.Forms.Label()
        Me.lblNotPicked = New System.Windows.Forms.Label()
        Me.lblRemove = New System.Windows.Forms.Label()
        Me.lblPicked = New System.Windows.Forms.Label()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.lblItem = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.txtQty = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblLocation = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblCancel
        '
        Me.lblCancel.Image = CType(resources.GetObject("lblCancel.Image"), System.Drawing.Image)
        Me.lblCancel.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblCancel.Location = New System.Drawing.Point(264, 32)
        Me.lblCancel.Name = "lblCancel"
        Me.lblCancel.Size = New System.Drawing.Size(64, 48)
        Me.lblCancel.TabIndex = 11
        Me.lblCancel.Text = "Cancel"
        Me.lblCancel.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'lblNotPicked
        '
        Me.lblNotPicked.Image = CType(resources.GetObject("lblNotPicked.Image"), System.Drawing.Image)
        Me.lblNotPicked.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblNotPicked.Location = New System.Drawing.Point(192, 32)
        Me.lblNotPicked.Name = "lblNotPicked"
        Me.lblNotPicked.Size = New System.Drawing.Size(64, 48)
        Me.lblNotPicked.TabIndex = 10
        Me.lblNotPicked.Text = "Not Picked"
        Me.lblNotPicked.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'lblRemove
        '
        Me.lblRemove.Image = CType(resources.GetObject("lblRemove.Image"), System.Drawing.Image)
        Me.lblRemove.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblRemove.Location = New System.Drawing.Point(120, 32)
        Me.lblRemove.Name = "lblRemove"
        Me.lblRemove.Size = New System.Drawing.Size(64, 48)
        Me.lblRemove.TabIndex = 9
        Me.lblRemove.Text = "Remove"
        Me.lblRemove.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'lblPicked
        '
        Me.lblPicked.Image = CType(resources.GetObject("lblPicked.Image"), System.Drawing.Image)
        Me.lblPicked.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.lblPicked.Location = New System.Drawing.Point(48, 32)
        Me.lblPicked.Name = "lblPicked"
        Me.lblPicked.Size = New System.Drawing.Size(64, 48)
        Me.lblPicked.TabIndex = 4
        Me.lblPicked.Text = "Picked"
        Me.lblPicked.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'ToolStrip2
        '
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel3, Me.lblItem, Me.ToolStripSeparator4, Me.ToolStripLabel1, Me.txtQty, Me.ToolStripSeparator1, Me.lblLocation})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(430, 25)
        Me.ToolStrip2.TabIndex = 201
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.AutoSize = False
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(10, 22)
        '
        'lblItem
        '
        Me.lblItem.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblItem.Name = "lblItem"
        Me.lblItem.Size = New System.Drawing.Size(33, 22)
        Me.lblItem.Text = "Item: "
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.AutoSize = False
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(25, 25)
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.AutoToolTip = True
        Me.ToolStripLabel1.ForeColor = System.Drawing.SystemColors.Desktop
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(29, 22)
        Me.ToolStripLabel1.Text = "Qty  "
        Me.ToolStripLabel1.ToolTipText = "Pick Qty"
        '
        'txtQty
        '
        Me.txtQty.AutoSize = False
        Me.txtQty.Name = "txtQty"
        Me.txtQty.Size = New System.Drawing.Size(45, 21)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.AutoSize = False
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(25, 25)
        '
        'lblLocation
        '
        Me.lblLocation.AutoToolTip = True
        Me.lblLocation.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblLocation.Name = "lblLocation"
        Me.lblLocation.Size = New System.Drawing.Size(51, 22)
        Me.lblLocation.Text = "Location:"
        Me.lblLocation.ToolTipText = "Location"
        '
        'frmShippingPickDLG
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(430, 87)
        Me.ControlBox = False
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.lblCancel)
        Me.Controls.Add(Me.lblNotPicked)
        Me.Controls.Add(Me.lblRemove)
        Me.Controls.Add(Me.lblPicked)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmShippingPickDLG"
        Me.Text = "Pick List Edit"
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblPicked As System.Windows.Forms.Label
    Friend WithEvents lblRemove As System.Windows.Forms.Label
    Friend WithEvents lblNotPicked As System.Windows.Forms.Label
    Friend WithEvents lblCancel As System.Windows.Forms.Label
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents lblItem As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents txtQty As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblLocation As System.Windows.Forms.ToolStripLabel
End Class
