Partial Public Class soe_entry_page
    Inherits System.Windows.Controls.Page
    Implements System.Windows.Markup.IComponentConnector
    
    Friend WithEvents cmbQuoteStatus As System.Windows.Controls.ComboBox
    
    Friend WithEvents btnUpdateQuote As System.Windows.Controls.Button
    
    Friend WithEvents dgvQuotationIndex As System.Windows.Forms.DataGridView
    
    Friend WithEvents btnLoadQuote As System.Windows.Controls.Button
    
    Friend WithEvents btnQuotePDF As System.Windows.Controls.Button
    
    Friend WithEvents btnDeleteQuote As System.Windows.Controls.Button
    
    Friend WithEvents dgvQuoteDetails As System.Windows.Forms.DataGridView
    
    Friend WithEvents TabPageCurrentOrders As System.Windows.Controls.TabItem
    
    Friend WithEvents chkAllCust As System.Windows.Controls.CheckBox
    
    Friend WithEvents btnFilePath As System.Windows.Controls.Button
    
    Friend WithEvents btnPDFOrderStatus As System.Windows.Controls.Button
    
    Friend WithEvents btnPDFOpenOrderStatus As System.Windows.Controls.Button
    
    Friend WithEvents btneMail As System.Windows.Controls.Button
    
    Friend WithEvents btnPickNow As System.Windows.Controls.Button
    
    Friend WithEvents dgvAcknowledgedOrders As System.Windows.Forms.DataGridView
    
    Friend WithEvents lblAckIndex As System.Windows.Controls.TextBlock
    
    Friend WithEvents btnPrevAck As System.Windows.Controls.Button
    
    Friend WithEvents btnNextAck As System.Windows.Controls.Button
    
    Friend WithEvents btnRemoveAckOrder As System.Windows.Controls.Button
    
    Friend WithEvents txtSelAckWorkOrderID As System.Windows.Controls.TextBlock
    
    Friend WithEvents DateTimeReqDate As System.Windows.Forms.DateTimePicker
    
    Friend WithEvents txtReqDateHHMM As System.Windows.Controls.TextBox
    
    Friend WithEvents txtAckQty As System.Windows.Controls.TextBox
    
    Friend WithEvents btnChangeAckDateReq As System.Windows.Controls.Button
    
    Friend WithEvents DateTimeAckDate As System.Windows.Forms.DateTimePicker
    
    Friend WithEvents txtAckDateHHMM As System.Windows.Controls.TextBox
    
    Friend WithEvents btnAckDateUpdate As System.Windows.Controls.Button
    
    Friend WithEvents TabPageOrderHistory As System.Windows.Controls.TabItem
    
    Friend WithEvents DateTimeMonthlySales As System.Windows.Forms.DateTimePicker
    
    Friend WithEvents btnPreviousMonth As System.Windows.Controls.Button
    
    Friend WithEvents btnNextMonth As System.Windows.Controls.Button
    
    Friend WithEvents chkViewItemCounts As System.Windows.Controls.CheckBox
    
    Friend WithEvents chkAllCust2 As System.Windows.Controls.CheckBox
    
    Friend WithEvents dgvOrderHistory As System.Windows.Forms.DataGridView
    
    Friend WithEvents TabPageContactLog As System.Windows.Controls.TabItem
    
    Friend WithEvents DateTimePickerCRM As System.Windows.Forms.DateTimePicker
    
    Friend WithEvents btnPrevMonthCrm As System.Windows.Controls.Button
    
    Friend WithEvents btnNextMonthCrm As System.Windows.Controls.Button
    
    Friend WithEvents dgvCRM As System.Windows.Forms.DataGridView
    
    Friend WithEvents txtCrmNote As System.Windows.Controls.TextBox
    
    Friend WithEvents txtCrmContact As System.Windows.Controls.TextBox
    
    Friend WithEvents btnPrevCRM As System.Windows.Controls.Button
    
    Friend WithEvents btnNextCRM As System.Windows.Controls.Button
    
    Friend WithEvents btnDeleteCRM As System.Windows.Controls.Button
    
    Friend WithEvents btnSaveCRM As System.Windows.Controls.Button
    
    Friend WithEvents btnRefreshCRM As System.Windows.Controls.Button
    
    Private _contentLoaded As Boolean
    
    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = true
        Dim resourceLocater As System.Uri = New System.Uri("/pms_inv;component/soe_entry_page.xaml", System.UriKind.Relative)
        
        System.Windows.Application.LoadComponent(Me, resourceLocater)
        
    End Sub
End Class
