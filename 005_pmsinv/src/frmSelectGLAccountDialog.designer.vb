<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectGLAccountDialog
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

    Friend WithEvents RadioNumber As System.Windows.Forms.RadioButton
    Friend WithEvents RadioName As System.Windows.Forms.RadioButton
    Friend WithEvents txtAccountName As System.Windows.Forms.TextBox
    Friend WithEvents cmbAccountType As System.Windows.Forms.ComboBox
    Friend WithEvents cmbAccountID As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdPrevious As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdFind As System.Windows.Forms.Button
    Friend WithEvents cmdSaveIndexAsFile As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelectGLAccountDialog))
        Me.RadioNumber = New System.Windows.Forms.RadioButton
        Me.RadioName = New System.Windows.Forms.RadioButton
        Me.txtAccountName = New System.Windows.Forms.TextBox
        Me.cmdSaveIndexAsFile = New System.Windows.Forms.Button
        Me.cmbAccountType = New System.Windows.Forms.ComboBox
        Me.cmbAccountID = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdPrevious = New System.Windows.Forms.Button
        Me.cmdNext = New System.Windows.Forms.Button
        Me.cmdFind = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'RadioNumber
        '
        Me.RadioNumber.Checked = True
        Me.RadioNumber.Location = New System.Drawing.Point(8, 16)
        Me.RadioNumber.Name = "RadioNumber"
        Me.RadioNumber.Size = New System.Drawing.Size(104, 16)
        Me.RadioNumber.TabIndex = 28
        Me.RadioNumber.TabStop = True
        Me.RadioNumber.Text = "Account No"
        '
        'RadioName
        '
        Me.RadioName.Location = New System.Drawing.Point(184, 16)
        Me.RadioName.Name = "RadioName"
        Me.RadioName.Size = New System.Drawing.Size(104, 16)
        Me.RadioName.TabIndex = 36
        Me.RadioName.Text = "Account Name"
        '
        'txtAccountName
        '
        Me.txtAccountName.Location = New System.Drawing.Point(184, 32)
        Me.txtAccountName.Name = "txtAccountName"
        Me.txtAccountName.Size = New System.Drawing.Size(160, 20)
        Me.txtAccountName.TabIndex = 29
        '
        'cmdSaveIndexAsFile
        '
        Me.cmdSaveIndexAsFile.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSaveIndexAsFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSaveIndexAsFile.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdSaveIndexAsFile.Image = CType(resources.GetObject("cmdSaveIndexAsFile.Image"), System.Drawing.Image)
        Me.cmdSaveIndexAsFile.Location = New System.Drawing.Point(128, 56)
        Me.cmdSaveIndexAsFile.Name = "cmdSaveIndexAsFile"
        Me.cmdSaveIndexAsFile.Size = New System.Drawing.Size(23, 23)
        Me.cmdSaveIndexAsFile.TabIndex = 116
        Me.cmdSaveIndexAsFile.UseVisualStyleBackColor = False
        '
        'cmbAccountType
        '
        Me.cmbAccountType.Location = New System.Drawing.Point(360, 32)
        Me.cmbAccountType.Name = "cmbAccountType"
        Me.cmbAccountType.Size = New System.Drawing.Size(168, 21)
        Me.cmbAccountType.TabIndex = 39
        '
        'cmbAccountID
        '
        Me.cmbAccountID.FormattingEnabled = True
        Me.cmbAccountID.Location = New System.Drawing.Point(8, 32)
        Me.cmbAccountID.Name = "cmbAccountID"
        Me.cmbAccountID.Size = New System.Drawing.Size(160, 21)
        Me.cmbAccountID.TabIndex = 204
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(360, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 13)
        Me.Label1.TabIndex = 205
        Me.Label1.Text = "Account Type"
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.Location = New System.Drawing.Point(104, 56)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(23, 23)
        Me.cmdCancel.TabIndex = 210
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.Location = New System.Drawing.Point(80, 56)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(23, 23)
        Me.cmdOK.TabIndex = 209
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdPrevious
        '
        Me.cmdPrevious.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrevious.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPrevious.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdPrevious.Image = CType(resources.GetObject("cmdPrevious.Image"), System.Drawing.Image)
        Me.cmdPrevious.Location = New System.Drawing.Point(8, 56)
        Me.cmdPrevious.Name = "cmdPrevious"
        Me.cmdPrevious.Size = New System.Drawing.Size(23, 23)
        Me.cmdPrevious.TabIndex = 206
        Me.cmdPrevious.UseVisualStyleBackColor = False
        '
        'cmdNext
        '
        Me.cmdNext.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNext.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdNext.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdNext.Image = CType(resources.GetObject("cmdNext.Image"), System.Drawing.Image)
        Me.cmdNext.Location = New System.Drawing.Point(32, 56)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(23, 23)
        Me.cmdNext.TabIndex = 207
        Me.cmdNext.UseVisualStyleBackColor = False
        '
        'cmdFind
        '
        Me.cmdFind.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFind.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdFind.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdFind.Image = CType(resources.GetObject("cmdFind.Image"), System.Drawing.Image)
        Me.cmdFind.Location = New System.Drawing.Point(56, 56)
        Me.cmdFind.Name = "cmdFind"
        Me.cmdFind.Size = New System.Drawing.Size(23, 23)
        Me.cmdFind.TabIndex = 208
        Me.cmdFind.UseVisualStyleBackColor = False
        '
        'frmSelectGLAccountDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(535, 87)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdPrevious)
        Me.Controls.Add(Me.cmdNext)
        Me.Controls.Add(Me.cmdFind)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmbAccountID)
        Me.Controls.Add(Me.cmdSaveIndexAsFile)
        Me.Controls.Add(Me.cmbAccountType)
        Me.Controls.Add(Me.RadioNumber)
        Me.Controls.Add(Me.RadioName)
        Me.Controls.Add(Me.txtAccountName)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSelectGLAccountDialog"
        Me.Text = "Select GL Account"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
