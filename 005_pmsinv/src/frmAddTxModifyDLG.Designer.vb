<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddTxModifyDLG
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAddTxModifyDLG))
        Me.txtTaxValue = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdLoadItem = New System.Windows.Forms.Button
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtTaxValue
        '
        Me.txtTaxValue.Location = New System.Drawing.Point(16, 32)
        Me.txtTaxValue.Name = "txtTaxValue"
        Me.txtTaxValue.Size = New System.Drawing.Size(160, 20)
        Me.txtTaxValue.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Tax Charged"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.Color.Linen
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.Desktop
        Me.cmdCancel.Location = New System.Drawing.Point(88, 64)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(72, 18)
        Me.cmdCancel.TabIndex = 12
        Me.cmdCancel.Text = "Cancel"
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdLoadItem
        '
        Me.cmdLoadItem.BackColor = System.Drawing.Color.Linen
        Me.cmdLoadItem.ForeColor = System.Drawing.SystemColors.Desktop
        Me.cmdLoadItem.Location = New System.Drawing.Point(16, 64)
        Me.cmdLoadItem.Name = "cmdLoadItem"
        Me.cmdLoadItem.Size = New System.Drawing.Size(72, 18)
        Me.cmdLoadItem.TabIndex = 11
        Me.cmdLoadItem.Text = "OK"
        Me.cmdLoadItem.UseVisualStyleBackColor = False
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'frmAddTxModifyDLG
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(394, 97)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdLoadItem)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtTaxValue)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAddTxModifyDLG"
        Me.Text = "Modify Tax Value"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtTaxValue As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdLoadItem As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
End Class
