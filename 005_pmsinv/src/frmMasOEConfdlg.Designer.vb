Partial Class frmMasOEConfdlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMasOEConfdlg))
        Me.grpSaveWorkOrder = New System.Windows.Forms.GroupBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.lblNewSalesOrderID = New System.Windows.Forms.Label
        Me.cmdAcceptWODetails = New System.Windows.Forms.Button
        Me.lblCustomerOrderRef = New System.Windows.Forms.Label
        Me.txtCustomerReference = New System.Windows.Forms.TextBox
        Me.cmbShipMethod = New System.Windows.Forms.ComboBox
        Me.lblShipMethod = New System.Windows.Forms.Label
        Me.txtTimeRequired = New System.Windows.Forms.TextBox
        Me.DateTimeDateReq = New System.Windows.Forms.DateTimePicker
        Me.lblDueDate = New System.Windows.Forms.Label
        Me.lblTimeRequired = New System.Windows.Forms.Label
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel
        Me.cmdAck = New System.Windows.Forms.ToolStripButton
        Me.btnFilePath = New System.Windows.Forms.ToolStripButton
        Me.btnOpenPDF = New System.Windows.Forms.ToolStripButton
        Me.btnEmailPDF = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator
        Me.lblEmailStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.chkAck = New System.Windows.Forms.CheckBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbAddressType = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtNotes = New System.Windows.Forms.TextBox
        Me.lblpdfFilepath = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.lblPDFfilename = New System.Windows.Forms.ToolStripStatusLabel
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.grpSaveWorkOrder.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        'grpSaveWorkOrder
        Me.grpSaveWorkOrder.Controls.Add(Me.cmdOK)
        Me.grpSaveWorkOrder.Controls.Add(Me.lblNewSalesOrderID)
        Me.grpSaveWorkOrder.Controls.Add(Me.cmdAcceptWODetails)
        Me.grpSaveWorkOrder.Controls.Add(Me.lblCustomerOrderRef)
        Me.grpSaveWorkOrder.Controls.Add(Me.txtCustomerReference)
        Me.grpSaveWorkOrder.Controls.Add(Me.cmbShipMethod)
        Me.grpSaveWorkOrder.Controls.Add(Me.lblShipMethod)
        Me.grpSaveWorkOrder.Controls.Add(Me.txtTimeRequired)
        Me.grpSaveWorkOrder.Controls.Add(Me.DateTimeDateReq)
        Me.grpSaveWorkOrder.Controls.Add(Me.lblDueDate)
        Me.grpSaveWorkOrder.Controls.Add(Me.lblTimeRequired)
        Me.grpSaveWorkOrder.Location = New System.Drawing.Point(8, 0)
        Me.grpSaveWorkOrder.Name = "grpSaveWorkOrder"
        Me.grpSaveWorkOrder.Size = New System.Drawing.Size(592, 192)
        Me.grpSaveWorkOrder.TabIndex = 1
        Me.grpSaveWorkOrder.TabStop = False
        'cmdOK
        Me.cmdOK.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOK.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.Location = New System.Drawing.Point(44, 154)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(30, 30)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.UseVisualStyleBackColor = False
        'lblNewSalesOrderID
        Me.lblNewSalesOrderID.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNewSalesOrderID.ForeColor = System.Drawing.Color.DarkBlue
        Me.lblNewSalesOrderID.Location = New System.Drawing.Point(144, 164)
        Me.lblNewSalesOrderID.Name = "lblNewSalesOrderID"
        Me.lblNewSalesOrderID.Size = New System.Drawing.Size(264, 16)
        Me.lblNewSalesOrderID.TabIndex = 190
        Me.lblNewSalesOrderID.Text = "New Sales Reference"
        'cmdAcceptWODetails
        Me.cmdAcceptWODetails.BackColor = System.Drawing.SystemColors.Control
        Me.cmdAcceptWODetails.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdAcceptWODetails.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdAcceptWODetails.Image = CType(resources.GetObject("cmdAcceptWODetails.Image"), System.Drawing.Image)
        Me.cmdAcceptWODetails.Location = New System.Drawing.Point(12, 154)
        Me.cmdAcceptWODetails.Name = "cmdAcceptWODetails"
        Me.cmdAcceptWODetails.Size = New System.Drawing.Size(30, 30)
        Me.cmdAcceptWODetails.TabIndex = 5
        Me.cmdAcceptWODetails.UseVisualStyleBackColor = False
        'lblCustomerOrderRef
        Me.lblCustomerOrderRef.Location = New System.Drawing.Point(8, 112)
        Me.lblCustomerOrderRef.Name = "lblCustomerOrderRef"
        Me.lblCustomerOrderRef.Size = New System.Drawing.Size(112, 16)
        Me.lblCustomerOrderRef.TabIndex = 183
        Me.lblCustomerOrderRef.Text = "Customer Order Ref"
        'txtCustomerReference
        Me.txtCustomerReference.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.txtCustomerReference.Location = New System.Drawing.Point(8, 128)
        Me.txtCustomerReference.Name = "txtCustomerReference"
        Me.txtCustomerReference.Size = New System.Drawing.Size(240, 20)
        Me.txtCustomerReference.TabIndex = 3
        'cmbShipMethod
        Me.cmbShipMethod.BackColor = System.Drawing.Color.Cornsilk
        Me.cmbShipMethod.Location = New System.Drawing.Point(8, 80)
        Me.cmbShipMethod.Name = "cmbShipMethod"
        Me.cmbShipMethod.Size = New System.Drawing.Size(240, 21)
        Me.cmbShipMethod.TabIndex = 2
        'lblShipMethod
        Me.lblShipMethod.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblShipMethod.Location = New System.Drawing.Point(8, 64)
        Me.lblShipMethod.Name = "lblShipMethod"
        Me.lblShipMethod.Size = New System.Drawing.Size(100, 16)
        Me.lblShipMethod.TabIndex = 180
        Me.lblShipMethod.Text = "Ship Method"
        'txtTimeRequired
        Me.txtTimeRequired.BackColor = System.Drawing.SystemColors.Window
        Me.txtTimeRequired.Location = New System.Drawing.Point(264, 32)
        Me.txtTimeRequired.Name = "txtTimeRequired"
        Me.txtTimeRequired.Size = New System.Drawing.Size(96, 20)
        Me.txtTimeRequired.TabIndex = 1
        'DateTimeDateReq
        Me.DateTimeDateReq.Location = New System.Drawing.Point(8, 32)
        Me.DateTimeDateReq.Name = "DateTimeDateReq"
        Me.DateTimeDateReq.Size = New System.Drawing.Size(240, 20)
        Me.DateTimeDateReq.TabIndex = 0
        'lblDueDate
        Me.lblDueDate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDueDate.Location = New System.Drawing.Point(8, 15)
        Me.lblDueDate.Name = "lblDueDate"
        Me.lblDueDate.Size = New System.Drawing.Size(80, 16)
        Me.lblDueDate.TabIndex = 174
        Me.lblDueDate.Text = "Date Required "
        'lblTimeRequired
        Me.lblTimeRequired.AutoSize = True
        Me.lblTimeRequired.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTimeRequired.Location = New System.Drawing.Point(264, 14)
        Me.lblTimeRequired.Name = "lblTimeRequired"
        Me.lblTimeRequired.Size = New System.Drawing.Size(67, 13)
        Me.lblTimeRequired.TabIndex = 175
        Me.lblTimeRequired.Text = "Time - hhmm"
        Me.lblTimeRequired.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'ErrorProvider1
        Me.ErrorProvider1.ContainerControl = Me
        'GroupBox1
        Me.GroupBox1.Controls.Add(Me.ToolStrip1)
        Me.GroupBox1.Controls.Add(Me.chkAck)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.cmbAddressType)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.txtNotes)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 184)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(592, 112)
        Me.GroupBox1.TabIndex = 194
        Me.GroupBox1.TabStop = False
        'ToolStrip1
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel2, Me.cmdAck, Me.btnFilePath, Me.btnOpenPDF, Me.btnEmailPDF, Me.ToolStripSeparator9, Me.lblEmailStatus})
        Me.ToolStrip1.Location = New System.Drawing.Point(3, 84)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(586, 25)
        Me.ToolStrip1.TabIndex = 205
        Me.ToolStrip1.Text = "ToolStrip1"
        'ToolStripStatusLabel2
        Me.ToolStripStatusLabel2.AutoSize = False
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(10, 17)
        'cmdAck
        Me.cmdAck.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.cmdAck.ForeColor = System.Drawing.Color.DarkGreen
        Me.cmdAck.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdAck.Name = "cmdAck"
        Me.cmdAck.Size = New System.Drawing.Size(32, 22)
        Me.cmdAck.Text = "PDF"
        Me.cmdAck.ToolTipText = "PDF - sales order acknowledgement"
        'btnFilePath
        Me.btnFilePath.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFilePath.Image = CType(resources.GetObject("btnFilePath.Image"), System.Drawing.Image)
        Me.btnFilePath.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnFilePath.Name = "btnFilePath"
        Me.btnFilePath.Size = New System.Drawing.Size(23, 22)
        Me.btnFilePath.ToolTipText = "PDF Document Storage Filepath"
        'btnOpenPDF
        Me.btnOpenPDF.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnOpenPDF.Image = CType(resources.GetObject("btnOpenPDF.Image"), System.Drawing.Image)
        Me.btnOpenPDF.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnOpenPDF.Name = "btnOpenPDF"
        Me.btnOpenPDF.Size = New System.Drawing.Size(23, 22)
        Me.btnOpenPDF.ToolTipText = "Open PDF Document"
        'btnEmailPDF
        Me.btnEmailPDF.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnEmailPDF.Image = CType(resources.GetObject("btnEmailPDF.Image"), System.Drawing.Image)
        Me.btnEmailPDF.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnEmailPDF.Name = "btnEmailPDF"
        Me.btnEmailPDF.Size = New System.Drawing.Size(23, 22)
        Me.btnEmailPDF.ToolTipText = "eMail PDF Document"
        'ToolStripSeparator9
        Me.ToolStripSeparator9.AutoSize = False
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(30, 25)
        'lblEmailStatus
        Me.lblEmailStatus.AutoSize = False
        Me.lblEmailStatus.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblEmailStatus.Name = "lblEmailStatus"
        Me.lblEmailStatus.Size = New System.Drawing.Size(250, 17)
        'chkAck
        Me.chkAck.AutoSize = True
        Me.chkAck.Location = New System.Drawing.Point(440, 16)
        Me.chkAck.Name = "chkAck"
        Me.chkAck.Size = New System.Drawing.Size(93, 17)
        Me.chkAck.TabIndex = 204
        Me.chkAck.Text = "Always Create"
        Me.chkAck.UseVisualStyleBackColor = True
        'Label3
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(8, 39)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(92, 13)
        Me.Label3.TabIndex = 203
        Me.Label3.Text = "Customer Address"
        'cmbAddressType
        Me.cmbAddressType.BackColor = System.Drawing.Color.Cornsilk
        Me.cmbAddressType.FormattingEnabled = True
        Me.cmbAddressType.Location = New System.Drawing.Point(8, 56)
        Me.cmbAddressType.Name = "cmbAddressType"
        Me.cmbAddressType.Size = New System.Drawing.Size(152, 21)
        Me.cmbAddressType.TabIndex = 202
        'Label2
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.Label2.Location = New System.Drawing.Point(8, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 13)
        Me.Label2.TabIndex = 198
        Me.Label2.Text = "Acknowledgment"
        'Label1
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(176, 39)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 13)
        Me.Label1.TabIndex = 197
        Me.Label1.Text = "Add Note"
        'txtNotes
        Me.txtNotes.Location = New System.Drawing.Point(176, 56)
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Size = New System.Drawing.Size(400, 20)
        Me.txtNotes.TabIndex = 196
        'lblpdfFilepath
        Me.lblpdfFilepath.AutoToolTip = True
        Me.lblpdfFilepath.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblpdfFilepath.Name = "lblpdfFilepath"
        Me.lblpdfFilepath.Size = New System.Drawing.Size(41, 17)
        Me.lblpdfFilepath.Text = "filepath"
        Me.lblpdfFilepath.ToolTipText = "pdf file path"
        'ToolStripStatusLabel1
        Me.ToolStripStatusLabel1.AutoSize = False
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(5, 17)
        'lblPDFfilename
        Me.lblPDFfilename.AutoToolTip = True
        Me.lblPDFfilename.ForeColor = System.Drawing.Color.DarkBlue
        Me.lblPDFfilename.Name = "lblPDFfilename"
        Me.lblPDFfilename.Size = New System.Drawing.Size(540, 17)
        Me.lblPDFfilename.Spring = True
        Me.lblPDFfilename.Text = "pdf file name"
        Me.lblPDFfilename.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPDFfilename.ToolTipText = "Statement / Ageing Invoices PDF file name"
        'StatusStrip1
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblpdfFilepath, Me.ToolStripStatusLabel1, Me.lblPDFfilename})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 301)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(601, 22)
        Me.StatusStrip1.TabIndex = 195
        Me.StatusStrip1.Text = "StatusStrip1"
        'frmMasOEConfdlg
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(601, 323)
        Me.ControlBox = False
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.grpSaveWorkOrder)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMasOEConfdlg"
        Me.ShowInTaskbar = False
        Me.Text = "Confirm Sales Order"
        Me.grpSaveWorkOrder.ResumeLayout(False)
        Me.grpSaveWorkOrder.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents grpSaveWorkOrder As System.Windows.Forms.GroupBox
    Friend WithEvents lblNewSalesOrderID As System.Windows.Forms.Label
    Friend WithEvents cmdAcceptWODetails As System.Windows.Forms.Button
    Friend WithEvents lblCustomerOrderRef As System.Windows.Forms.Label
    Friend WithEvents txtCustomerReference As System.Windows.Forms.TextBox
    Friend WithEvents cmbShipMethod As System.Windows.Forms.ComboBox
    Friend WithEvents lblShipMethod As System.Windows.Forms.Label
    Friend WithEvents txtTimeRequired As System.Windows.Forms.TextBox
    Friend WithEvents DateTimeDateReq As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblDueDate As System.Windows.Forms.Label
    Friend WithEvents lblTimeRequired As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbAddressType As System.Windows.Forms.ComboBox
    Friend WithEvents chkAck As System.Windows.Forms.CheckBox
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents cmdAck As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnFilePath As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnOpenPDF As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnEmailPDF As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblEmailStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip

    Friend WithEvents lblpdfFilepath As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblPDFfilename As System.Windows.Forms.ToolStripStatusLabel

    Friend WithEvents cmdOK As System.Windows.Forms.Button
End Class
