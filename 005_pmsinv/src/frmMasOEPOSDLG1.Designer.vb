<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMasOEPOSDLG1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMasOEPOSDLG1))
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtCCValidFrom = New System.Windows.Forms.TextBox()
        Me.txtCCValidTo = New System.Windows.Forms.TextBox()
        Me.txtAuthNo = New System.Windows.Forms.TextBox()
        Me.txtCCName = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtCardNo = New System.Windows.Forms.TextBox()
        Me.cmbCardType = New System.Windows.Forms.ComboBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.txtHHMM = New System.Windows.Forms.TextBox()
        Me.cmbAddTaxes = New System.Windows.Forms.ComboBox()
        Me.lbltotalTax = New System.Windows.Forms.Label()
        Me.lblDiscount = New System.Windows.Forms.Label()
        Me.lblNetValue = New System.Windows.Forms.Label()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lblpdfSpace = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblSaved = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblCashBalance = New System.Windows.Forms.ToolStripStatusLabel()
        Me.txtDeliveryCharge = New System.Windows.Forms.TextBox()
        Me.lblShipMethod = New System.Windows.Forms.Label()
        Me.cmbShipMethod = New System.Windows.Forms.ComboBox()
        Me.lblDelCharge = New System.Windows.Forms.Label()
        Me.ToolStripPay = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.txtValue = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.cmbPayment = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel7 = New System.Windows.Forms.ToolStripLabel()
        Me.cmbTransactions = New System.Windows.Forms.ToolStripComboBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPageCash = New System.Windows.Forms.TabPage()
        Me.TabPageCredit = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.ToolStripSave = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.btnSaveNewItems = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel5 = New System.Windows.Forms.ToolStripLabel()
        Me.cmbPrintCopies = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripLabel12 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripLabel6 = New System.Windows.Forms.ToolStripLabel()
        Me.txtNotes = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStrip5 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel4 = New System.Windows.Forms.ToolStripLabel()
        Me.cmbBankAccount = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdClose = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.cmdReset = New System.Windows.Forms.ToolStripButton()
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.ToolStripPay.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageCredit.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ToolStripSave.SuspendLayout()
        Me.ToolStrip5.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label18.Location = New System.Drawing.Point(0, 6)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(56, 13)
        Me.Label18.TabIndex = 25
        Me.Label18.Text = "Card Type"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label13.Location = New System.Drawing.Point(280, 8)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(60, 13)
        Me.Label13.TabIndex = 18
        Me.Label13.Text = "Card Name"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(192, 48)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(46, 13)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Auth No"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(104, 48)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(20, 13)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "Till"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(0, 48)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(53, 13)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "Valid from"
        '
        'txtCCValidFrom
        '
        Me.txtCCValidFrom.Location = New System.Drawing.Point(0, 64)
        Me.txtCCValidFrom.Name = "txtCCValidFrom"
        Me.txtCCValidFrom.Size = New System.Drawing.Size(104, 20)
        Me.txtCCValidFrom.TabIndex = 13
        '
        'txtCCValidTo
        '
        Me.txtCCValidTo.Location = New System.Drawing.Point(104, 64)
        Me.txtCCValidTo.Name = "txtCCValidTo"
        Me.txtCCValidTo.Size = New System.Drawing.Size(88, 20)
        Me.txtCCValidTo.TabIndex = 12
        '
        'txtAuthNo
        '
        Me.txtAuthNo.Location = New System.Drawing.Point(192, 64)
        Me.txtAuthNo.Name = "txtAuthNo"
        Me.txtAuthNo.Size = New System.Drawing.Size(56, 20)
        Me.txtAuthNo.TabIndex = 11
        '
        'txtCCName
        '
        Me.txtCCName.Location = New System.Drawing.Point(280, 24)
        Me.txtCCName.Name = "txtCCName"
        Me.txtCCName.Size = New System.Drawing.Size(170, 20)
        Me.txtCCName.TabIndex = 10
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(112, 8)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(46, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "Card No"
        '
        'txtCardNo
        '
        Me.txtCardNo.Location = New System.Drawing.Point(112, 24)
        Me.txtCardNo.Name = "txtCardNo"
        Me.txtCardNo.Size = New System.Drawing.Size(160, 20)
        Me.txtCardNo.TabIndex = 8
        '
        'cmbCardType
        '
        Me.cmbCardType.FormattingEnabled = True
        Me.cmbCardType.Items.AddRange(New Object() {"Debit Card", "Visa", "Mastercard", "Other Card"})
        Me.cmbCardType.Location = New System.Drawing.Point(0, 24)
        Me.cmbCardType.Name = "cmbCardType"
        Me.cmbCardType.Size = New System.Drawing.Size(104, 21)
        Me.cmbCardType.TabIndex = 6
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label22.Location = New System.Drawing.Point(212, 180)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(35, 13)
        Me.Label22.TabIndex = 190
        Me.Label22.Text = "hhmm"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label21.Location = New System.Drawing.Point(9, 180)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(65, 13)
        Me.Label21.TabIndex = 189
        Me.Label21.Text = "Required By"
        '
        'txtHHMM
        '
        Me.txtHHMM.BackColor = System.Drawing.Color.Cornsilk
        Me.txtHHMM.Location = New System.Drawing.Point(210, 197)
        Me.txtHHMM.Name = "txtHHMM"
        Me.txtHHMM.Size = New System.Drawing.Size(48, 20)
        Me.txtHHMM.TabIndex = 188
        '
        'cmbAddTaxes
        '
        Me.cmbAddTaxes.BackColor = System.Drawing.Color.Yellow
        Me.cmbAddTaxes.FormattingEnabled = True
        Me.cmbAddTaxes.Location = New System.Drawing.Point(467, 66)
        Me.cmbAddTaxes.Name = "cmbAddTaxes"
        Me.cmbAddTaxes.Size = New System.Drawing.Size(144, 21)
        Me.cmbAddTaxes.TabIndex = 132
        '
        'lbltotalTax
        '
        Me.lbltotalTax.AutoSize = True
        Me.lbltotalTax.ForeColor = System.Drawing.Color.DarkRed
        Me.lbltotalTax.Location = New System.Drawing.Point(467, 49)
        Me.lbltotalTax.Name = "lbltotalTax"
        Me.lbltotalTax.Size = New System.Drawing.Size(28, 13)
        Me.lbltotalTax.TabIndex = 118
        Me.lbltotalTax.Text = "Tax "
        '
        'lblDiscount
        '
        Me.lblDiscount.AutoSize = True
        Me.lblDiscount.ForeColor = System.Drawing.Color.DarkRed
        Me.lblDiscount.Location = New System.Drawing.Point(467, 11)
        Me.lblDiscount.Name = "lblDiscount"
        Me.lblDiscount.Size = New System.Drawing.Size(55, 13)
        Me.lblDiscount.TabIndex = 25
        Me.lblDiscount.Text = "Discount: "
        '
        'lblNetValue
        '
        Me.lblNetValue.AutoSize = True
        Me.lblNetValue.Location = New System.Drawing.Point(467, 31)
        Me.lblNetValue.Name = "lblNetValue"
        Me.lblNetValue.Size = New System.Drawing.Size(30, 13)
        Me.lblNetValue.TabIndex = 24
        Me.lblNetValue.Text = "Net: "
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblpdfSpace, Me.lblSaved, Me.lblCashBalance})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 259)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(632, 22)
        Me.StatusStrip1.TabIndex = 5
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblpdfSpace
        '
        Me.lblpdfSpace.AutoSize = False
        Me.lblpdfSpace.Name = "lblpdfSpace"
        Me.lblpdfSpace.Size = New System.Drawing.Size(20, 17)
        '
        'lblSaved
        '
        Me.lblSaved.AutoSize = False
        Me.lblSaved.ForeColor = System.Drawing.Color.DarkBlue
        Me.lblSaved.Name = "lblSaved"
        Me.lblSaved.Size = New System.Drawing.Size(275, 17)
        '
        'lblCashBalance
        '
        Me.lblCashBalance.ForeColor = System.Drawing.Color.DarkRed
        Me.lblCashBalance.Name = "lblCashBalance"
        Me.lblCashBalance.Size = New System.Drawing.Size(78, 17)
        Me.lblCashBalance.Text = "Change Given:"
        '
        'txtDeliveryCharge
        '
        Me.txtDeliveryCharge.Location = New System.Drawing.Point(467, 114)
        Me.txtDeliveryCharge.Name = "txtDeliveryCharge"
        Me.txtDeliveryCharge.Size = New System.Drawing.Size(147, 20)
        Me.txtDeliveryCharge.TabIndex = 195
        '
        'lblShipMethod
        '
        Me.lblShipMethod.AutoSize = True
        Me.lblShipMethod.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShipMethod.Location = New System.Drawing.Point(276, 179)
        Me.lblShipMethod.Name = "lblShipMethod"
        Me.lblShipMethod.Size = New System.Drawing.Size(84, 13)
        Me.lblShipMethod.TabIndex = 194
        Me.lblShipMethod.Text = "Delivery Method"
        '
        'cmbShipMethod
        '
        Me.cmbShipMethod.FormattingEnabled = True
        Me.cmbShipMethod.Items.AddRange(New Object() {"Debit Card", "Visa", "Mastercard", "Other Card"})
        Me.cmbShipMethod.Location = New System.Drawing.Point(279, 196)
        Me.cmbShipMethod.Name = "cmbShipMethod"
        Me.cmbShipMethod.Size = New System.Drawing.Size(197, 21)
        Me.cmbShipMethod.TabIndex = 193
        '
        'lblDelCharge
        '
        Me.lblDelCharge.AutoSize = True
        Me.lblDelCharge.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDelCharge.Location = New System.Drawing.Point(467, 97)
        Me.lblDelCharge.Name = "lblDelCharge"
        Me.lblDelCharge.Size = New System.Drawing.Size(82, 13)
        Me.lblDelCharge.TabIndex = 192
        Me.lblDelCharge.Text = "Delivery Charge"
        '
        'ToolStripPay
        '
        Me.ToolStripPay.AutoSize = False
        Me.ToolStripPay.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripPay.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStripPay.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripPay.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.txtValue, Me.ToolStripLabel3, Me.cmbPayment, Me.ToolStripSeparator4, Me.ToolStripLabel7, Me.cmbTransactions})
        Me.ToolStripPay.Location = New System.Drawing.Point(3, 109)
        Me.ToolStripPay.Name = "ToolStripPay"
        Me.ToolStripPay.Size = New System.Drawing.Size(614, 26)
        Me.ToolStripPay.TabIndex = 196
        Me.ToolStripPay.Text = "ToolStrip1"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.AutoToolTip = True
        Me.ToolStripLabel1.ForeColor = System.Drawing.SystemColors.Desktop
        Me.ToolStripLabel1.Margin = New System.Windows.Forms.Padding(5, 1, 0, 2)
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(25, 23)
        Me.ToolStripLabel1.Text = "Pay"
        Me.ToolStripLabel1.ToolTipText = "Balance to pay"
        '
        'txtValue
        '
        Me.txtValue.AutoSize = False
        Me.txtValue.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtValue.Margin = New System.Windows.Forms.Padding(3, 0, 1, 0)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(105, 21)
        Me.txtValue.ToolTipText = "Amount to pay"
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.AutoSize = False
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(4, 23)
        '
        'cmbPayment
        '
        Me.cmbPayment.AutoSize = False
        Me.cmbPayment.BackColor = System.Drawing.Color.Bisque
        Me.cmbPayment.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.cmbPayment.ForeColor = System.Drawing.Color.DarkGreen
        Me.cmbPayment.Image = CType(resources.GetObject("cmbPayment.Image"), System.Drawing.Image)
        Me.cmbPayment.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmbPayment.Name = "cmbPayment"
        Me.cmbPayment.Size = New System.Drawing.Size(25, 18)
        Me.cmbPayment.Text = " Go "
        Me.cmbPayment.ToolTipText = "Add pay amount"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.AutoSize = False
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(25, 25)
        '
        'ToolStripLabel7
        '
        Me.ToolStripLabel7.AutoToolTip = True
        Me.ToolStripLabel7.ForeColor = System.Drawing.SystemColors.Desktop
        Me.ToolStripLabel7.Margin = New System.Windows.Forms.Padding(5, 1, 0, 2)
        Me.ToolStripLabel7.Name = "ToolStripLabel7"
        Me.ToolStripLabel7.Size = New System.Drawing.Size(28, 23)
        Me.ToolStripLabel7.Text = "Paid"
        Me.ToolStripLabel7.ToolTipText = "Preview Payments"
        '
        'cmbTransactions
        '
        Me.cmbTransactions.AutoSize = False
        Me.cmbTransactions.AutoToolTip = True
        Me.cmbTransactions.BackColor = System.Drawing.SystemColors.Info
        Me.cmbTransactions.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbTransactions.Name = "cmbTransactions"
        Me.cmbTransactions.Size = New System.Drawing.Size(220, 21)
        Me.cmbTransactions.ToolTipText = "List of payments made"
        '
        'TabControl1
        '
        Me.TabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl1.Controls.Add(Me.TabPageCash)
        Me.TabControl1.Controls.Add(Me.TabPageCredit)
        Me.TabControl1.Location = New System.Drawing.Point(8, 16)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(459, 78)
        Me.TabControl1.TabIndex = 189
        '
        'TabPageCash
        '
        Me.TabPageCash.Location = New System.Drawing.Point(4, 25)
        Me.TabPageCash.Name = "TabPageCash"
        Me.TabPageCash.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageCash.Size = New System.Drawing.Size(451, 49)
        Me.TabPageCash.TabIndex = 0
        Me.TabPageCash.Text = "Cash Payment"
        Me.TabPageCash.UseVisualStyleBackColor = True
        '
        'TabPageCredit
        '
        Me.TabPageCredit.Controls.Add(Me.cmbCardType)
        Me.TabPageCredit.Controls.Add(Me.txtCardNo)
        Me.TabPageCredit.Controls.Add(Me.Label18)
        Me.TabPageCredit.Controls.Add(Me.Label5)
        Me.TabPageCredit.Controls.Add(Me.txtCCName)
        Me.TabPageCredit.Controls.Add(Me.txtAuthNo)
        Me.TabPageCredit.Controls.Add(Me.txtCCValidTo)
        Me.TabPageCredit.Controls.Add(Me.Label13)
        Me.TabPageCredit.Controls.Add(Me.txtCCValidFrom)
        Me.TabPageCredit.Controls.Add(Me.Label8)
        Me.TabPageCredit.Controls.Add(Me.Label6)
        Me.TabPageCredit.Controls.Add(Me.Label7)
        Me.TabPageCredit.Location = New System.Drawing.Point(4, 25)
        Me.TabPageCredit.Name = "TabPageCredit"
        Me.TabPageCredit.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageCredit.Size = New System.Drawing.Size(451, 49)
        Me.TabPageCredit.TabIndex = 1
        Me.TabPageCredit.Text = "Card Payment"
        Me.TabPageCredit.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtDeliveryCharge)
        Me.GroupBox1.Controls.Add(Me.ToolStripPay)
        Me.GroupBox1.Controls.Add(Me.TabControl1)
        Me.GroupBox1.Controls.Add(Me.cmbAddTaxes)
        Me.GroupBox1.Controls.Add(Me.lblTotal)
        Me.GroupBox1.Controls.Add(Me.lblNetValue)
        Me.GroupBox1.Controls.Add(Me.lbltotalTax)
        Me.GroupBox1.Controls.Add(Me.lblDelCharge)
        Me.GroupBox1.Controls.Add(Me.lblDiscount)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 31)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(620, 138)
        Me.GroupBox1.TabIndex = 191
        Me.GroupBox1.TabStop = False
        '
        'lblTotal
        '
        Me.lblTotal.AutoSize = True
        Me.lblTotal.ForeColor = System.Drawing.Color.DarkRed
        Me.lblTotal.Location = New System.Drawing.Point(485, 117)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(37, 13)
        Me.lblTotal.TabIndex = 191
        Me.lblTotal.Text = "Total: "
        '
        'ToolStripSave
        '
        Me.ToolStripSave.AutoSize = False
        Me.ToolStripSave.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripSave.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStripSave.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripSave.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel2, Me.btnSaveNewItems, Me.ToolStripSeparator2, Me.ToolStripLabel5, Me.cmbPrintCopies, Me.ToolStripLabel12, Me.ToolStripLabel6, Me.txtNotes, Me.ToolStripSeparator5})
        Me.ToolStripSave.Location = New System.Drawing.Point(0, 231)
        Me.ToolStripSave.Name = "ToolStripSave"
        Me.ToolStripSave.Size = New System.Drawing.Size(632, 28)
        Me.ToolStripSave.TabIndex = 192
        Me.ToolStripSave.Text = "ToolStrip1"
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.AutoSize = False
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(10, 23)
        '
        'btnSaveNewItems
        '
        Me.btnSaveNewItems.Image = CType(resources.GetObject("btnSaveNewItems.Image"), System.Drawing.Image)
        Me.btnSaveNewItems.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSaveNewItems.Name = "btnSaveNewItems"
        Me.btnSaveNewItems.Size = New System.Drawing.Size(99, 25)
        Me.btnSaveNewItems.Text = " Save Payment"
        Me.btnSaveNewItems.ToolTipText = "Save payment and create sales order"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.AutoSize = False
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(25, 25)
        '
        'ToolStripLabel5
        '
        Me.ToolStripLabel5.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripLabel5.AutoSize = False
        Me.ToolStripLabel5.Name = "ToolStripLabel5"
        Me.ToolStripLabel5.Size = New System.Drawing.Size(10, 23)
        '
        'cmbPrintCopies
        '
        Me.cmbPrintCopies.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.cmbPrintCopies.AutoSize = False
        Me.cmbPrintCopies.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbPrintCopies.Items.AddRange(New Object() {"1", "2", "3"})
        Me.cmbPrintCopies.Name = "cmbPrintCopies"
        Me.cmbPrintCopies.Size = New System.Drawing.Size(40, 21)
        '
        'ToolStripLabel12
        '
        Me.ToolStripLabel12.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripLabel12.AutoToolTip = True
        Me.ToolStripLabel12.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.ToolStripLabel12.Name = "ToolStripLabel12"
        Me.ToolStripLabel12.Size = New System.Drawing.Size(39, 25)
        Me.ToolStripLabel12.Text = "Copies"
        Me.ToolStripLabel12.ToolTipText = "Default receipt print copies"
        '
        'ToolStripLabel6
        '
        Me.ToolStripLabel6.AutoToolTip = True
        Me.ToolStripLabel6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ToolStripLabel6.Name = "ToolStripLabel6"
        Me.ToolStripLabel6.Size = New System.Drawing.Size(45, 25)
        Me.ToolStripLabel6.Text = "  Note   "
        Me.ToolStripLabel6.ToolTipText = "Default receipt note"
        '
        'txtNotes
        '
        Me.txtNotes.AutoSize = False
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(300, 21)
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.AutoSize = False
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(25, 25)
        '
        'ToolStrip5
        '
        Me.ToolStrip5.AutoSize = False
        Me.ToolStrip5.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip5.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel4, Me.cmbBankAccount, Me.ToolStripSeparator10, Me.cmdClose, Me.ToolStripSeparator3, Me.cmdReset})
        Me.ToolStrip5.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip5.Name = "ToolStrip5"
        Me.ToolStrip5.Size = New System.Drawing.Size(632, 28)
        Me.ToolStrip5.TabIndex = 211
        Me.ToolStrip5.Text = "ToolStrip5"
        '
        'ToolStripLabel4
        '
        Me.ToolStripLabel4.Name = "ToolStripLabel4"
        Me.ToolStripLabel4.Size = New System.Drawing.Size(83, 25)
        Me.ToolStripLabel4.Text = "     Pay Account"
        Me.ToolStripLabel4.ToolTipText = "Select Bank Account"
        '
        'cmbBankAccount
        '
        Me.cmbBankAccount.AutoSize = False
        Me.cmbBankAccount.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbBankAccount.Name = "cmbBankAccount"
        Me.cmbBankAccount.Size = New System.Drawing.Size(350, 21)
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.AutoSize = False
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(28, 25)
        '
        'cmdClose
        '
        Me.cmdClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(23, 25)
        Me.cmdClose.ToolTipText = "Close  / Cancel"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.AutoSize = False
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(25, 25)
        '
        'cmdReset
        '
        Me.cmdReset.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.cmdReset.ForeColor = System.Drawing.Color.Red
        Me.cmdReset.Image = CType(resources.GetObject("cmdReset.Image"), System.Drawing.Image)
        Me.cmdReset.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdReset.Name = "cmdReset"
        Me.cmdReset.Size = New System.Drawing.Size(45, 25)
        Me.cmdReset.Text = " Reset "
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.Location = New System.Drawing.Point(9, 197)
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Size = New System.Drawing.Size(200, 20)
        Me.DateTimePicker1.TabIndex = 28
        '
        'frmMasOEPOSDLG1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(632, 281)
        Me.ControlBox = False
        Me.Controls.Add(Me.txtHHMM)
        Me.Controls.Add(Me.Label22)
        Me.Controls.Add(Me.ToolStrip5)
        Me.Controls.Add(Me.ToolStripSave)
        Me.Controls.Add(Me.DateTimePicker1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblShipMethod)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.cmbShipMethod)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMasOEPOSDLG1"
        Me.Text = "Confirm Cash Sale"
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ToolStripPay.ResumeLayout(False)
        Me.ToolStripPay.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageCredit.ResumeLayout(False)
        Me.TabPageCredit.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ToolStripSave.ResumeLayout(False)
        Me.ToolStripSave.PerformLayout()
        Me.ToolStrip5.ResumeLayout(False)
        Me.ToolStrip5.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtCCValidFrom As System.Windows.Forms.TextBox
    Friend WithEvents txtCCValidTo As System.Windows.Forms.TextBox
    Friend WithEvents txtAuthNo As System.Windows.Forms.TextBox
    Friend WithEvents txtCCName As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtCardNo As System.Windows.Forms.TextBox
    Friend WithEvents cmbCardType As System.Windows.Forms.ComboBox
    Friend WithEvents lblDiscount As System.Windows.Forms.Label
    Friend WithEvents lblNetValue As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtHHMM As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents lbltotalTax As System.Windows.Forms.Label
    Friend WithEvents cmbAddTaxes As System.Windows.Forms.ComboBox
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblpdfSpace As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblSaved As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblCashBalance As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageCash As System.Windows.Forms.TabPage
    Friend WithEvents TabPageCredit As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents lblShipMethod As System.Windows.Forms.Label
    Friend WithEvents cmbShipMethod As System.Windows.Forms.ComboBox
    Friend WithEvents lblDelCharge As System.Windows.Forms.Label
    Friend WithEvents txtDeliveryCharge As System.Windows.Forms.TextBox
    Friend WithEvents ToolStripSave As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btnSaveNewItems As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel5 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmbPrintCopies As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripLabel12 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripLabel6 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents txtNotes As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripPay As System.Windows.Forms.ToolStrip
    Friend WithEvents txtValue As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents cmbPayment As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmbTransactions As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStrip5 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel4 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmbBankAccount As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdClose As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdReset As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents DateTimePicker1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripLabel7 As System.Windows.Forms.ToolStripLabel
End Class
