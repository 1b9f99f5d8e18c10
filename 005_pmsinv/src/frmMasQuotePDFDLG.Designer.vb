<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMasQuotePDFDLG
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents grpSaveWorkOrder As System.Windows.Forms.GroupBox
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents cmdSaveAsQuotation As System.Windows.Forms.Button
    Friend WithEvents lblQuotationText1 As System.Windows.Forms.Label
    Friend WithEvents txtQuotationDetails1 As System.Windows.Forms.TextBox
    Friend WithEvents cmdOpenPDF As System.Windows.Forms.Button
    Friend WithEvents cmdEmail As System.Windows.Forms.Button
    Friend WithEvents cmbLoc As System.Windows.Forms.ComboBox
    Friend WithEvents lblSelectLoc As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblpdfSpace As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblpdfFilepath As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblPDFfilename As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblEmailStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents cmdFilePath As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMasQuotePDFDLG))
        Me.grpSaveWorkOrder = New System.Windows.Forms.GroupBox
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdEmail = New System.Windows.Forms.Button
        Me.cmdOpenPDF = New System.Windows.Forms.Button
        Me.cmdFilePath = New System.Windows.Forms.Button
        Me.lblQuotationText1 = New System.Windows.Forms.Label
        Me.txtQuotationDetails1 = New System.Windows.Forms.TextBox
        Me.cmdSaveAsQuotation = New System.Windows.Forms.Button
        Me.lblSelectLoc = New System.Windows.Forms.Label
        Me.cmbLoc = New System.Windows.Forms.ComboBox
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.lblpdfSpace = New System.Windows.Forms.ToolStripStatusLabel
        Me.lblpdfFilepath = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel
        Me.lblPDFfilename = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.lblEmailStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.grpSaveWorkOrder.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpSaveWorkOrder
        '
        Me.grpSaveWorkOrder.Controls.Add(Me.cmdClose)
        Me.grpSaveWorkOrder.Controls.Add(Me.cmdEmail)
        Me.grpSaveWorkOrder.Controls.Add(Me.cmdOpenPDF)
        Me.grpSaveWorkOrder.Controls.Add(Me.cmdFilePath)
        Me.grpSaveWorkOrder.Controls.Add(Me.lblQuotationText1)
        Me.grpSaveWorkOrder.Controls.Add(Me.txtQuotationDetails1)
        Me.grpSaveWorkOrder.Controls.Add(Me.cmdSaveAsQuotation)
        Me.grpSaveWorkOrder.Location = New System.Drawing.Point(8, 32)
        Me.grpSaveWorkOrder.Name = "grpSaveWorkOrder"
        Me.grpSaveWorkOrder.Size = New System.Drawing.Size(768, 144)
        Me.grpSaveWorkOrder.TabIndex = 2
        Me.grpSaveWorkOrder.TabStop = False
        '
        'cmdClose
        '
        Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdClose.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdClose.Image = CType(resources.GetObject("cmdClose.Image"), System.Drawing.Image)
        Me.cmdClose.Location = New System.Drawing.Point(40, 104)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(30, 30)
        Me.cmdClose.TabIndex = 204
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdEmail
        '
        Me.cmdEmail.BackColor = System.Drawing.SystemColors.Control
        Me.cmdEmail.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdEmail.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdEmail.Image = CType(resources.GetObject("cmdEmail.Image"), System.Drawing.Image)
        Me.cmdEmail.Location = New System.Drawing.Point(136, 104)
        Me.cmdEmail.Name = "cmdEmail"
        Me.cmdEmail.Size = New System.Drawing.Size(30, 30)
        Me.cmdEmail.TabIndex = 199
        Me.cmdEmail.UseVisualStyleBackColor = False
        '
        'cmdOpenPDF
        '
        Me.cmdOpenPDF.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOpenPDF.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdOpenPDF.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdOpenPDF.Image = CType(resources.GetObject("cmdOpenPDF.Image"), System.Drawing.Image)
        Me.cmdOpenPDF.Location = New System.Drawing.Point(104, 104)
        Me.cmdOpenPDF.Name = "cmdOpenPDF"
        Me.cmdOpenPDF.Size = New System.Drawing.Size(30, 30)
        Me.cmdOpenPDF.TabIndex = 3
        Me.cmdOpenPDF.UseVisualStyleBackColor = False
        '
        'cmdFilePath
        '
        Me.cmdFilePath.BackColor = System.Drawing.SystemColors.Control
        Me.cmdFilePath.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdFilePath.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdFilePath.Image = CType(resources.GetObject("cmdFilePath.Image"), System.Drawing.Image)
        Me.cmdFilePath.Location = New System.Drawing.Point(72, 104)
        Me.cmdFilePath.Name = "cmdFilePath"
        Me.cmdFilePath.Size = New System.Drawing.Size(30, 30)
        Me.cmdFilePath.TabIndex = 2
        Me.cmdFilePath.UseVisualStyleBackColor = False
        '
        'lblQuotationText1
        '
        Me.lblQuotationText1.AutoSize = True
        Me.lblQuotationText1.Location = New System.Drawing.Point(8, 22)
        Me.lblQuotationText1.Name = "lblQuotationText1"
        Me.lblQuotationText1.Size = New System.Drawing.Size(123, 13)
        Me.lblQuotationText1.TabIndex = 193
        Me.lblQuotationText1.Text = "Standard Quotation Text"
        '
        'txtQuotationDetails1
        '
        Me.txtQuotationDetails1.BackColor = System.Drawing.SystemColors.Window
        Me.txtQuotationDetails1.Location = New System.Drawing.Point(8, 40)
        Me.txtQuotationDetails1.Multiline = True
        Me.txtQuotationDetails1.Name = "txtQuotationDetails1"
        Me.txtQuotationDetails1.Size = New System.Drawing.Size(750, 59)
        Me.txtQuotationDetails1.TabIndex = 192
        '
        'cmdSaveAsQuotation
        '
        Me.cmdSaveAsQuotation.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSaveAsQuotation.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSaveAsQuotation.ForeColor = System.Drawing.SystemColors.Control
        Me.cmdSaveAsQuotation.Image = CType(resources.GetObject("cmdSaveAsQuotation.Image"), System.Drawing.Image)
        Me.cmdSaveAsQuotation.Location = New System.Drawing.Point(8, 104)
        Me.cmdSaveAsQuotation.Name = "cmdSaveAsQuotation"
        Me.cmdSaveAsQuotation.Size = New System.Drawing.Size(30, 30)
        Me.cmdSaveAsQuotation.TabIndex = 0
        Me.cmdSaveAsQuotation.UseVisualStyleBackColor = False
        '
        'lblSelectLoc
        '
        Me.lblSelectLoc.AutoSize = True
        Me.lblSelectLoc.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSelectLoc.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSelectLoc.Location = New System.Drawing.Point(10, 14)
        Me.lblSelectLoc.Name = "lblSelectLoc"
        Me.lblSelectLoc.Size = New System.Drawing.Size(143, 13)
        Me.lblSelectLoc.TabIndex = 203
        Me.lblSelectLoc.Text = "Send to Customer Addresses"
        '
        'cmbLoc
        '
        Me.cmbLoc.BackColor = System.Drawing.Color.Cornsilk
        Me.cmbLoc.Location = New System.Drawing.Point(168, 8)
        Me.cmbLoc.Name = "cmbLoc"
        Me.cmbLoc.Size = New System.Drawing.Size(600, 21)
        Me.cmbLoc.TabIndex = 202
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblpdfSpace, Me.lblpdfFilepath, Me.ToolStripStatusLabel2, Me.lblPDFfilename, Me.ToolStripStatusLabel1, Me.lblEmailStatus})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 182)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(781, 22)
        Me.StatusStrip1.TabIndex = 3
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
        'ToolStripStatusLabel2
        '
        Me.ToolStripStatusLabel2.AutoSize = False
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(20, 17)
        '
        'lblPDFfilename
        '
        Me.lblPDFfilename.AutoToolTip = True
        Me.lblPDFfilename.ForeColor = System.Drawing.Color.DarkBlue
        Me.lblPDFfilename.Name = "lblPDFfilename"
        Me.lblPDFfilename.Size = New System.Drawing.Size(415, 17)
        Me.lblPDFfilename.Spring = True
        Me.lblPDFfilename.Text = "pdf file name"
        Me.lblPDFfilename.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.AutoSize = False
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(20, 17)
        '
        'lblEmailStatus
        '
        Me.lblEmailStatus.AutoSize = False
        Me.lblEmailStatus.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblEmailStatus.Name = "lblEmailStatus"
        Me.lblEmailStatus.Size = New System.Drawing.Size(250, 17)
        '
        'frmMasQuotePDFDLG
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(781, 204)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.lblSelectLoc)
        Me.Controls.Add(Me.grpSaveWorkOrder)
        Me.Controls.Add(Me.cmbLoc)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMasQuotePDFDLG"
        Me.Text = "Save Quotation as PDF"
        Me.grpSaveWorkOrder.ResumeLayout(False)
        Me.grpSaveWorkOrder.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
