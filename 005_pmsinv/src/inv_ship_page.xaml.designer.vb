Partial Public Class inv_ship_page
    Inherits Global.System.Windows.Controls.Page
    Implements Global.System.Windows.Markup.IComponentConnector
    
    Friend WithEvents inv_ship_pg As Global.pms_inv.inv_ship_page
    
    Friend WithEvents txtCaptionText As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents chkSearchBy As Global.System.Windows.Controls.CheckBox
    
    Friend WithEvents cmbSearchIndex As Global.System.Windows.Controls.ComboBox
    
    Friend WithEvents btnIndexFind As Global.System.Windows.Controls.Button
    
    Friend WithEvents chkAllCustomers As Global.System.Windows.Controls.CheckBox
    
    Friend WithEvents btnPrintDatatable As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnExcelDatatable As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnOK As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnHelp As Global.System.Windows.Controls.Button
    
    Friend WithEvents lblRowCount As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents btnIndexPrevious As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnIndexNext As Global.System.Windows.Controls.Button
    
    Friend WithEvents cmbAccountIDs As Global.System.Windows.Controls.ComboBox
    
    Friend WithEvents btnGo As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnModifyAddresses As Global.System.Windows.Controls.Button
    
    Friend WithEvents TabControl1 As Global.System.Windows.Controls.TabControl
    
    Friend WithEvents TabPageShippingLoad As Global.System.Windows.Controls.TabItem
    
    Friend WithEvents lblSalesOrderIndex As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents txtCurrentRowSalesOrders As Global.System.Windows.Controls.TextBox
    
    Friend WithEvents btnFindSalesOrders As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnPreviousSO As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnNextSO As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnModifyShipMethod As Global.System.Windows.Controls.Button
    
    Friend WithEvents chkBoxShowAllWorkOrders As Global.System.Windows.Controls.CheckBox
    
    Friend WithEvents cmbNumericShippingView As Global.System.Windows.Controls.ComboBox
    
    Friend WithEvents dgvShipCustomers As Global.System.Windows.Forms.DataGridView
    
    Friend WithEvents txtSalesOrderCaptionText As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents dgvSalesItems As Global.System.Windows.Forms.DataGridView
    
    Friend WithEvents lblSalesOrderDetailsRow As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents btnPreviousSalesItem As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnNextSalesItem As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnRemoveSalesItem As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnLoadOrderLine As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnAddAllOrderLines As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnViewLocations As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnPrintSalesItems As Global.System.Windows.Controls.Button
    
    Friend WithEvents TabPageStockPick As Global.System.Windows.Controls.TabItem
    
    Friend WithEvents cmbStockPickCustomers As Global.System.Windows.Controls.ComboBox
    
    Friend WithEvents bnCreateCustomerShipment As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnClearPickListPreview As Global.System.Windows.Controls.Button
    
    Friend WithEvents lblRowPick As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents txtCurrentRowPick As Global.System.Windows.Controls.TextBox
    
    Friend WithEvents btnFindPick As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnPreviousPick As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnNextPick As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnEditPick As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnRemovePickItem As Global.System.Windows.Controls.Button
    
    Friend WithEvents txtPickedCaption As Global.System.Windows.Controls.TextBlock
    
    Friend WithEvents chkViewAllPickLists As Global.System.Windows.Controls.CheckBox
    
    Friend WithEvents dgvPickList As Global.System.Windows.Forms.DataGridView
    
    Friend WithEvents txtNewPickItem As Global.System.Windows.Controls.TextBox
    
    Friend WithEvents TabPageShipped As Global.System.Windows.Controls.TabItem
    
    Friend WithEvents wfdateTimePicker As Global.System.Windows.Forms.DateTimePicker
    
    Friend WithEvents btnPreviousShipped As Global.System.Windows.Controls.Button
    
    Friend WithEvents btnNextShipped As Global.System.Windows.Controls.Button
    
    Friend WithEvents dgvDailySales As Global.System.Windows.Forms.DataGridView
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent() Implements Global.System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/pms_inv;component/inv_ship_page.xaml", System.UriKind.Relative)
        
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
    End Sub
    
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements Global.System.Windows.Markup.IComponentConnector.Connect
        If (connectionId = 1) Then
            Me.inv_ship_pg = CType(target,inv_ship_page)
            AddHandler Me.inv_ship_pg.Loaded, AddressOf Me.Page_Loaded
            AddHandler Me.inv_ship_pg.Unloaded, AddressOf Me.Page_UnLoaded
            Return
        End If
        If (connectionId = 2) Then
            Me.txtCaptionText = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 3) Then
            Me.chkSearchBy = CType(target,System.Windows.Controls.CheckBox)
            Return
        End If
        If (connectionId = 4) Then
            Me.cmbSearchIndex = CType(target,System.Windows.Controls.ComboBox)
            AddHandler Me.cmbSearchIndex.KeyDown, AddressOf Me.cmbSearchIndex_Keydown
            AddHandler Me.cmbSearchIndex.SelectionChanged, AddressOf Me.cmbSearchIndex_SelectionChanged
            Return
        End If
        If (connectionId = 5) Then
            Me.btnIndexFind = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnIndexFind.Click, AddressOf Me.btnIndexFind_Click
            Return
        End If
        If (connectionId = 6) Then
            Me.chkAllCustomers = CType(target,System.Windows.Controls.CheckBox)
            AddHandler Me.chkAllCustomers.Click, AddressOf Me.chkAllCustomers_Click
            Return
        End If
        If (connectionId = 7) Then
            Me.btnPrintDatatable = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnPrintDatatable.Click, AddressOf Me.btnPrintDatatable_Click
            Return
        End If
        If (connectionId = 8) Then
            Me.btnExcelDatatable = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnExcelDatatable.Click, AddressOf Me.btnExcelDatatable_Click
            Return
        End If
        If (connectionId = 9) Then
            Me.btnOK = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnOK.Click, AddressOf Me.btnOK_Click
            Return
        End If
        If (connectionId = 10) Then
            Me.btnHelp = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnHelp.Click, AddressOf Me.btnHelp_Click
            Return
        End If
        If (connectionId = 11) Then
            Me.lblRowCount = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 12) Then
            Me.btnIndexPrevious = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnIndexPrevious.Click, AddressOf Me.btnIndexPrevious_Click
            Return
        End If
        If (connectionId = 13) Then
            Me.btnIndexNext = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnIndexNext.Click, AddressOf Me.btnIndexNext_Click
            Return
        End If
        If (connectionId = 14) Then
            Me.cmbAccountIDs = CType(target,System.Windows.Controls.ComboBox)
            AddHandler Me.cmbAccountIDs.SelectionChanged, AddressOf Me.cmbAccountIDs_SelectionChanged
            AddHandler Me.cmbAccountIDs.KeyDown, AddressOf Me.cmbAccountIDs_Keydown
            Return
        End If
        If (connectionId = 15) Then
            Me.btnGo = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnGo.Click, AddressOf Me.btnGo_Click
            Return
        End If
        If (connectionId = 16) Then
            Me.btnModifyAddresses = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnModifyAddresses.Click, AddressOf Me.btnModifyAddresses_Click
            Return
        End If
        If (connectionId = 17) Then
            Me.TabControl1 = CType(target,System.Windows.Controls.TabControl)
            AddHandler Me.TabControl1.SelectionChanged, AddressOf Me.TabControl1_SelectionChanged
            Return
        End If
        If (connectionId = 18) Then
            Me.TabPageShippingLoad = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 19) Then
            Me.lblSalesOrderIndex = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 20) Then
            Me.txtCurrentRowSalesOrders = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 21) Then
            Me.btnFindSalesOrders = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnFindSalesOrders.Click, AddressOf Me.btnFindSalesOrders_Click
            Return
        End If
        If (connectionId = 22) Then
            Me.btnPreviousSO = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnPreviousSO.Click, AddressOf Me.btnPreviousSO_Click
            Return
        End If
        If (connectionId = 23) Then
            Me.btnNextSO = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnNextSO.Click, AddressOf Me.btnNextSO_Click
            Return
        End If
        If (connectionId = 24) Then
            Me.btnModifyShipMethod = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnModifyShipMethod.Click, AddressOf Me.btnModifyShipMethod_Click
            Return
        End If
        If (connectionId = 25) Then
            Me.chkBoxShowAllWorkOrders = CType(target,System.Windows.Controls.CheckBox)
            AddHandler Me.chkBoxShowAllWorkOrders.Click, AddressOf Me.chkBoxShowAllWorkOrders_Click
            Return
        End If
        If (connectionId = 26) Then
            Me.cmbNumericShippingView = CType(target,System.Windows.Controls.ComboBox)
            AddHandler Me.cmbNumericShippingView.SelectionChanged, AddressOf Me.cmbNumericShippingView_SelectionChanged
            Return
        End If
        If (connectionId = 27) Then
            Me.dgvShipCustomers = CType(target,System.Windows.Forms.DataGridView)
            Return
        End If
        If (connectionId = 28) Then
            Me.txtSalesOrderCaptionText = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 29) Then
            Me.dgvSalesItems = CType(target,System.Windows.Forms.DataGridView)
            Return
        End If
        If (connectionId = 30) Then
            Me.lblSalesOrderDetailsRow = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 31) Then
            Me.btnPreviousSalesItem = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnPreviousSalesItem.Click, AddressOf Me.btnPreviousSalesItem_Click
            Return
        End If
        If (connectionId = 32) Then
            Me.btnNextSalesItem = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnNextSalesItem.Click, AddressOf Me.btnNextSalesItem_Click
            Return
        End If
        If (connectionId = 33) Then
            Me.btnRemoveSalesItem = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnRemoveSalesItem.Click, AddressOf Me.btnRemoveSalesItem_Click
            Return
        End If
        If (connectionId = 34) Then
            Me.btnLoadOrderLine = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnLoadOrderLine.Click, AddressOf Me.btnLoadOrderLine_Click
            Return
        End If
        If (connectionId = 35) Then
            Me.btnAddAllOrderLines = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnAddAllOrderLines.Click, AddressOf Me.btnAddAllOrderLines_Click
            Return
        End If
        If (connectionId = 36) Then
            Me.btnViewLocations = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnViewLocations.Click, AddressOf Me.btnViewLocations_Click
            Return
        End If
        If (connectionId = 37) Then
            Me.btnPrintSalesItems = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnPrintSalesItems.Click, AddressOf Me.btnPrintSalesItems_Click
            Return
        End If
        If (connectionId = 38) Then
            Me.TabPageStockPick = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 39) Then
            Me.cmbStockPickCustomers = CType(target,System.Windows.Controls.ComboBox)
            AddHandler Me.cmbStockPickCustomers.SelectionChanged, AddressOf Me.cmbStockPickCustomers_SelectionChanged
            Return
        End If
        If (connectionId = 40) Then
            Me.bnCreateCustomerShipment = CType(target,System.Windows.Controls.Button)
            AddHandler Me.bnCreateCustomerShipment.Click, AddressOf Me.bnCreateCustomerShipment_Click
            Return
        End If
        If (connectionId = 41) Then
            Me.btnClearPickListPreview = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnClearPickListPreview.Click, AddressOf Me.btnClearPickListPreview_Click
            Return
        End If
        If (connectionId = 42) Then
            Me.lblRowPick = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 43) Then
            Me.txtCurrentRowPick = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 44) Then
            Me.btnFindPick = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnFindPick.Click, AddressOf Me.btnFindPick_Click
            Return
        End If
        If (connectionId = 45) Then
            Me.btnPreviousPick = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnPreviousPick.Click, AddressOf Me.btnPreviousPick_Click
            Return
        End If
        If (connectionId = 46) Then
            Me.btnNextPick = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnNextPick.Click, AddressOf Me.btnNextPick_Click
            Return
        End If
        If (connectionId = 47) Then
            Me.btnEditPick = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnEditPick.Click, AddressOf Me.btnEditPick_Click
            Return
        End If
        If (connectionId = 48) Then
            Me.btnRemovePickItem = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnRemovePickItem.Click, AddressOf Me.btnRemovePickItem_Click
            Return
        End If
        If (connectionId = 49) Then
            Me.txtPickedCaption = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 50) Then
            Me.chkViewAllPickLists = CType(target,System.Windows.Controls.CheckBox)
            AddHandler Me.chkViewAllPickLists.Click, AddressOf Me.chkViewAllPickLists_Click
            Return
        End If
        If (connectionId = 51) Then
            Me.dgvPickList = CType(target,System.Windows.Forms.DataGridView)
            Return
        End If
        If (connectionId = 52) Then
            Me.txtNewPickItem = CType(target,System.Windows.Controls.TextBox)
            AddHandler Me.txtNewPickItem.KeyDown, AddressOf Me.txtNewPickItem_Keydown
            Return
        End If
        If (connectionId = 53) Then
            Me.TabPageShipped = CType(target,System.Windows.Controls.TabItem)
            Return
        End If
        If (connectionId = 54) Then
            Me.wfdateTimePicker = CType(target,System.Windows.Forms.DateTimePicker)
            Return
        End If
        If (connectionId = 55) Then
            Me.btnPreviousShipped = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnPreviousShipped.Click, AddressOf Me.btnPreviousShipped_Click
            Return
        End If
        If (connectionId = 56) Then
            Me.btnNextShipped = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnNextShipped.Click, AddressOf Me.btnNextShipped_Click
            Return
        End If
        If (connectionId = 57) Then
            Me.dgvDailySales = CType(target,System.Windows.Forms.DataGridView)
            Return
        End If
        Me._contentLoaded = true
    End Sub
End Class
