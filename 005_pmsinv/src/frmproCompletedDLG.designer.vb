<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmproCompletedDLG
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

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageComplete As System.Windows.Forms.TabPage
    Friend WithEvents TabPageDelete As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents txtOrderQty As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
    Friend WithEvents TabPageStatus As System.Windows.Forms.TabPage
    Friend WithEvents TabPageAckDate As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbStatusID As System.Windows.Forms.ComboBox
    Friend WithEvents lblNewAckTimeReq As System.Windows.Forms.Label
    Friend WithEvents txtNewAckTimeRequired As System.Windows.Forms.TextBox
    Friend WithEvents lblNewAckDate As System.Windows.Forms.Label
    Friend WithEvents DateTimeNewAckDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents TabPageStockAlloc As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents TabPageBuildBuy As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents lblBuyBuild As System.Windows.Forms.Label
    Friend WithEvents cmbBuildBuy As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cmbReject As System.Windows.Forms.ComboBox
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents txtAllocateQty As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnAllocate As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnOKCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStrip4 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ComboBox1 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
    Friend WithEvents lblJobNo As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblItem As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblBuildBuy As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripLabel4 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripCloseOrder As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel6 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btnCloseOrder As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnBuild As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripDelete As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel7 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnCancel2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnDeleteOrder As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripStatus As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel8 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btnUpdateStatus As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Button1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripAck As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel9 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btnUpdateAckDate As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Button2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripBuildBuy As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel10 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btnUpdateBuildBuy As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents btnCancelBuildBuy As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel5 As System.Windows.Forms.ToolStripLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmproCompletedDLG))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.ToolStripDelete = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel7 = New System.Windows.Forms.ToolStripLabel
        Me.btnDeleteOrder = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
        Me.btnCancel2 = New System.Windows.Forms.ToolStripButton
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPageComplete = New System.Windows.Forms.TabPage
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.ToolStripCloseOrder = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel6 = New System.Windows.Forms.ToolStripLabel
        Me.btnCloseOrder = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.btnBuild = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.cmdCancel = New System.Windows.Forms.ToolStripButton
        Me.Label8 = New System.Windows.Forms.Label
        Me.cmbReject = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtOrderQty = New System.Windows.Forms.TextBox
        Me.TabPageDelete = New System.Windows.Forms.TabPage
        Me.TabPageStatus = New System.Windows.Forms.TabPage
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.ToolStripStatus = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel8 = New System.Windows.Forms.ToolStripLabel
        Me.btnUpdateStatus = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator
        Me.Button1 = New System.Windows.Forms.ToolStripButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbStatusID = New System.Windows.Forms.ComboBox
        Me.TabPageAckDate = New System.Windows.Forms.TabPage
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.ToolStripAck = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel9 = New System.Windows.Forms.ToolStripLabel
        Me.btnUpdateAckDate = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator
        Me.Button2 = New System.Windows.Forms.ToolStripButton
        Me.lblNewAckTimeReq = New System.Windows.Forms.Label
        Me.txtNewAckTimeRequired = New System.Windows.Forms.TextBox
        Me.lblNewAckDate = New System.Windows.Forms.Label
        Me.DateTimeNewAckDate = New System.Windows.Forms.DateTimePicker
        Me.TabPageStockAlloc = New System.Windows.Forms.TabPage
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.ToolStrip4 = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel
        Me.ComboBox1 = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripLabel5 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
        Me.txtAllocateQty = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel4 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.btnAllocate = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.btnOKCancel = New System.Windows.Forms.ToolStripButton
        Me.TabPageBuildBuy = New System.Windows.Forms.TabPage
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.ToolStripBuildBuy = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel10 = New System.Windows.Forms.ToolStripLabel
        Me.btnUpdateBuildBuy = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator
        Me.btnCancelBuildBuy = New System.Windows.Forms.ToolStripButton
        Me.lblBuyBuild = New System.Windows.Forms.Label
        Me.cmbBuildBuy = New System.Windows.Forms.ComboBox
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel
        Me.lblJobNo = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.lblItem = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.lblBuildBuy = New System.Windows.Forms.ToolStripLabel
        Me.GroupBox1.SuspendLayout()
        Me.ToolStripDelete.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageComplete.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.ToolStripCloseOrder.SuspendLayout()
        Me.TabPageDelete.SuspendLayout()
        Me.TabPageStatus.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.ToolStripStatus.SuspendLayout()
        Me.TabPageAckDate.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.ToolStripAck.SuspendLayout()
        Me.TabPageStockAlloc.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.ToolStrip4.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.TabPageBuildBuy.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.ToolStripBuildBuy.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ToolStripDelete)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(520, 88)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'ToolStripDelete
        '
        Me.ToolStripDelete.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripDelete.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStripDelete.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripDelete.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel7, Me.btnDeleteOrder, Me.ToolStripSeparator8, Me.btnCancel2})
        Me.ToolStripDelete.Location = New System.Drawing.Point(3, 60)
        Me.ToolStripDelete.Name = "ToolStripDelete"
        Me.ToolStripDelete.Size = New System.Drawing.Size(514, 25)
        Me.ToolStripDelete.TabIndex = 202
        Me.ToolStripDelete.Text = "ToolStrip3"
        '
        'ToolStripLabel7
        '
        Me.ToolStripLabel7.AutoSize = False
        Me.ToolStripLabel7.Name = "ToolStripLabel7"
        Me.ToolStripLabel7.Size = New System.Drawing.Size(10, 22)
        '
        'btnDeleteOrder
        '
        Me.btnDeleteOrder.Image = CType(resources.GetObject("btnDeleteOrder.Image"), System.Drawing.Image)
        Me.btnDeleteOrder.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDeleteOrder.Name = "btnDeleteOrder"
        Me.btnDeleteOrder.Size = New System.Drawing.Size(93, 22)
        Me.btnDeleteOrder.Text = "  Delete Order"
        Me.btnDeleteOrder.ToolTipText = "Delete Order"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.AutoSize = False
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(25, 25)
        '
        'btnCancel2
        '
        Me.btnCancel2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCancel2.Image = CType(resources.GetObject("btnCancel2.Image"), System.Drawing.Image)
        Me.btnCancel2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCancel2.Name = "btnCancel2"
        Me.btnCancel2.Size = New System.Drawing.Size(23, 22)
        Me.btnCancel2.ToolTipText = "Close  / Cancel"
        '
        'TabControl1
        '
        Me.TabControl1.Appearance = System.Windows.Forms.TabAppearance.FlatButtons
        Me.TabControl1.Controls.Add(Me.TabPageComplete)
        Me.TabControl1.Controls.Add(Me.TabPageDelete)
        Me.TabControl1.Controls.Add(Me.TabPageStatus)
        Me.TabControl1.Controls.Add(Me.TabPageAckDate)
        Me.TabControl1.Controls.Add(Me.TabPageStockAlloc)
        Me.TabControl1.Controls.Add(Me.TabPageBuildBuy)
        Me.TabControl1.Location = New System.Drawing.Point(8, 32)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(528, 120)
        Me.TabControl1.TabIndex = 1
        '
        'TabPageComplete
        '
        Me.TabPageComplete.Controls.Add(Me.GroupBox2)
        Me.TabPageComplete.Location = New System.Drawing.Point(4, 25)
        Me.TabPageComplete.Name = "TabPageComplete"
        Me.TabPageComplete.Size = New System.Drawing.Size(520, 91)
        Me.TabPageComplete.TabIndex = 0
        Me.TabPageComplete.Text = "Complete Order"
        Me.TabPageComplete.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.ToolStripCloseOrder)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.cmbReject)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.txtOrderQty)
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(520, 88)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        '
        'ToolStripCloseOrder
        '
        Me.ToolStripCloseOrder.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripCloseOrder.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStripCloseOrder.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripCloseOrder.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel6, Me.btnCloseOrder, Me.ToolStripSeparator6, Me.btnBuild, Me.ToolStripSeparator7, Me.cmdCancel})
        Me.ToolStripCloseOrder.Location = New System.Drawing.Point(3, 59)
        Me.ToolStripCloseOrder.Name = "ToolStripCloseOrder"
        Me.ToolStripCloseOrder.Size = New System.Drawing.Size(514, 26)
        Me.ToolStripCloseOrder.TabIndex = 201
        Me.ToolStripCloseOrder.Text = "ToolStrip3"
        '
        'ToolStripLabel6
        '
        Me.ToolStripLabel6.AutoSize = False
        Me.ToolStripLabel6.Name = "ToolStripLabel6"
        Me.ToolStripLabel6.Size = New System.Drawing.Size(10, 22)
        '
        'btnCloseOrder
        '
        Me.btnCloseOrder.Image = CType(resources.GetObject("btnCloseOrder.Image"), System.Drawing.Image)
        Me.btnCloseOrder.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCloseOrder.Name = "btnCloseOrder"
        Me.btnCloseOrder.Size = New System.Drawing.Size(103, 23)
        Me.btnCloseOrder.Text = "  Credit to Stock"
        Me.btnCloseOrder.ToolTipText = "Close order and credit to stock"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.AutoSize = False
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(25, 25)
        '
        'btnBuild
        '
        Me.btnBuild.AutoSize = False
        Me.btnBuild.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnBuild.Image = CType(resources.GetObject("btnBuild.Image"), System.Drawing.Image)
        Me.btnBuild.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBuild.Name = "btnBuild"
        Me.btnBuild.Size = New System.Drawing.Size(25, 23)
        Me.btnBuild.Text = "Additional Search"
        Me.btnBuild.ToolTipText = "Modify unit production costs"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.AutoSize = False
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(25, 25)
        '
        'cmdCancel
        '
        Me.cmdCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(23, 23)
        Me.cmdCancel.ToolTipText = "Close  / Cancel"
        '
        'Label8
        '
        Me.Label8.ForeColor = System.Drawing.SystemColors.GrayText
        Me.Label8.Location = New System.Drawing.Point(288, 15)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(216, 16)
        Me.Label8.TabIndex = 34
        Me.Label8.Text = "Discrepancy / Reject "
        '
        'cmbReject
        '
        Me.cmbReject.FormattingEnabled = True
        Me.cmbReject.Location = New System.Drawing.Point(288, 32)
        Me.cmbReject.Name = "cmbReject"
        Me.cmbReject.Size = New System.Drawing.Size(216, 21)
        Me.cmbReject.TabIndex = 33
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Order Qty"
        '
        'txtOrderQty
        '
        Me.txtOrderQty.Location = New System.Drawing.Point(16, 32)
        Me.txtOrderQty.Name = "txtOrderQty"
        Me.txtOrderQty.Size = New System.Drawing.Size(120, 20)
        Me.txtOrderQty.TabIndex = 0
        '
        'TabPageDelete
        '
        Me.TabPageDelete.Controls.Add(Me.GroupBox1)
        Me.TabPageDelete.Location = New System.Drawing.Point(4, 25)
        Me.TabPageDelete.Name = "TabPageDelete"
        Me.TabPageDelete.Size = New System.Drawing.Size(520, 91)
        Me.TabPageDelete.TabIndex = 1
        Me.TabPageDelete.Text = "Delete Order"
        Me.TabPageDelete.UseVisualStyleBackColor = True
        '
        'TabPageStatus
        '
        Me.TabPageStatus.Controls.Add(Me.GroupBox3)
        Me.TabPageStatus.Location = New System.Drawing.Point(4, 25)
        Me.TabPageStatus.Name = "TabPageStatus"
        Me.TabPageStatus.Size = New System.Drawing.Size(520, 91)
        Me.TabPageStatus.TabIndex = 2
        Me.TabPageStatus.Text = "Update Status"
        Me.TabPageStatus.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.ToolStripStatus)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.cmbStatusID)
        Me.GroupBox3.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(520, 88)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        '
        'ToolStripStatus
        '
        Me.ToolStripStatus.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripStatus.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStripStatus.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel8, Me.btnUpdateStatus, Me.ToolStripSeparator9, Me.Button1})
        Me.ToolStripStatus.Location = New System.Drawing.Point(3, 60)
        Me.ToolStripStatus.Name = "ToolStripStatus"
        Me.ToolStripStatus.Size = New System.Drawing.Size(514, 25)
        Me.ToolStripStatus.TabIndex = 202
        Me.ToolStripStatus.Text = "ToolStrip3"
        Me.ToolStripStatus.Visible = False
        '
        'ToolStripLabel8
        '
        Me.ToolStripLabel8.AutoSize = False
        Me.ToolStripLabel8.Name = "ToolStripLabel8"
        Me.ToolStripLabel8.Size = New System.Drawing.Size(10, 22)
        '
        'btnUpdateStatus
        '
        Me.btnUpdateStatus.Image = CType(resources.GetObject("btnUpdateStatus.Image"), System.Drawing.Image)
        Me.btnUpdateStatus.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUpdateStatus.Name = "btnUpdateStatus"
        Me.btnUpdateStatus.Size = New System.Drawing.Size(101, 22)
        Me.btnUpdateStatus.Text = "  Update Status"
        Me.btnUpdateStatus.ToolTipText = "Update order status"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.AutoSize = False
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(25, 25)
        '
        'Button1
        '
        Me.Button1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.Button1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(23, 22)
        Me.Button1.ToolTipText = "Close  / Cancel"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(184, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Status"
        '
        'cmbStatusID
        '
        Me.cmbStatusID.Items.AddRange(New Object() {"Released", "Waiting", "OnHold", "New", "Ack", "SubCon"})
        Me.cmbStatusID.Location = New System.Drawing.Point(16, 32)
        Me.cmbStatusID.Name = "cmbStatusID"
        Me.cmbStatusID.Size = New System.Drawing.Size(200, 21)
        Me.cmbStatusID.TabIndex = 0
        '
        'TabPageAckDate
        '
        Me.TabPageAckDate.Controls.Add(Me.GroupBox4)
        Me.TabPageAckDate.Location = New System.Drawing.Point(4, 25)
        Me.TabPageAckDate.Name = "TabPageAckDate"
        Me.TabPageAckDate.Size = New System.Drawing.Size(520, 91)
        Me.TabPageAckDate.TabIndex = 3
        Me.TabPageAckDate.Text = "Ack Date"
        Me.TabPageAckDate.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.ToolStripAck)
        Me.GroupBox4.Controls.Add(Me.lblNewAckTimeReq)
        Me.GroupBox4.Controls.Add(Me.txtNewAckTimeRequired)
        Me.GroupBox4.Controls.Add(Me.lblNewAckDate)
        Me.GroupBox4.Controls.Add(Me.DateTimeNewAckDate)
        Me.GroupBox4.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(520, 88)
        Me.GroupBox4.TabIndex = 0
        Me.GroupBox4.TabStop = False
        '
        'ToolStripAck
        '
        Me.ToolStripAck.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripAck.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStripAck.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripAck.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel9, Me.btnUpdateAckDate, Me.ToolStripSeparator10, Me.Button2})
        Me.ToolStripAck.Location = New System.Drawing.Point(3, 60)
        Me.ToolStripAck.Name = "ToolStripAck"
        Me.ToolStripAck.Size = New System.Drawing.Size(514, 25)
        Me.ToolStripAck.TabIndex = 203
        Me.ToolStripAck.Text = "ToolStrip3"
        '
        'ToolStripLabel9
        '
        Me.ToolStripLabel9.AutoSize = False
        Me.ToolStripLabel9.Name = "ToolStripLabel9"
        Me.ToolStripLabel9.Size = New System.Drawing.Size(10, 22)
        '
        'btnUpdateAckDate
        '
        Me.btnUpdateAckDate.Image = CType(resources.GetObject("btnUpdateAckDate.Image"), System.Drawing.Image)
        Me.btnUpdateAckDate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUpdateAckDate.Name = "btnUpdateAckDate"
        Me.btnUpdateAckDate.Size = New System.Drawing.Size(116, 22)
        Me.btnUpdateAckDate.Text = "  Update Ack Date"
        Me.btnUpdateAckDate.ToolTipText = "Update acknowledged date"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.AutoSize = False
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(25, 25)
        '
        'Button2
        '
        Me.Button2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Button2.Image = CType(resources.GetObject("Button2.Image"), System.Drawing.Image)
        Me.Button2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(23, 22)
        Me.Button2.ToolTipText = "Close  / Cancel"
        '
        'lblNewAckTimeReq
        '
        Me.lblNewAckTimeReq.Location = New System.Drawing.Point(268, 16)
        Me.lblNewAckTimeReq.Name = "lblNewAckTimeReq"
        Me.lblNewAckTimeReq.Size = New System.Drawing.Size(72, 16)
        Me.lblNewAckTimeReq.TabIndex = 155
        Me.lblNewAckTimeReq.Text = "hhmm"
        '
        'txtNewAckTimeRequired
        '
        Me.txtNewAckTimeRequired.BackColor = System.Drawing.Color.Cornsilk
        Me.txtNewAckTimeRequired.Location = New System.Drawing.Point(268, 32)
        Me.txtNewAckTimeRequired.Name = "txtNewAckTimeRequired"
        Me.txtNewAckTimeRequired.Size = New System.Drawing.Size(64, 20)
        Me.txtNewAckTimeRequired.TabIndex = 1
        '
        'lblNewAckDate
        '
        Me.lblNewAckDate.Location = New System.Drawing.Point(16, 15)
        Me.lblNewAckDate.Name = "lblNewAckDate"
        Me.lblNewAckDate.Size = New System.Drawing.Size(152, 16)
        Me.lblNewAckDate.TabIndex = 154
        Me.lblNewAckDate.Text = "New Date"
        '
        'DateTimeNewAckDate
        '
        Me.DateTimeNewAckDate.Location = New System.Drawing.Point(16, 32)
        Me.DateTimeNewAckDate.Name = "DateTimeNewAckDate"
        Me.DateTimeNewAckDate.Size = New System.Drawing.Size(244, 20)
        Me.DateTimeNewAckDate.TabIndex = 0
        '
        'TabPageStockAlloc
        '
        Me.TabPageStockAlloc.Controls.Add(Me.GroupBox5)
        Me.TabPageStockAlloc.Location = New System.Drawing.Point(4, 25)
        Me.TabPageStockAlloc.Name = "TabPageStockAlloc"
        Me.TabPageStockAlloc.Size = New System.Drawing.Size(520, 91)
        Me.TabPageStockAlloc.TabIndex = 4
        Me.TabPageStockAlloc.Text = "Use From Stock "
        Me.TabPageStockAlloc.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.ToolStrip4)
        Me.GroupBox5.Controls.Add(Me.ToolStrip1)
        Me.GroupBox5.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(520, 88)
        Me.GroupBox5.TabIndex = 1
        Me.GroupBox5.TabStop = False
        '
        'ToolStrip4
        '
        Me.ToolStrip4.AutoSize = False
        Me.ToolStrip4.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip4.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip4.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel2, Me.ComboBox1, Me.ToolStripLabel5})
        Me.ToolStrip4.Location = New System.Drawing.Point(3, 16)
        Me.ToolStrip4.Name = "ToolStrip4"
        Me.ToolStrip4.Size = New System.Drawing.Size(514, 28)
        Me.ToolStrip4.TabIndex = 201
        Me.ToolStrip4.Text = "ToolStrip4"
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.AutoToolTip = True
        Me.ToolStripLabel2.ForeColor = System.Drawing.SystemColors.AppWorkspace
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(90, 25)
        Me.ToolStripLabel2.Text = "  Available Stock "
        Me.ToolStripLabel2.ToolTipText = "Available stock locations - location type 'INV'.  Largest qty will be used first"
        '
        'ComboBox1
        '
        Me.ComboBox1.AutoToolTip = True
        Me.ComboBox1.BackColor = System.Drawing.SystemColors.Window
        Me.ComboBox1.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(385, 28)
        Me.ComboBox1.ToolTipText = "Location Type 'Inv' Only"
        '
        'ToolStripLabel5
        '
        Me.ToolStripLabel5.AutoSize = False
        Me.ToolStripLabel5.Name = "ToolStripLabel5"
        Me.ToolStripLabel5.Size = New System.Drawing.Size(5, 22)
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.txtAllocateQty, Me.ToolStripSeparator1, Me.ToolStripLabel4, Me.ToolStripSeparator5, Me.btnAllocate, Me.ToolStripSeparator2, Me.btnOKCancel})
        Me.ToolStrip1.Location = New System.Drawing.Point(3, 57)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(514, 28)
        Me.ToolStrip1.TabIndex = 200
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.AutoToolTip = True
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(64, 25)
        Me.ToolStripLabel1.Text = "  Order Qty  "
        Me.ToolStripLabel1.ToolTipText = "Order qty to reserve"
        '
        'txtAllocateQty
        '
        Me.txtAllocateQty.AutoSize = False
        Me.txtAllocateQty.Name = "txtAllocateQty"
        Me.txtAllocateQty.Size = New System.Drawing.Size(50, 21)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.AutoSize = False
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(30, 25)
        '
        'ToolStripLabel4
        '
        Me.ToolStripLabel4.AutoSize = False
        Me.ToolStripLabel4.AutoToolTip = True
        Me.ToolStripLabel4.ForeColor = System.Drawing.Color.DarkRed
        Me.ToolStripLabel4.Name = "ToolStripLabel4"
        Me.ToolStripLabel4.Size = New System.Drawing.Size(100, 25)
        Me.ToolStripLabel4.Text = " Free Stock  "
        Me.ToolStripLabel4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolStripLabel4.ToolTipText = "Free stock total"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.AutoSize = False
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(30, 25)
        '
        'btnAllocate
        '
        Me.btnAllocate.AutoSize = False
        Me.btnAllocate.BackColor = System.Drawing.Color.Bisque
        Me.btnAllocate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.btnAllocate.ForeColor = System.Drawing.SystemColors.Desktop
        Me.btnAllocate.Image = CType(resources.GetObject("btnAllocate.Image"), System.Drawing.Image)
        Me.btnAllocate.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnAllocate.Name = "btnAllocate"
        Me.btnAllocate.Size = New System.Drawing.Size(90, 19)
        Me.btnAllocate.Text = "Allocate"
        Me.btnAllocate.ToolTipText = "Reserve this order qty and update the back order"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.AutoSize = False
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(30, 25)
        '
        'btnOKCancel
        '
        Me.btnOKCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnOKCancel.Image = CType(resources.GetObject("btnOKCancel.Image"), System.Drawing.Image)
        Me.btnOKCancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnOKCancel.Name = "btnOKCancel"
        Me.btnOKCancel.Size = New System.Drawing.Size(23, 25)
        Me.btnOKCancel.ToolTipText = "OK / Cancel"
        '
        'TabPageBuildBuy
        '
        Me.TabPageBuildBuy.Controls.Add(Me.GroupBox6)
        Me.TabPageBuildBuy.Location = New System.Drawing.Point(4, 25)
        Me.TabPageBuildBuy.Name = "TabPageBuildBuy"
        Me.TabPageBuildBuy.Size = New System.Drawing.Size(520, 91)
        Me.TabPageBuildBuy.TabIndex = 5
        Me.TabPageBuildBuy.Text = "Build - Buy"
        Me.TabPageBuildBuy.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.ToolStripBuildBuy)
        Me.GroupBox6.Controls.Add(Me.lblBuyBuild)
        Me.GroupBox6.Controls.Add(Me.cmbBuildBuy)
        Me.GroupBox6.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(520, 88)
        Me.GroupBox6.TabIndex = 1
        Me.GroupBox6.TabStop = False
        '
        'ToolStripBuildBuy
        '
        Me.ToolStripBuildBuy.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripBuildBuy.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStripBuildBuy.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripBuildBuy.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel10, Me.btnUpdateBuildBuy, Me.ToolStripSeparator11, Me.btnCancelBuildBuy})
        Me.ToolStripBuildBuy.Location = New System.Drawing.Point(3, 60)
        Me.ToolStripBuildBuy.Name = "ToolStripBuildBuy"
        Me.ToolStripBuildBuy.Size = New System.Drawing.Size(514, 25)
        Me.ToolStripBuildBuy.TabIndex = 204
        Me.ToolStripBuildBuy.Text = "ToolStrip3"
        '
        'ToolStripLabel10
        '
        Me.ToolStripLabel10.AutoSize = False
        Me.ToolStripLabel10.Name = "ToolStripLabel10"
        Me.ToolStripLabel10.Size = New System.Drawing.Size(10, 22)
        '
        'btnUpdateBuildBuy
        '
        Me.btnUpdateBuildBuy.Image = CType(resources.GetObject("btnUpdateBuildBuy.Image"), System.Drawing.Image)
        Me.btnUpdateBuildBuy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnUpdateBuildBuy.Name = "btnUpdateBuildBuy"
        Me.btnUpdateBuildBuy.Size = New System.Drawing.Size(115, 22)
        Me.btnUpdateBuildBuy.Text = "  Update Build Buy"
        Me.btnUpdateBuildBuy.ToolTipText = "Update build- buy"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.AutoSize = False
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(25, 25)
        '
        'btnCancelBuildBuy
        '
        Me.btnCancelBuildBuy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCancelBuildBuy.Image = CType(resources.GetObject("btnCancelBuildBuy.Image"), System.Drawing.Image)
        Me.btnCancelBuildBuy.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCancelBuildBuy.Name = "btnCancelBuildBuy"
        Me.btnCancelBuildBuy.Size = New System.Drawing.Size(23, 22)
        Me.btnCancelBuildBuy.ToolTipText = "Close  / Cancel"
        '
        'lblBuyBuild
        '
        Me.lblBuyBuild.Location = New System.Drawing.Point(16, 15)
        Me.lblBuyBuild.Name = "lblBuyBuild"
        Me.lblBuyBuild.Size = New System.Drawing.Size(100, 16)
        Me.lblBuyBuild.TabIndex = 138
        Me.lblBuyBuild.Text = "Build - Buy"
        '
        'cmbBuildBuy
        '
        Me.cmbBuildBuy.BackColor = System.Drawing.SystemColors.Window
        Me.cmbBuildBuy.Items.AddRange(New Object() {"Build", "Buy"})
        Me.cmbBuildBuy.Location = New System.Drawing.Point(16, 32)
        Me.cmbBuildBuy.Name = "cmbBuildBuy"
        Me.cmbBuildBuy.Size = New System.Drawing.Size(160, 21)
        Me.cmbBuildBuy.TabIndex = 0
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'ToolStrip2
        '
        Me.ToolStrip2.AutoSize = False
        Me.ToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel3, Me.lblJobNo, Me.ToolStripSeparator3, Me.lblItem, Me.ToolStripSeparator4, Me.lblBuildBuy})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(540, 28)
        Me.ToolStrip2.TabIndex = 2
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.AutoSize = False
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(20, 22)
        '
        'lblJobNo
        '
        Me.lblJobNo.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblJobNo.Name = "lblJobNo"
        Me.lblJobNo.Size = New System.Drawing.Size(44, 25)
        Me.lblJobNo.Text = "JobNo: "
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.AutoSize = False
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(25, 25)
        '
        'lblItem
        '
        Me.lblItem.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblItem.Name = "lblItem"
        Me.lblItem.Size = New System.Drawing.Size(33, 25)
        Me.lblItem.Text = "Item: "
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.AutoSize = False
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(25, 25)
        '
        'lblBuildBuy
        '
        Me.lblBuildBuy.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblBuildBuy.Name = "lblBuildBuy"
        Me.lblBuildBuy.Size = New System.Drawing.Size(26, 25)
        Me.lblBuildBuy.Text = "Qty:"
        '
        'frmproCompletedDLG
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(540, 152)
        Me.ControlBox = False
        Me.Controls.Add(Me.ToolStrip2)
        Me.Controls.Add(Me.TabControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmproCompletedDLG"
        Me.Text = "JobNo Update"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ToolStripDelete.ResumeLayout(False)
        Me.ToolStripDelete.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageComplete.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ToolStripCloseOrder.ResumeLayout(False)
        Me.ToolStripCloseOrder.PerformLayout()
        Me.TabPageDelete.ResumeLayout(False)
        Me.TabPageStatus.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ToolStripStatus.ResumeLayout(False)
        Me.ToolStripStatus.PerformLayout()
        Me.TabPageAckDate.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ToolStripAck.ResumeLayout(False)
        Me.ToolStripAck.PerformLayout()
        Me.TabPageStockAlloc.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.ToolStrip4.ResumeLayout(False)
        Me.ToolStrip4.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.TabPageBuildBuy.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.ToolStripBuildBuy.ResumeLayout(False)
        Me.ToolStripBuildBuy.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
