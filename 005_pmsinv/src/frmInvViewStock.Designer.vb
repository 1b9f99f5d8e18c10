<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInvViewStock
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInvViewStock))
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.lblOrderQty = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblStatus = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblAckDate = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblBuildBuy = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblSource = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripLabel5 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStrip4 = New System.Windows.Forms.ToolStrip()
        Me.lblStockAvailibility = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripLabel6 = New System.Windows.Forms.ToolStripLabel()
        Me.ComboBox1 = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnAllocate = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnOKCancel = New System.Windows.Forms.ToolStripButton()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.ToolStrip4.SuspendLayout()
        Me.SuspendLayout()
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblOrderQty, Me.ToolStripSeparator1, Me.lblStatus, Me.ToolStripSeparator3, Me.lblAckDate, Me.ToolStripSeparator2, Me.lblBuildBuy, Me.ToolStripSeparator5, Me.lblSource})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(543, 25)
        Me.ToolStrip1.TabIndex = 199
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'lblOrderQty
        '
        Me.lblOrderQty.AutoToolTip = True
        Me.lblOrderQty.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblOrderQty.Margin = New System.Windows.Forms.Padding(15, 1, 0, 2)
        Me.lblOrderQty.Name = "lblOrderQty"
        Me.lblOrderQty.Size = New System.Drawing.Size(61, 22)
        Me.lblOrderQty.Text = "   Order Qty"
        Me.lblOrderQty.ToolTipText = "Order quantity to reserve"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.AutoSize = False
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(30, 25)
        '
        'lblStatus
        '
        Me.lblStatus.AutoToolTip = True
        Me.lblStatus.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(43, 22)
        Me.lblStatus.Text = " Status "
        Me.lblStatus.ToolTipText = "Order status"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.AutoSize = False
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(30, 25)
        '
        'lblAckDate
        '
        Me.lblAckDate.AutoToolTip = True
        Me.lblAckDate.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblAckDate.Name = "lblAckDate"
        Me.lblAckDate.Size = New System.Drawing.Size(55, 22)
        Me.lblAckDate.Text = "Ack Date:"
        Me.lblAckDate.ToolTipText = "Order acknowledged date"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.AutoSize = False
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(30, 25)
        '
        'lblBuildBuy
        '
        Me.lblBuildBuy.AutoToolTip = True
        Me.lblBuildBuy.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblBuildBuy.Name = "lblBuildBuy"
        Me.lblBuildBuy.Size = New System.Drawing.Size(48, 22)
        Me.lblBuildBuy.Text = "BuildBuy"
        Me.lblBuildBuy.ToolTipText = "Build or buy"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.AutoSize = False
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(30, 25)
        '
        'lblSource
        '
        Me.lblSource.AutoToolTip = True
        Me.lblSource.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(41, 22)
        Me.lblSource.Text = "Source"
        Me.lblSource.ToolTipText = "Order source"
        '
        'ToolStripLabel5
        '
        Me.ToolStripLabel5.AutoSize = False
        Me.ToolStripLabel5.Name = "ToolStripLabel5"
        Me.ToolStripLabel5.Size = New System.Drawing.Size(5, 22)
        '
        'ToolStrip4
        '
        Me.ToolStrip4.AutoSize = False
        Me.ToolStrip4.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip4.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStockAvailibility, Me.ToolStripLabel6, Me.ComboBox1, Me.ToolStripLabel5, Me.ToolStripSeparator6, Me.btnAllocate, Me.ToolStripSeparator7, Me.btnOKCancel})
        Me.ToolStrip4.Location = New System.Drawing.Point(0, 70)
        Me.ToolStrip4.Name = "ToolStrip4"
        Me.ToolStrip4.Size = New System.Drawing.Size(543, 28)
        Me.ToolStrip4.TabIndex = 198
        Me.ToolStrip4.Text = "ToolStrip4"
        '
        'lblStockAvailibility
        '
        Me.lblStockAvailibility.AutoToolTip = True
        Me.lblStockAvailibility.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblStockAvailibility.Name = "lblStockAvailibility"
        Me.lblStockAvailibility.Size = New System.Drawing.Size(47, 25)
        Me.lblStockAvailibility.Text = "  Stock  "
        Me.lblStockAvailibility.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblStockAvailibility.ToolTipText = "Total free stock available"
        '
        'ToolStripLabel6
        '
        Me.ToolStripLabel6.AutoSize = False
        Me.ToolStripLabel6.Name = "ToolStripLabel6"
        Me.ToolStripLabel6.Size = New System.Drawing.Size(5, 22)
        '
        'ComboBox1
        '
        Me.ComboBox1.AutoToolTip = True
        Me.ComboBox1.BackColor = System.Drawing.SystemColors.Window
        Me.ComboBox1.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(300, 28)
        Me.ComboBox1.ToolTipText = "Free stock availability - location 'Inv' only"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.AutoSize = False
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(20, 20)
        '
        'btnAllocate
        '
        Me.btnAllocate.AutoSize = False
        Me.btnAllocate.BackColor = System.Drawing.Color.Bisque
        Me.btnAllocate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAllocate.ForeColor = System.Drawing.SystemColors.Desktop
        Me.btnAllocate.Image = CType(resources.GetObject("btnAllocate.Image"), System.Drawing.Image)
        Me.btnAllocate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAllocate.Name = "btnAllocate"
        Me.btnAllocate.Size = New System.Drawing.Size(75, 19)
        Me.btnAllocate.Text = "Allocate"
        Me.btnAllocate.ToolTipText = "Reserve this order "
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.AutoSize = False
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(30, 25)
        '
        'btnOKCancel
        '
        Me.btnOKCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnOKCancel.Image = CType(resources.GetObject("btnOKCancel.Image"), System.Drawing.Image)
        Me.btnOKCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnOKCancel.Name = "btnOKCancel"
        Me.btnOKCancel.Size = New System.Drawing.Size(23, 25)
        Me.btnOKCancel.ToolTipText = "OK / Cancel"
        '
        'frmInvViewStock
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(543, 98)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.ToolStrip4)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmInvViewStock"
        Me.Text = "Back Order Status"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ToolStrip4.ResumeLayout(False)
        Me.ToolStrip4.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents lblOrderQty As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStrip4 As System.Windows.Forms.ToolStrip
    Friend WithEvents ComboBox1 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripLabel5 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblStockAvailibility As System.Windows.Forms.ToolStripLabel
    Friend WithEvents lblStatus As System.Windows.Forms.ToolStripLabel
    Friend WithEvents lblAckDate As System.Windows.Forms.ToolStripLabel
    Friend WithEvents lblBuildBuy As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblSource As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnOKCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnAllocate As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel6 As System.Windows.Forms.ToolStripLabel
End Class
