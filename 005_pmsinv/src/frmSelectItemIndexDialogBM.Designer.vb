<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectItemIndexDialogBM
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelectItemIndexDialogBM))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblParent = New System.Windows.Forms.Label
        Me.RadioItemNumber = New System.Windows.Forms.RadioButton
        Me.cmbItemNo = New System.Windows.Forms.ComboBox
        Me.RadioDesc = New System.Windows.Forms.RadioButton
        Me.txtItemDesc = New System.Windows.Forms.TextBox
        Me.lblRecords = New System.Windows.Forms.Label
        Me.cmdPrevious = New System.Windows.Forms.Button
        Me.cmdNext = New System.Windows.Forms.Button
        Me.cmdFind = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.GroupBox1.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblParent)
        Me.GroupBox1.Controls.Add(Me.RadioItemNumber)
        Me.GroupBox1.Controls.Add(Me.cmbItemNo)
        Me.GroupBox1.Controls.Add(Me.RadioDesc)
        Me.GroupBox1.Controls.Add(Me.txtItemDesc)
        Me.GroupBox1.Controls.Add(Me.lblRecords)
        Me.GroupBox1.Controls.Add(Me.cmdPrevious)
        Me.GroupBox1.Controls.Add(Me.cmdNext)
        Me.GroupBox1.Controls.Add(Me.cmdFind)
        Me.GroupBox1.Controls.Add(Me.cmdOK)
        Me.GroupBox1.Controls.Add(Me.cmdCancel)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(408, 162)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'lblParent
        '
        Me.lblParent.AutoSize = True
        Me.lblParent.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblParent.Location = New System.Drawing.Point(8, 18)
        Me.lblParent.Text = "Child item for:"
        Me.lblParent.Name = "lblParent"
        Me.lblParent.TabIndex = 1
        '
        'RadioItemNumber
        '
        Me.RadioItemNumber.AutoSize = True
        Me.RadioItemNumber.Checked = True
        Me.RadioItemNumber.Location = New System.Drawing.Point(8, 44)
        Me.RadioItemNumber.Text = "Item No"
        Me.RadioItemNumber.Name = "RadioItemNumber"
        Me.RadioItemNumber.TabIndex = 2
        '
        'cmbItemNo
        '
        Me.cmbItemNo.Location = New System.Drawing.Point(96, 42)
        Me.cmbItemNo.Size = New System.Drawing.Size(200, 21)
        Me.cmbItemNo.Name = "cmbItemNo"
        Me.cmbItemNo.TabIndex = 3
        '
        'RadioDesc
        '
        Me.RadioDesc.AutoSize = True
        Me.RadioDesc.Location = New System.Drawing.Point(8, 72)
        Me.RadioDesc.Text = "Description"
        Me.RadioDesc.Name = "RadioDesc"
        Me.RadioDesc.TabIndex = 4
        '
        'txtItemDesc
        '
        Me.txtItemDesc.Location = New System.Drawing.Point(96, 70)
        Me.txtItemDesc.Size = New System.Drawing.Size(300, 20)
        Me.txtItemDesc.Name = "txtItemDesc"
        Me.txtItemDesc.TabIndex = 5
        '
        'lblRecords
        '
        Me.lblRecords.AutoSize = True
        Me.lblRecords.Location = New System.Drawing.Point(104, 105)
        Me.lblRecords.Text = "Item"
        Me.lblRecords.Name = "lblRecords"
        Me.lblRecords.TabIndex = 6
        '
        'cmdPrevious
        '
        Me.cmdPrevious.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrevious.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPrevious.Image = CType(resources.GetObject("cmdPrevious.Image"), System.Drawing.Image)
        Me.cmdPrevious.Location = New System.Drawing.Point(8, 100)
        Me.cmdPrevious.Size = New System.Drawing.Size(23, 23)
        Me.cmdPrevious.Name = "cmdPrevious"
        Me.cmdPrevious.TabIndex = 7
        Me.cmdPrevious.UseVisualStyleBackColor = False
        '
        'cmdNext
        '
        Me.cmdNext.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNext.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdNext.Image = CType(resources.GetObject("cmdNext.Image"), System.Drawing.Image)
        Me.cmdNext.Location = New System.Drawing.Point(32, 100)
        Me.cmdNext.Size = New System.Drawing.Size(23, 23)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.TabIndex = 8
        Me.cmdNext.UseVisualStyleBackColor = False
        '
        'cmdFind
        '
        Me.cmdFind.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFind.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdFind.Image = CType(resources.GetObject("cmdFind.Image"), System.Drawing.Image)
        Me.cmdFind.Location = New System.Drawing.Point(56, 100)
        Me.cmdFind.Size = New System.Drawing.Size(23, 23)
        Me.cmdFind.Name = "cmdFind"
        Me.cmdFind.TabIndex = 9
        Me.cmdFind.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.Location = New System.Drawing.Point(8, 130)
        Me.cmdOK.Size = New System.Drawing.Size(23, 23)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.TabIndex = 10
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.Location = New System.Drawing.Point(32, 130)
        Me.cmdCancel.Size = New System.Drawing.Size(23, 23)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'frmSelectItemIndexDialogBM
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(424, 176)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSelectItemIndexDialogBM"
        Me.ShowInTaskbar = False
        Me.Text = "Select Child Item"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblParent As System.Windows.Forms.Label
    Friend WithEvents RadioItemNumber As System.Windows.Forms.RadioButton
    Friend WithEvents cmbItemNo As System.Windows.Forms.ComboBox
    Friend WithEvents RadioDesc As System.Windows.Forms.RadioButton
    Friend WithEvents txtItemDesc As System.Windows.Forms.TextBox
    Friend WithEvents lblRecords As System.Windows.Forms.Label
    Friend WithEvents cmdPrevious As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdFind As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
End Class
