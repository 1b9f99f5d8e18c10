<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMasOEConfQuoteDLG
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

    Friend WithEvents grpSaveWorkOrder As System.Windows.Forms.GroupBox
    Friend WithEvents lblCustomerOrderRef As System.Windows.Forms.Label
    Friend WithEvents cmbShipMethod As System.Windows.Forms.ComboBox
    Friend WithEvents lblShipMethod As System.Windows.Forms.Label
    Friend WithEvents DateTimeDateReq As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblDueDate As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbStatus As System.Windows.Forms.ComboBox
    Friend WithEvents txtTimeRequired As System.Windows.Forms.TextBox
    Friend WithEvents lblTimeRequired As System.Windows.Forms.Label
    Friend WithEvents cmdSaveAsQuotation As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents txtNewQuotationName As System.Windows.Forms.TextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMasOEConfQuoteDLG))
        Me.grpSaveWorkOrder = New System.Windows.Forms.GroupBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdSaveAsQuotation = New System.Windows.Forms.Button
        Me.txtTimeRequired = New System.Windows.Forms.TextBox
        Me.lblTimeRequired = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmbStatus = New System.Windows.Forms.ComboBox
        Me.lblCustomerOrderRef = New System.Windows.Forms.Label
        Me.txtNewQuotationName = New System.Windows.Forms.TextBox
        Me.cmbShipMethod = New System.Windows.Forms.ComboBox
        Me.lblShipMethod = New System.Windows.Forms.Label
        Me.DateTimeDateReq = New System.Windows.Forms.DateTimePicker
        Me.lblDueDate = New System.Windows.Forms.Label
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.grpSaveWorkOrder.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grpSaveWorkOrder
        '
        Me.grpSaveWorkOrder.Controls.Add(Me.cmdOK)
        Me.grpSaveWorkOrder.Controls.Add(Me.cmdSaveAsQuotation)
        Me.grpSaveWorkOrder.Controls.Add(Me.txtTimeRequired)
        Me.grpSaveWorkOrder.Controls.Add(Me.lblTimeRequired)
        Me.grpSaveWorkOrder.Controls.Add(Me.Label1)
        Me.grpSaveWorkOrder.Controls.Add(Me.cmbStatus)
        Me.grpSaveWorkOrder.Controls.Add(Me.lblCustomerOrderRef)
        Me.grpSaveWorkOrder.Controls.Add(Me.txtNewQuotationName)
        Me.grpSaveWorkOrder.Controls.Add(Me.cmbShipMethod)
        Me.grpSaveWorkOrder.Controls.Add(Me.lblShipMethod)
        Me.grpSaveWorkOrder.Controls.Add(Me.DateTimeDateReq)
        Me.grpSaveWorkOrder.Controls.Add(Me.lblDueDate)
        Me.grpSaveWorkOrder.Location = New System.Drawing.Point(8, 0)
        Me.grpSaveWorkOrder.Name = "grpSaveWorkOrder"
        Me.grpSaveWorkOrder.Size = New System.Drawing.Size(560, 200)
        Me.grpSaveWorkOrder.TabIndex = 2
        Me.grpSaveWorkOrder.TabStop = False
        '
        'cmdOK
        '
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.Location = New System.Drawing.Point(48, 160)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(30, 30)
        Me.cmdOK.TabIndex = 197
        Me.cmdOK.UseVisualStyleBackColor = False
        '
        'cmdSaveAsQuotation
        '
        Me.cmdSaveAsQuotation.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSaveAsQuotation.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSaveAsQuotation.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdSaveAsQuotation.Image = CType(resources.GetObject("cmdSaveAsQuotation.Image"), System.Drawing.Image)
        Me.cmdSaveAsQuotation.Location = New System.Drawing.Point(8, 160)
        Me.cmdSaveAsQuotation.Name = "cmdSaveAsQuotation"
        Me.cmdSaveAsQuotation.Size = New System.Drawing.Size(30, 30)
        Me.cmdSaveAsQuotation.TabIndex = 196
        Me.cmdSaveAsQuotation.UseVisualStyleBackColor = False
        '
        'txtTimeRequired
        '
        Me.txtTimeRequired.BackColor = System.Drawing.SystemColors.Window
        Me.txtTimeRequired.Location = New System.Drawing.Point(248, 40)
        Me.txtTimeRequired.Name = "txtTimeRequired"
        Me.txtTimeRequired.Size = New System.Drawing.Size(96, 20)
        Me.txtTimeRequired.TabIndex = 194
        '
        'lblTimeRequired
        '
        Me.lblTimeRequired.AutoSize = True
        Me.lblTimeRequired.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTimeRequired.Location = New System.Drawing.Point(248, 22)
        Me.lblTimeRequired.Name = "lblTimeRequired"
        Me.lblTimeRequired.Size = New System.Drawing.Size(67, 13)
        Me.lblTimeRequired.TabIndex = 195
        Me.lblTimeRequired.Text = "Time - hhmm"
        Me.lblTimeRequired.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(248, 119)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(37, 13)
        Me.Label1.TabIndex = 193
        Me.Label1.Text = "Status"
        '
        'cmbStatus
        '
        Me.cmbStatus.FormattingEnabled = True
        Me.cmbStatus.Items.AddRange(New Object() {"New", "Template"})
        Me.cmbStatus.Location = New System.Drawing.Point(248, 136)
        Me.cmbStatus.Name = "cmbStatus"
        Me.cmbStatus.Size = New System.Drawing.Size(96, 21)
        Me.cmbStatus.TabIndex = 4
        '
        'lblCustomerOrderRef
        '
        Me.lblCustomerOrderRef.Location = New System.Drawing.Point(8, 120)
        Me.lblCustomerOrderRef.Name = "lblCustomerOrderRef"
        Me.lblCustomerOrderRef.Size = New System.Drawing.Size(112, 16)
        Me.lblCustomerOrderRef.TabIndex = 183
        Me.lblCustomerOrderRef.Text = "New Quotation Name"
        '
        'txtNewQuotationName
        '
        Me.txtNewQuotationName.Location = New System.Drawing.Point(8, 136)
        Me.txtNewQuotationName.Name = "txtNewQuotationName"
        Me.txtNewQuotationName.Size = New System.Drawing.Size(224, 20)
        Me.txtNewQuotationName.TabIndex = 3
        '
        'cmbShipMethod
        '
        Me.cmbShipMethod.BackColor = System.Drawing.Color.Cornsilk
        Me.cmbShipMethod.Location = New System.Drawing.Point(8, 88)
        Me.cmbShipMethod.Name = "cmbShipMethod"
        Me.cmbShipMethod.Size = New System.Drawing.Size(224, 21)
        Me.cmbShipMethod.TabIndex = 2
        '
        'lblShipMethod
        '
        Me.lblShipMethod.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShipMethod.Location = New System.Drawing.Point(8, 72)
        Me.lblShipMethod.Name = "lblShipMethod"
        Me.lblShipMethod.Size = New System.Drawing.Size(100, 16)
        Me.lblShipMethod.TabIndex = 180
        Me.lblShipMethod.Text = "Ship Method"
        '
        'DateTimeDateReq
        '
        Me.DateTimeDateReq.Location = New System.Drawing.Point(8, 40)
        Me.DateTimeDateReq.Name = "DateTimeDateReq"
        Me.DateTimeDateReq.Size = New System.Drawing.Size(224, 20)
        Me.DateTimeDateReq.TabIndex = 0
        '
        'lblDueDate
        '
        Me.lblDueDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDueDate.Location = New System.Drawing.Point(8, 24)
        Me.lblDueDate.Name = "lblDueDate"
        Me.lblDueDate.Size = New System.Drawing.Size(80, 16)
        Me.lblDueDate.TabIndex = 174
        Me.lblDueDate.Text = "Date Required "
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'frmMasOEConfQuoteDLG
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(575, 209)
        Me.Controls.Add(Me.grpSaveWorkOrder)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMasOEConfQuoteDLG"
        Me.Text = "Confirm Quotation - Product Configuration"
        Me.grpSaveWorkOrder.ResumeLayout(False)
        Me.grpSaveWorkOrder.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
