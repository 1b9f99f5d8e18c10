<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAdrDetailsDLG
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAdrDetailsDLG))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lblAccount = New System.Windows.Forms.Label
        Me.lblAddressType = New System.Windows.Forms.Label
        Me.cmbAddressType = New System.Windows.Forms.ComboBox
        Me.lblLine1 = New System.Windows.Forms.Label
        Me.txtLine1 = New System.Windows.Forms.TextBox
        Me.txtLine2 = New System.Windows.Forms.TextBox
        Me.txtLine3 = New System.Windows.Forms.TextBox
        Me.lblPostCode = New System.Windows.Forms.Label
        Me.txtPostCode = New System.Windows.Forms.TextBox
        Me.lblCountry = New System.Windows.Forms.Label
        Me.txtCountry = New System.Windows.Forms.TextBox
        Me.lblTelNo = New System.Windows.Forms.Label
        Me.txtTelNo = New System.Windows.Forms.TextBox
        Me.lbleMail = New System.Windows.Forms.Label
        Me.txteMail = New System.Windows.Forms.TextBox
        Me.lblFaxNo = New System.Windows.Forms.Label
        Me.txtFaxNo = New System.Windows.Forms.TextBox
        Me.lblContact = New System.Windows.Forms.Label
        Me.txtContact = New System.Windows.Forms.TextBox
        Me.lblRecords = New System.Windows.Forms.Label
        Me.btnPrevious = New System.Windows.Forms.Button
        Me.btnNext = New System.Windows.Forms.Button
        Me.btnAddNewItem = New System.Windows.Forms.Button
        Me.btnUpdate = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.GroupBox1.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblAccount)
        Me.GroupBox1.Controls.Add(Me.lblAddressType)
        Me.GroupBox1.Controls.Add(Me.cmbAddressType)
        Me.GroupBox1.Controls.Add(Me.lblLine1)
        Me.GroupBox1.Controls.Add(Me.txtLine1)
        Me.GroupBox1.Controls.Add(Me.txtLine2)
        Me.GroupBox1.Controls.Add(Me.txtLine3)
        Me.GroupBox1.Controls.Add(Me.lblPostCode)
        Me.GroupBox1.Controls.Add(Me.txtPostCode)
        Me.GroupBox1.Controls.Add(Me.lblCountry)
        Me.GroupBox1.Controls.Add(Me.txtCountry)
        Me.GroupBox1.Controls.Add(Me.lblTelNo)
        Me.GroupBox1.Controls.Add(Me.txtTelNo)
        Me.GroupBox1.Controls.Add(Me.lbleMail)
        Me.GroupBox1.Controls.Add(Me.txteMail)
        Me.GroupBox1.Controls.Add(Me.lblFaxNo)
        Me.GroupBox1.Controls.Add(Me.txtFaxNo)
        Me.GroupBox1.Controls.Add(Me.lblContact)
        Me.GroupBox1.Controls.Add(Me.txtContact)
        Me.GroupBox1.Controls.Add(Me.lblRecords)
        Me.GroupBox1.Controls.Add(Me.btnPrevious)
        Me.GroupBox1.Controls.Add(Me.btnNext)
        Me.GroupBox1.Controls.Add(Me.btnAddNewItem)
        Me.GroupBox1.Controls.Add(Me.btnUpdate)
        Me.GroupBox1.Controls.Add(Me.btnDelete)
        Me.GroupBox1.Controls.Add(Me.cmdOK)
        Me.GroupBox1.Controls.Add(Me.cmdCancel)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(368, 372)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'lblAccount
        '
        Me.lblAccount.AutoSize = True
        Me.lblAccount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAccount.Location = New System.Drawing.Point(8, 18)
        Me.lblAccount.Text = "Account"
        Me.lblAccount.Name = "lblAccount"
        Me.lblAccount.TabIndex = 1
        '
        'lblAddressType
        '
        Me.lblAddressType.AutoSize = True
        Me.lblAddressType.Location = New System.Drawing.Point(8, 45)
        Me.lblAddressType.Text = "Address Type"
        Me.lblAddressType.Name = "lblAddressType"
        Me.lblAddressType.TabIndex = 2
        '
        'cmbAddressType
        '
        Me.cmbAddressType.Location = New System.Drawing.Point(96, 42)
        Me.cmbAddressType.Size = New System.Drawing.Size(160, 21)
        Me.cmbAddressType.Name = "cmbAddressType"
        Me.cmbAddressType.TabIndex = 3
        '
        'lblLine1
        '
        Me.lblLine1.AutoSize = True
        Me.lblLine1.Location = New System.Drawing.Point(8, 73)
        Me.lblLine1.Text = "Address"
        Me.lblLine1.Name = "lblLine1"
        Me.lblLine1.TabIndex = 4
        '
        'txtLine1
        '
        Me.txtLine1.Location = New System.Drawing.Point(96, 70)
        Me.txtLine1.Size = New System.Drawing.Size(260, 20)
        Me.txtLine1.MaxLength = 50
        Me.txtLine1.Name = "txtLine1"
        Me.txtLine1.TabIndex = 5
        '
        'txtLine2
        '
        Me.txtLine2.Location = New System.Drawing.Point(96, 96)
        Me.txtLine2.Size = New System.Drawing.Size(260, 20)
        Me.txtLine2.MaxLength = 50
        Me.txtLine2.Name = "txtLine2"
        Me.txtLine2.TabIndex = 6
        '
        'txtLine3
        '
        Me.txtLine3.Location = New System.Drawing.Point(96, 122)
        Me.txtLine3.Size = New System.Drawing.Size(260, 20)
        Me.txtLine3.MaxLength = 50
        Me.txtLine3.Name = "txtLine3"
        Me.txtLine3.TabIndex = 7
        '
        'lblPostCode
        '
        Me.lblPostCode.AutoSize = True
        Me.lblPostCode.Location = New System.Drawing.Point(8, 151)
        Me.lblPostCode.Text = "Post Code"
        Me.lblPostCode.Name = "lblPostCode"
        Me.lblPostCode.TabIndex = 8
        '
        'txtPostCode
        '
        Me.txtPostCode.Location = New System.Drawing.Point(96, 148)
        Me.txtPostCode.Size = New System.Drawing.Size(260, 20)
        Me.txtPostCode.MaxLength = 50
        Me.txtPostCode.Name = "txtPostCode"
        Me.txtPostCode.TabIndex = 9
        '
        'lblCountry
        '
        Me.lblCountry.AutoSize = True
        Me.lblCountry.Location = New System.Drawing.Point(8, 177)
        Me.lblCountry.Text = "Country"
        Me.lblCountry.Name = "lblCountry"
        Me.lblCountry.TabIndex = 10
        '
        'txtCountry
        '
        Me.txtCountry.Location = New System.Drawing.Point(96, 174)
        Me.txtCountry.Size = New System.Drawing.Size(260, 20)
        Me.txtCountry.MaxLength = 50
        Me.txtCountry.Name = "txtCountry"
        Me.txtCountry.TabIndex = 11
        '
        'lblTelNo
        '
        Me.lblTelNo.AutoSize = True
        Me.lblTelNo.Location = New System.Drawing.Point(8, 203)
        Me.lblTelNo.Text = "Tel No"
        Me.lblTelNo.Name = "lblTelNo"
        Me.lblTelNo.TabIndex = 12
        '
        'txtTelNo
        '
        Me.txtTelNo.Location = New System.Drawing.Point(96, 200)
        Me.txtTelNo.Size = New System.Drawing.Size(260, 20)
        Me.txtTelNo.MaxLength = 50
        Me.txtTelNo.Name = "txtTelNo"
        Me.txtTelNo.TabIndex = 13
        '
        'lbleMail
        '
        Me.lbleMail.AutoSize = True
        Me.lbleMail.Location = New System.Drawing.Point(8, 229)
        Me.lbleMail.Text = "e-Mail"
        Me.lbleMail.Name = "lbleMail"
        Me.lbleMail.TabIndex = 14
        '
        'txteMail
        '
        Me.txteMail.Location = New System.Drawing.Point(96, 226)
        Me.txteMail.Size = New System.Drawing.Size(260, 20)
        Me.txteMail.MaxLength = 50
        Me.txteMail.Name = "txteMail"
        Me.txteMail.TabIndex = 15
        '
        'lblFaxNo
        '
        Me.lblFaxNo.AutoSize = True
        Me.lblFaxNo.Location = New System.Drawing.Point(8, 255)
        Me.lblFaxNo.Text = "Fax No"
        Me.lblFaxNo.Name = "lblFaxNo"
        Me.lblFaxNo.TabIndex = 16
        '
        'txtFaxNo
        '
        Me.txtFaxNo.Location = New System.Drawing.Point(96, 252)
        Me.txtFaxNo.Size = New System.Drawing.Size(260, 20)
        Me.txtFaxNo.MaxLength = 50
        Me.txtFaxNo.Name = "txtFaxNo"
        Me.txtFaxNo.TabIndex = 17
        '
        'lblContact
        '
        Me.lblContact.AutoSize = True
        Me.lblContact.Location = New System.Drawing.Point(8, 281)
        Me.lblContact.Text = "Contact"
        Me.lblContact.Name = "lblContact"
        Me.lblContact.TabIndex = 18
        '
        'txtContact
        '
        Me.txtContact.Location = New System.Drawing.Point(96, 278)
        Me.txtContact.Size = New System.Drawing.Size(260, 20)
        Me.txtContact.MaxLength = 50
        Me.txtContact.Name = "txtContact"
        Me.txtContact.TabIndex = 19
        '
        'lblRecords
        '
        Me.lblRecords.AutoSize = True
        Me.lblRecords.Location = New System.Drawing.Point(96, 315)
        Me.lblRecords.Text = "Address"
        Me.lblRecords.Name = "lblRecords"
        Me.lblRecords.TabIndex = 20
        '
        'btnPrevious
        '
        Me.btnPrevious.BackColor = System.Drawing.SystemColors.Control
        Me.btnPrevious.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnPrevious.Image = CType(resources.GetObject("btnPrevious.Image"), System.Drawing.Image)
        Me.btnPrevious.Location = New System.Drawing.Point(8, 310)
        Me.btnPrevious.Size = New System.Drawing.Size(23, 23)
        Me.btnPrevious.Name = "btnPrevious"
        Me.btnPrevious.TabIndex = 21
        Me.btnPrevious.UseVisualStyleBackColor = False
        '
        'btnNext
        '
        Me.btnNext.BackColor = System.Drawing.SystemColors.Control
        Me.btnNext.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNext.Image = CType(resources.GetObject("btnNext.Image"), System.Drawing.Image)
        Me.btnNext.Location = New System.Drawing.Point(32, 310)
        Me.btnNext.Size = New System.Drawing.Size(23, 23)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.TabIndex = 22
        Me.btnNext.UseVisualStyleBackColor = False
        '
        'btnAddNewItem
        '
        Me.btnAddNewItem.BackColor = System.Drawing.SystemColors.Control
        Me.btnAddNewItem.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAddNewItem.Image = CType(resources.GetObject("btnAddNewItem.Image"), System.Drawing.Image)
        Me.btnAddNewItem.Location = New System.Drawing.Point(244, 310)
        Me.btnAddNewItem.Size = New System.Drawing.Size(23, 23)
        Me.btnAddNewItem.Name = "btnAddNewItem"
        Me.btnAddNewItem.TabIndex = 23
        Me.btnAddNewItem.UseVisualStyleBackColor = False
        '
        'btnUpdate
        '
        Me.btnUpdate.BackColor = System.Drawing.SystemColors.Control
        Me.btnUpdate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnUpdate.Image = CType(resources.GetObject("btnUpdate.Image"), System.Drawing.Image)
        Me.btnUpdate.Location = New System.Drawing.Point(268, 310)
        Me.btnUpdate.Size = New System.Drawing.Size(23, 23)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.TabIndex = 24
        Me.btnUpdate.UseVisualStyleBackColor = False
        '
        'btnDelete
        '
        Me.btnDelete.BackColor = System.Drawing.SystemColors.Control
        Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDelete.Image = CType(resources.GetObject("btnDelete.Image"), System.Drawing.Image)
        Me.btnDelete.Location = New System.Drawing.Point(292, 310)
        Me.btnDelete.Size = New System.Drawing.Size(23, 23)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.TabIndex = 25
        Me.btnDelete.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.Location = New System.Drawing.Point(8, 340)
        Me.cmdOK.Size = New System.Drawing.Size(23, 23)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.TabIndex = 26
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.Location = New System.Drawing.Point(32, 340)
        Me.cmdCancel.Size = New System.Drawing.Size(23, 23)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.TabIndex = 27
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'frmAdrDetailsDLG
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(384, 388)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAdrDetailsDLG"
        Me.ShowInTaskbar = False
        Me.Text = "Addresses"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblAccount As System.Windows.Forms.Label
    Friend WithEvents lblAddressType As System.Windows.Forms.Label
    Friend WithEvents cmbAddressType As System.Windows.Forms.ComboBox
    Friend WithEvents lblLine1 As System.Windows.Forms.Label
    Friend WithEvents txtLine1 As System.Windows.Forms.TextBox
    Friend WithEvents txtLine2 As System.Windows.Forms.TextBox
    Friend WithEvents txtLine3 As System.Windows.Forms.TextBox
    Friend WithEvents lblPostCode As System.Windows.Forms.Label
    Friend WithEvents txtPostCode As System.Windows.Forms.TextBox
    Friend WithEvents lblCountry As System.Windows.Forms.Label
    Friend WithEvents txtCountry As System.Windows.Forms.TextBox
    Friend WithEvents lblTelNo As System.Windows.Forms.Label
    Friend WithEvents txtTelNo As System.Windows.Forms.TextBox
    Friend WithEvents lbleMail As System.Windows.Forms.Label
    Friend WithEvents txteMail As System.Windows.Forms.TextBox
    Friend WithEvents lblFaxNo As System.Windows.Forms.Label
    Friend WithEvents txtFaxNo As System.Windows.Forms.TextBox
    Friend WithEvents lblContact As System.Windows.Forms.Label
    Friend WithEvents txtContact As System.Windows.Forms.TextBox
    Friend WithEvents lblRecords As System.Windows.Forms.Label
    Friend WithEvents btnPrevious As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnAddNewItem As System.Windows.Forms.Button
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
End Class
