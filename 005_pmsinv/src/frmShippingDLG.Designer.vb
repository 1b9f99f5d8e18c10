<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShippingDLG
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

    Friend WithEvents grpShippingLoad As System.Windows.Forms.GroupBox
    Friend WithEvents DataGrid1 As System.Windows.Forms.DataGrid
    Friend WithEvents cmbShipMethod As System.Windows.Forms.ComboBox
    Friend WithEvents lblShippingCharges As System.Windows.Forms.Label
    Friend WithEvents lblShippingMethod As System.Windows.Forms.Label
    Friend WithEvents lblShippingNotes As System.Windows.Forms.Label
    Friend WithEvents txtShippingNotes As System.Windows.Forms.TextBox
    Friend WithEvents grpPrintNote As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbTransactionType As System.Windows.Forms.ComboBox
    Friend WithEvents cmdPrintAdviceNote As System.Windows.Forms.Button
    Friend WithEvents lblTransactionType As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents cmdFilePath As System.Windows.Forms.Button
    Friend WithEvents lblPrint As System.Windows.Forms.Label
    Friend WithEvents cmbPrintAcrobat As System.Windows.Forms.ComboBox
    Friend WithEvents chkIncludeAddressLabels As System.Windows.Forms.CheckBox
    Friend WithEvents cmdOpenPDF As System.Windows.Forms.Button
    Friend WithEvents cmdEmail As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents NumericPrintCopies As System.Windows.Forms.NumericUpDown
    Friend WithEvents CopyToExcelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtShippingCharges As System.Windows.Forms.TextBox
    Friend WithEvents cmdLabelDefaults As System.Windows.Forms.Button
    Friend WithEvents txtDocName As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblShippingConverRate As System.Windows.Forms.Label
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblpdfSpace As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblpdfFilepath As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblPDFfilename As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel3 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblEmailStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel4 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents chkLogo As System.Windows.Forms.CheckBox
    Friend WithEvents CopyToClipboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmShippingDLG))
        Me.grpShippingLoad = New System.Windows.Forms.GroupBox
        Me.lblShippingConverRate = New System.Windows.Forms.Label
        Me.txtShippingCharges = New System.Windows.Forms.TextBox
        Me.DataGrid1 = New System.Windows.Forms.DataGrid
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CopyToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CopyToExcelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.cmbShipMethod = New System.Windows.Forms.ComboBox
        Me.lblShippingCharges = New System.Windows.Forms.Label
        Me.lblShippingMethod = New System.Windows.Forms.Label
        Me.lblShippingNotes = New System.Windows.Forms.Label
        Me.txtShippingNotes = New System.Windows.Forms.TextBox
        Me.cmbTransactionType = New System.Windows.Forms.ComboBox
        Me.lblTransactionType = New System.Windows.Forms.Label
        Me.grpPrintNote = New System.Windows.Forms.GroupBox
        Me.chkLogo = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtDocName = New System.Windows.Forms.TextBox
        Me.cmdLabelDefaults = New System.Windows.Forms.Button
        Me.NumericPrintCopies = New System.Windows.Forms.NumericUpDown
        Me.cmdEmail = New System.Windows.Forms.Button
        Me.cmdOpenPDF = New System.Windows.Forms.Button
        Me.chkIncludeAddressLabels = New System.Windows.Forms.CheckBox
        Me.lblPrint = New System.Windows.Forms.Label
        Me.cmbPrintAcrobat = New System.Windows.Forms.ComboBox
        Me.cmdFilePath = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmdPrintAdviceNote = New System.Windows.Forms.Button
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.lblpdfSpace = New System.Windows.Forms.ToolStripStatusLabel
        Me.lblpdfFilepath = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.lblPDFfilename = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel
        Me.lblEmailStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel4 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel
        Me.grpShippingLoad.SuspendLayout()
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.grpPrintNote.SuspendLayout()
        CType(Me.NumericPrintCopies, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpShippingLoad
        '
        Me.grpShippingLoad.Controls.Add(Me.lblShippingConverRate)
        Me.grpShippingLoad.Controls.Add(Me.txtShippingCharges)
        Me.grpShippingLoad.Controls.Add(Me.DataGrid1)
        Me.grpShippingLoad.Controls.Add(Me.cmbShipMethod)
        Me.grpShippingLoad.Controls.Add(Me.lblShippingCharges)
        Me.grpShippingLoad.Controls.Add(Me.lblShippingMethod)
        Me.grpShippingLoad.Controls.Add(Me.lblShippingNotes)
        Me.grpShippingLoad.Controls.Add(Me.txtShippingNotes)
        Me.grpShippingLoad.Controls.Add(Me.cmbTransactionType)
        Me.grpShippingLoad.Controls.Add(Me.lblTransactionType)
        Me.grpShippingLoad.Location = New System.Drawing.Point(8, 0)
        Me.grpShippingLoad.Name = "grpShippingLoad"
        Me.grpShippingLoad.Size = New System.Drawing.Size(904, 378)
        Me.grpShippingLoad.TabIndex = 93
        Me.grpShippingLoad.TabStop = False
        '
        'lblShippingConverRate
        '
        Me.lblShippingConverRate.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblShippingConverRate.Location = New System.Drawing.Point(16, 16)
        Me.lblShippingConverRate.Name = "lblShippingConverRate"
        Me.lblShippingConverRate.Size = New System.Drawing.Size(456, 16)
        Me.lblShippingConverRate.TabIndex = 110
        '
        'txtShippingCharges
        '
        Me.txtShippingCharges.Location = New System.Drawing.Point(240, 352)
        Me.txtShippingCharges.Name = "txtShippingCharges"
        Me.txtShippingCharges.Size = New System.Drawing.Size(192, 20)
        Me.txtShippingCharges.TabIndex = 109
        '
        'DataGrid1
        '
        Me.DataGrid1.AllowSorting = False
        Me.DataGrid1.AlternatingBackColor = System.Drawing.Color.AliceBlue
        Me.DataGrid1.BackgroundColor = System.Drawing.SystemColors.Window
        Me.DataGrid1.CaptionBackColor = System.Drawing.SystemColors.Control
        Me.DataGrid1.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGrid1.CaptionForeColor = System.Drawing.SystemColors.InactiveCaption
        Me.DataGrid1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.DataGrid1.DataMember = ""
        Me.DataGrid1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid1.Location = New System.Drawing.Point(16, 40)
        Me.DataGrid1.Name = "DataGrid1"
        Me.DataGrid1.PreferredColumnWidth = 117
        Me.DataGrid1.ReadOnly = True
        Me.DataGrid1.SelectionBackColor = System.Drawing.Color.Cornsilk
        Me.DataGrid1.SelectionForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGrid1.Size = New System.Drawing.Size(872, 288)
        Me.DataGrid1.TabIndex = 108
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CopyToClipboardToolStripMenuItem, Me.CopyToExcelToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(157, 48)
        '
        'CopyToClipboardToolStripMenuItem
        '
        Me.CopyToClipboardToolStripMenuItem.Name = "CopyToClipboardToolStripMenuItem"
        Me.CopyToClipboardToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
        Me.CopyToClipboardToolStripMenuItem.Text = "Copy to clipboard"
        '
        'CopyToExcelToolStripMenuItem
        '
        Me.CopyToExcelToolStripMenuItem.Name = "CopyToExcelToolStripMenuItem"
        Me.CopyToExcelToolStripMenuItem.Size = New System.Drawing.Size(156, 22)
        Me.CopyToExcelToolStripMenuItem.Text = "Copy to Excel"
        '
        'cmbShipMethod
        '
        Me.cmbShipMethod.BackColor = System.Drawing.Color.Cornsilk
        Me.cmbShipMethod.Location = New System.Drawing.Point(16, 352)
        Me.cmbShipMethod.Name = "cmbShipMethod"
        Me.cmbShipMethod.Size = New System.Drawing.Size(208, 21)
        Me.cmbShipMethod.TabIndex = 0
        '
        'lblShippingCharges
        '
        Me.lblShippingCharges.Location = New System.Drawing.Point(240, 335)
        Me.lblShippingCharges.Name = "lblShippingCharges"
        Me.lblShippingCharges.Size = New System.Drawing.Size(192, 16)
        Me.lblShippingCharges.TabIndex = 102
        Me.lblShippingCharges.Text = "Shipping Charges"
        '
        'lblShippingMethod
        '
        Me.lblShippingMethod.Location = New System.Drawing.Point(16, 335)
        Me.lblShippingMethod.Name = "lblShippingMethod"
        Me.lblShippingMethod.Size = New System.Drawing.Size(216, 16)
        Me.lblShippingMethod.TabIndex = 100
        Me.lblShippingMethod.Text = "Shipping Method "
        '
        'lblShippingNotes
        '
        Me.lblShippingNotes.Location = New System.Drawing.Point(448, 335)
        Me.lblShippingNotes.Name = "lblShippingNotes"
        Me.lblShippingNotes.Size = New System.Drawing.Size(263, 15)
        Me.lblShippingNotes.TabIndex = 9
        Me.lblShippingNotes.Text = "No of Packages / Notes"
        '
        'txtShippingNotes
        '
        Me.txtShippingNotes.BackColor = System.Drawing.Color.Cornsilk
        Me.txtShippingNotes.Location = New System.Drawing.Point(448, 352)
        Me.txtShippingNotes.Name = "txtShippingNotes"
        Me.txtShippingNotes.Size = New System.Drawing.Size(440, 20)
        Me.txtShippingNotes.TabIndex = 2
        '
        'cmbTransactionType
        '
        Me.cmbTransactionType.BackColor = System.Drawing.Color.Cornsilk
        Me.cmbTransactionType.Location = New System.Drawing.Point(728, 16)
        Me.cmbTransactionType.Name = "cmbTransactionType"
        Me.cmbTransactionType.Size = New System.Drawing.Size(160, 21)
        Me.cmbTransactionType.TabIndex = 2
        '
        'lblTransactionType
        '
        Me.lblTransactionType.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTransactionType.Location = New System.Drawing.Point(600, 22)
        Me.lblTransactionType.Name = "lblTransactionType"
        Me.lblTransactionType.Size = New System.Drawing.Size(128, 15)
        Me.lblTransactionType.TabIndex = 105
        Me.lblTransactionType.Text = "Stock Transaction Type"
        '
        'grpPrintNote
        '
        Me.grpPrintNote.Controls.Add(Me.chkLogo)
        Me.grpPrintNote.Controls.Add(Me.Label4)
        Me.grpPrintNote.Controls.Add(Me.txtDocName)
        Me.grpPrintNote.Controls.Add(Me.cmdLabelDefaults)
        Me.grpPrintNote.Controls.Add(Me.NumericPrintCopies)
        Me.grpPrintNote.Controls.Add(Me.cmdEmail)
        Me.grpPrintNote.Controls.Add(Me.cmdOpenPDF)
        Me.grpPrintNote.Controls.Add(Me.chkIncludeAddressLabels)
        Me.grpPrintNote.Controls.Add(Me.lblPrint)
        Me.grpPrintNote.Controls.Add(Me.cmbPrintAcrobat)
        Me.grpPrintNote.Controls.Add(Me.cmdFilePath)
        Me.grpPrintNote.Controls.Add(Me.cmdCancel)
        Me.grpPrintNote.Controls.Add(Me.Label3)
        Me.grpPrintNote.Controls.Add(Me.cmdPrintAdviceNote)
        Me.grpPrintNote.Location = New System.Drawing.Point(8, 370)
        Me.grpPrintNote.Name = "grpPrintNote"
        Me.grpPrintNote.Size = New System.Drawing.Size(904, 116)
        Me.grpPrintNote.TabIndex = 104
        Me.grpPrintNote.TabStop = False
        '
        'chkLogo
        '
        Me.chkLogo.AutoSize = True
        Me.chkLogo.Location = New System.Drawing.Point(448, 42)
        Me.chkLogo.Name = "chkLogo"
        Me.chkLogo.Size = New System.Drawing.Size(153, 17)
        Me.chkLogo.TabIndex = 189
        Me.chkLogo.Text = "Include Logo on Print Note"
        Me.chkLogo.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(468, 85)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(127, 13)
        Me.Label4.TabIndex = 188
        Me.Label4.Text = "Change Document Name"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtDocName
        '
        Me.txtDocName.BackColor = System.Drawing.Color.Cornsilk
        Me.txtDocName.Location = New System.Drawing.Point(603, 82)
        Me.txtDocName.Name = "txtDocName"
        Me.txtDocName.Size = New System.Drawing.Size(282, 20)
        Me.txtDocName.TabIndex = 187
        '
        'cmdLabelDefaults
        '
        Me.cmdLabelDefaults.BackColor = System.Drawing.Color.Linen
        Me.cmdLabelDefaults.ForeColor = System.Drawing.SystemColors.Desktop
        Me.cmdLabelDefaults.Location = New System.Drawing.Point(186, 82)
        Me.cmdLabelDefaults.Name = "cmdLabelDefaults"
        Me.cmdLabelDefaults.Size = New System.Drawing.Size(128, 21)
        Me.cmdLabelDefaults.TabIndex = 186
        Me.cmdLabelDefaults.Text = "Label Defaults"
        Me.cmdLabelDefaults.UseVisualStyleBackColor = False
        '
        'NumericPrintCopies
        '
        Me.NumericPrintCopies.BackColor = System.Drawing.Color.Cornsilk
        Me.NumericPrintCopies.Location = New System.Drawing.Point(821, 43)
        Me.NumericPrintCopies.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericPrintCopies.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericPrintCopies.Name = "NumericPrintCopies"
        Me.NumericPrintCopies.Size = New System.Drawing.Size(64, 20)
        Me.NumericPrintCopies.TabIndex = 184
        Me.NumericPrintCopies.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'cmdEmail
        '
        Me.cmdEmail.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEmail.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdEmail.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdEmail.Image = CType(resources.GetObject("cmdEmail.Image"), System.Drawing.Image)
        Me.cmdEmail.Location = New System.Drawing.Point(141, 74)
        Me.cmdEmail.Name = "cmdEmail"
        Me.cmdEmail.Size = New System.Drawing.Size(30, 30)
        Me.cmdEmail.TabIndex = 135
        Me.cmdEmail.UseVisualStyleBackColor = False
        '
        'cmdOpenPDF
        '
        Me.cmdOpenPDF.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOpenPDF.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOpenPDF.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdOpenPDF.Image = CType(resources.GetObject("cmdOpenPDF.Image"), System.Drawing.Image)
        Me.cmdOpenPDF.Location = New System.Drawing.Point(109, 74)
        Me.cmdOpenPDF.Name = "cmdOpenPDF"
        Me.cmdOpenPDF.Size = New System.Drawing.Size(30, 30)
        Me.cmdOpenPDF.TabIndex = 6
        Me.cmdOpenPDF.UseVisualStyleBackColor = False
        '
        'chkIncludeAddressLabels
        '
        Me.chkIncludeAddressLabels.AutoSize = True
        Me.chkIncludeAddressLabels.Location = New System.Drawing.Point(240, 42)
        Me.chkIncludeAddressLabels.Name = "chkIncludeAddressLabels"
        Me.chkIncludeAddressLabels.Size = New System.Drawing.Size(160, 17)
        Me.chkIncludeAddressLabels.TabIndex = 1
        Me.chkIncludeAddressLabels.Text = "Include Print Address Labels"
        Me.chkIncludeAddressLabels.UseVisualStyleBackColor = True
        '
        'lblPrint
        '
        Me.lblPrint.AutoSize = True
        Me.lblPrint.ForeColor = System.Drawing.Color.Green
        Me.lblPrint.Location = New System.Drawing.Point(13, 24)
        Me.lblPrint.Name = "lblPrint"
        Me.lblPrint.Size = New System.Drawing.Size(200, 13)
        Me.lblPrint.TabIndex = 128
        Me.lblPrint.Text = "Print Shipping Note  - Print / PDF options"
        '
        'cmbPrintAcrobat
        '
        Me.cmbPrintAcrobat.FormattingEnabled = True
        Me.cmbPrintAcrobat.Items.AddRange(New Object() {"Print Copy", "PDF File", "Both Print and PDF"})
        Me.cmbPrintAcrobat.Location = New System.Drawing.Point(13, 42)
        Me.cmbPrintAcrobat.Name = "cmbPrintAcrobat"
        Me.cmbPrintAcrobat.Size = New System.Drawing.Size(208, 21)
        Me.cmbPrintAcrobat.TabIndex = 0
        '
        'cmdFilePath
        '
        Me.cmdFilePath.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFilePath.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdFilePath.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdFilePath.Image = CType(resources.GetObject("cmdFilePath.Image"), System.Drawing.Image)
        Me.cmdFilePath.Location = New System.Drawing.Point(77, 74)
        Me.cmdFilePath.Name = "cmdFilePath"
        Me.cmdFilePath.Size = New System.Drawing.Size(30, 30)
        Me.cmdFilePath.TabIndex = 5
        Me.cmdFilePath.UseVisualStyleBackColor = False
        '
        'cmdCancel
        '
        Me.cmdCancel.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdCancel.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.Location = New System.Drawing.Point(45, 74)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(30, 30)
        Me.cmdCancel.TabIndex = 4
        Me.cmdCancel.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(743, 47)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(63, 13)
        Me.Label3.TabIndex = 112
        Me.Label3.Text = "Print Copies"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdPrintAdviceNote
        '
        Me.cmdPrintAdviceNote.BackColor = System.Drawing.SystemColors.Control
        Me.cmdPrintAdviceNote.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdPrintAdviceNote.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdPrintAdviceNote.Image = CType(resources.GetObject("cmdPrintAdviceNote.Image"), System.Drawing.Image)
        Me.cmdPrintAdviceNote.Location = New System.Drawing.Point(13, 74)
        Me.cmdPrintAdviceNote.Name = "cmdPrintAdviceNote"
        Me.cmdPrintAdviceNote.Size = New System.Drawing.Size(30, 30)
        Me.cmdPrintAdviceNote.TabIndex = 7
        Me.cmdPrintAdviceNote.UseVisualStyleBackColor = False
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblpdfSpace, Me.lblpdfFilepath, Me.ToolStripStatusLabel1, Me.lblPDFfilename, Me.ToolStripStatusLabel3, Me.lblEmailStatus, Me.ToolStripStatusLabel4, Me.ToolStripStatusLabel2})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 493)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(920, 22)
        Me.StatusStrip1.TabIndex = 105
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblpdfSpace
        '
        Me.lblpdfSpace.AutoSize = False
        Me.lblpdfSpace.Name = "lblpdfSpace"
        Me.lblpdfSpace.Size = New System.Drawing.Size(20, 17)
        '
        'lblpdfFilepath
        '
        Me.lblpdfFilepath.AutoToolTip = True
        Me.lblpdfFilepath.ForeColor = System.Drawing.SystemColors.Highlight
        Me.lblpdfFilepath.Name = "lblpdfFilepath"
        Me.lblpdfFilepath.Size = New System.Drawing.Size(41, 17)
        Me.lblpdfFilepath.Text = "filepath"
        Me.lblpdfFilepath.ToolTipText = "pdf file path"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.AutoSize = False
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(20, 17)
        '
        'lblPDFfilename
        '
        Me.lblPDFfilename.ForeColor = System.Drawing.Color.DarkBlue
        Me.lblPDFfilename.Name = "lblPDFfilename"
        Me.lblPDFfilename.Size = New System.Drawing.Size(64, 17)
        Me.lblPDFfilename.Text = "pdf filename"
        '
        'ToolStripStatusLabel3
        '
        Me.ToolStripStatusLabel3.AutoSize = False
        Me.ToolStripStatusLabel3.Name = "ToolStripStatusLabel3"
        Me.ToolStripStatusLabel3.Size = New System.Drawing.Size(20, 17)
        '
        'lblEmailStatus
        '
        Me.lblEmailStatus.AutoSize = False
        Me.lblEmailStatus.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblEmailStatus.Name = "lblEmailStatus"
        Me.lblEmailStatus.Size = New System.Drawing.Size(250, 17)
        '
        'ToolStripStatusLabel4
        '
        Me.ToolStripStatusLabel4.AutoSize = False
        Me.ToolStripStatusLabel4.Name = "ToolStripStatusLabel4"
        Me.ToolStripStatusLabel4.Size = New System.Drawing.Size(20, 17)
        '
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.AutoSize = False
        Me.ToolStripStatusLabel2.ForeColor = System.Drawing.Color.DarkGreen
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(250, 17)
        '
        'frmShippingDLG
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(920, 515)
        Me.ControlBox = False
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.grpPrintNote)
        Me.Controls.Add(Me.grpShippingLoad)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmShippingDLG"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Create Shipment"
        Me.grpShippingLoad.ResumeLayout(False)
        Me.grpShippingLoad.PerformLayout()
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.grpPrintNote.ResumeLayout(False)
        Me.grpPrintNote.PerformLayout()
        CType(Me.NumericPrintCopies, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
