<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectItemIndexOEDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    Friend WithEvents txtItemDesc As System.Windows.Forms.TextBox
    Friend WithEvents RadioDesc As System.Windows.Forms.RadioButton
    Friend WithEvents RadioItemNumber As System.Windows.Forms.RadioButton
    Friend WithEvents cmbCategory As System.Windows.Forms.ComboBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageSimilar As System.Windows.Forms.TabPage
    Friend WithEvents TabPageChildItems As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CheckAdditionalDetails As System.Windows.Forms.CheckBox
    Friend WithEvents ListBoxItems As System.Windows.Forms.ListBox
    Friend WithEvents CheckBoxDiscontinued As System.Windows.Forms.CheckBox
    Friend WithEvents TabPageStockDetails As System.Windows.Forms.TabPage
    Friend WithEvents CheckIsAssembly As System.Windows.Forms.CheckBox
    Friend WithEvents chkServiceItem As System.Windows.Forms.CheckBox
    Friend WithEvents RadioSupplier As System.Windows.Forms.RadioButton
    Friend WithEvents txtSupplierDesc As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdPrevious As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents cmdFind As System.Windows.Forms.Button
    Friend WithEvents cmbBuildBuy As System.Windows.Forms.ComboBox
    Friend WithEvents cmbItemNo As System.Windows.Forms.ComboBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelectItemIndexOEDialog))
        Me.txtItemDesc = New System.Windows.Forms.TextBox()
        Me.RadioDesc = New System.Windows.Forms.RadioButton()
        Me.RadioItemNumber = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbCategory = New System.Windows.Forms.ComboBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPageStockDetails = New System.Windows.Forms.TabPage()
        Me.TabPageSimilar = New System.Windows.Forms.TabPage()
        Me.TabPageChildItems = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.cmbBuildBuy = New System.Windows.Forms.ComboBox()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdPrevious = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.cmdFind = New System.Windows.Forms.Button()
        Me.RadioSupplier = New System.Windows.Forms.RadioButton()
        Me.txtSupplierDesc = New System.Windows.Forms.TextBox()
        Me.chkServiceItem = New System.Windows.Forms.CheckBox()
        Me.CheckIsAssembly = New System.Windows.Forms.CheckBox()
        Me.cmbItemNo = New System.Windows.Forms.ComboBox()
        Me.ListBoxItems = New System.Windows.Forms.ListBox()
        Me.CheckBoxDiscontinued = New System.Windows.Forms.CheckBox()
        Me.CheckAdditionalDetails = New System.Windows.Forms.CheckBox()
        Me.TabControl1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtItemDesc
        '
        Me.txtItemDesc.Location = New System.Drawing.Point(208, 40)
        Me.txtItemDesc.Name = "txtItemDesc"
        Me.txtItemDesc.Size = New System.Drawing.Size(176, 20)
        Me.txtItemDesc.TabIndex = 4
        '
        'RadioDesc
        '
        Me.RadioDesc.Location = New System.Drawing.Point(208, 23)
        Me.RadioDesc.Name = "RadioDesc"
        Me.RadioDesc.Size = New System.Drawing.Size(136, 16)
        Me.RadioDesc.TabIndex = 1
        Me.RadioDesc.Text = "Item Description"
        '
        'RadioItemNumber
        '
        Me.RadioItemNumber.Checked = True
        Me.RadioItemNumber.Location = New System.Drawing.Point(8, 23)
        Me.RadioItemNumber.Name = "RadioItemNumber"
        Me.RadioItemNumber.Size = New System.Drawing.Size(104, 16)
        Me.RadioItemNumber.TabIndex = 0
        Me.RadioItemNumber.TabStop = True
        Me.RadioItemNumber.Text = "Item No / Tag"
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.SystemColors.GrayText
        Me.Label1.Location = New System.Drawing.Point(16, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 16)
        Me.Label1.TabIndex = 119
        Me.Label1.Text = "Category"
        '
        'cmbCategory
        '
        Me.cmbCategory.Location = New System.Drawing.Point(80, 8)
        Me.cmbCategory.Name = "cmbCategory"
        Me.cmbCategory.Size = New System.Drawing.Size(184, 21)
        Me.cmbCategory.TabIndex = 0
        '
        'TabControl1
        '
        Me.TabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl1.Controls.Add(Me.TabPageStockDetails)
        Me.TabControl1.Controls.Add(Me.TabPageSimilar)
        Me.TabControl1.Controls.Add(Me.TabPageChildItems)
        Me.TabControl1.Location = New System.Drawing.Point(9, 90)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(567, 32)
        Me.TabControl1.TabIndex = 119
        '
        'TabPageStockDetails
        '
        Me.TabPageStockDetails.Location = New System.Drawing.Point(4, 25)
        Me.TabPageStockDetails.Name = "TabPageStockDetails"
        Me.TabPageStockDetails.Size = New System.Drawing.Size(559, 3)
        Me.TabPageStockDetails.TabIndex = 3
        Me.TabPageStockDetails.Text = "Stock Details"
        Me.TabPageStockDetails.UseVisualStyleBackColor = True
        '
        'TabPageSimilar
        '
        Me.TabPageSimilar.ForeColor = System.Drawing.SystemColors.GrayText
        Me.TabPageSimilar.Location = New System.Drawing.Point(4, 25)
        Me.TabPageSimilar.Name = "TabPageSimilar"
        Me.TabPageSimilar.Size = New System.Drawing.Size(559, 3)
        Me.TabPageSimilar.TabIndex = 0
        Me.TabPageSimilar.Text = "Similar Items"
        Me.TabPageSimilar.UseVisualStyleBackColor = True
        '
        'TabPageChildItems
        '
        Me.TabPageChildItems.Location = New System.Drawing.Point(4, 25)
        Me.TabPageChildItems.Name = "TabPageChildItems"
        Me.TabPageChildItems.Size = New System.Drawing.Size(559, 3)
        Me.TabPageChildItems.TabIndex = 2
        Me.TabPageChildItems.Text = "Child Items"
        Me.TabPageChildItems.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox2.Controls.Add(Me.cmbBuildBuy)
        Me.GroupBox2.Controls.Add(Me.cmdCancel)
        Me.GroupBox2.Controls.Add(Me.cmdOK)
        Me.GroupBox2.Controls.Add(Me.cmdPrevious)
        Me.GroupBox2.Controls.Add(Me.cmdNext)
        Me.GroupBox2.Controls.Add(Me.cmdFind)
        Me.GroupBox2.Controls.Add(Me.RadioSupplier)
        Me.GroupBox2.Controls.Add(Me.txtSupplierDesc)
        Me.GroupBox2.Controls.Add(Me.chkServiceItem)
        Me.GroupBox2.Controls.Add(Me.CheckIsAssembly)
        Me.GroupBox2.Controls.Add(Me.cmbItemNo)
        Me.GroupBox2.Controls.Add(Me.ListBoxItems)
        Me.GroupBox2.Controls.Add(Me.CheckBoxDiscontinued)
        Me.GroupBox2.Controls.Add(Me.TabControl1)
        Me.GroupBox2.Controls.Add(Me.RadioDesc)
        Me.GroupBox2.Controls.Add(Me.txtItemDesc)
        Me.GroupBox2.Controls.Add(Me.RadioItemNumber)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Location = New System.Drawing.Point(8, 32)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(584, 280)
        Me.GroupBox2.TabIndex = 120
        Me.GroupBox2.TabStop = False
        '
        'cmbBuildBuy
        '
        Me.cmbBuildBuy.BackColor = System.Drawing.Color.Cornsilk
        Me.cmbBuildBuy.Items.AddRange(New Object() {"Build", "Buy"})
        Me.cmbBuildBuy.Location = New System.Drawing.Point(424, 254)
        Me.cmbBuildBuy.Name = "cmbBuildBuy"
        Me.cmbBuildBuy.Size = New System.Drawing.Size(144, 21)
        Me.cmbBuildBuy.TabIndex = 133
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.Location = New System.Drawing.Point(104, 64)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(23, 23)
        Me.cmdCancel.TabIndex = 131
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.Location = New System.Drawing.Point(80, 64)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(23, 23)
        Me.cmdOK.TabIndex = 130
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdPrevious
        '
        Me.cmdPrevious.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrevious.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPrevious.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdPrevious.Image = CType(resources.GetObject("cmdPrevious.Image"), System.Drawing.Image)
        Me.cmdPrevious.Location = New System.Drawing.Point(8, 64)
        Me.cmdPrevious.Name = "cmdPrevious"
        Me.cmdPrevious.Size = New System.Drawing.Size(23, 23)
        Me.cmdPrevious.TabIndex = 127
        Me.cmdPrevious.UseVisualStyleBackColor = False
        '
        'cmdNext
        '
        Me.cmdNext.BackColor = System.Drawing.SystemColors.Control
        Me.cmdNext.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdNext.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdNext.Image = CType(resources.GetObject("cmdNext.Image"), System.Drawing.Image)
        Me.cmdNext.Location = New System.Drawing.Point(32, 64)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(23, 23)
        Me.cmdNext.TabIndex = 128
        Me.cmdNext.UseVisualStyleBackColor = False
        '
        'cmdFind
        '
        Me.cmdFind.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFind.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdFind.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdFind.Image = CType(resources.GetObject("cmdFind.Image"), System.Drawing.Image)
        Me.cmdFind.Location = New System.Drawing.Point(56, 64)
        Me.cmdFind.Name = "cmdFind"
        Me.cmdFind.Size = New System.Drawing.Size(23, 23)
        Me.cmdFind.TabIndex = 129
        Me.cmdFind.UseVisualStyleBackColor = False
        '
        'RadioSupplier
        '
        Me.RadioSupplier.Location = New System.Drawing.Point(400, 23)
        Me.RadioSupplier.Name = "RadioSupplier"
        Me.RadioSupplier.Size = New System.Drawing.Size(96, 16)
        Me.RadioSupplier.TabIndex = 125
        Me.RadioSupplier.Text = "Description 2"
        '
        'txtSupplierDesc
        '
        Me.txtSupplierDesc.Location = New System.Drawing.Point(400, 40)
        Me.txtSupplierDesc.Name = "txtSupplierDesc"
        Me.txtSupplierDesc.Size = New System.Drawing.Size(176, 20)
        Me.txtSupplierDesc.TabIndex = 126
        '
        'chkServiceItem
        '
        Me.chkServiceItem.ForeColor = System.Drawing.SystemColors.GrayText
        Me.chkServiceItem.Location = New System.Drawing.Point(248, 252)
        Me.chkServiceItem.Name = "chkServiceItem"
        Me.chkServiceItem.Size = New System.Drawing.Size(88, 24)
        Me.chkServiceItem.TabIndex = 124
        Me.chkServiceItem.Text = "Service Item"
        '
        'CheckIsAssembly
        '
        Me.CheckIsAssembly.ForeColor = System.Drawing.SystemColors.GrayText
        Me.CheckIsAssembly.Location = New System.Drawing.Point(136, 252)
        Me.CheckIsAssembly.Name = "CheckIsAssembly"
        Me.CheckIsAssembly.Size = New System.Drawing.Size(72, 24)
        Me.CheckIsAssembly.TabIndex = 123
        Me.CheckIsAssembly.Text = "Assembly"
        '
        'cmbItemNo
        '
        Me.cmbItemNo.FormattingEnabled = True
        Me.cmbItemNo.Location = New System.Drawing.Point(8, 40)
        Me.cmbItemNo.MaxDropDownItems = 15
        Me.cmbItemNo.Name = "cmbItemNo"
        Me.cmbItemNo.Size = New System.Drawing.Size(184, 21)
        Me.cmbItemNo.TabIndex = 121
        '
        'ListBoxItems
        '
        Me.ListBoxItems.Location = New System.Drawing.Point(8, 125)
        Me.ListBoxItems.Name = "ListBoxItems"
        Me.ListBoxItems.Size = New System.Drawing.Size(568, 121)
        Me.ListBoxItems.TabIndex = 122
        '
        'CheckBoxDiscontinued
        '
        Me.CheckBoxDiscontinued.ForeColor = System.Drawing.SystemColors.GrayText
        Me.CheckBoxDiscontinued.Location = New System.Drawing.Point(8, 252)
        Me.CheckBoxDiscontinued.Name = "CheckBoxDiscontinued"
        Me.CheckBoxDiscontinued.Size = New System.Drawing.Size(120, 24)
        Me.CheckBoxDiscontinued.TabIndex = 2
        Me.CheckBoxDiscontinued.Text = "Discontinued"
        '
        'CheckAdditionalDetails
        '
        Me.CheckAdditionalDetails.ForeColor = System.Drawing.SystemColors.GrayText
        Me.CheckAdditionalDetails.Location = New System.Drawing.Point(464, 8)
        Me.CheckAdditionalDetails.Name = "CheckAdditionalDetails"
        Me.CheckAdditionalDetails.Size = New System.Drawing.Size(88, 24)
        Me.CheckAdditionalDetails.TabIndex = 4
        Me.CheckAdditionalDetails.Text = "View details"
        '
        'frmSelectItemIndexOEDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(598, 318)
        Me.Controls.Add(Me.cmbCategory)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CheckAdditionalDetails)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSelectItemIndexOEDialog"
        Me.Text = "Product - Item Select"
        Me.TabControl1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
