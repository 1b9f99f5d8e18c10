Option Strict On
Option Explicit On


Partial Public Class inv_item_status_page
    Inherits System.Windows.Controls.Page
    Implements System.Windows.Markup.IComponentConnector
    
    Friend WithEvents txtBaseUnitDesc As System.Windows.Controls.TextBox
    
    Friend WithEvents txtBaseUnit As System.Windows.Controls.TextBox
    
    Friend WithEvents txtWeight As System.Windows.Controls.TextBox
    
    Friend WithEvents chkServiceItem As System.Windows.Controls.CheckBox
    
    Friend WithEvents btnSaveUpdates As System.Windows.Controls.Button
    
    Friend WithEvents btnWhereUsed As System.Windows.Controls.Button
    
    Friend WithEvents btnViewLocations As System.Windows.Controls.Button
    
    Friend WithEvents btnDeleteItem As System.Windows.Controls.Button
    
    Friend WithEvents TabPageStockAnalysis As System.Windows.Controls.TabItem
    
    Friend WithEvents lnkSalesPricesModify As System.Windows.Documents.Hyperlink
    
    Friend WithEvents txtStandardSellingPrice As System.Windows.Controls.TextBox
    
    Friend WithEvents lnkCompletedOrders As System.Windows.Documents.Hyperlink
    
    Friend WithEvents txtUsage As System.Windows.Controls.TextBox
    
    Friend WithEvents lnkSimilar As System.Windows.Documents.Hyperlink
    
    Friend WithEvents cmbSimilarItems As System.Windows.Controls.ComboBox
    
    Friend WithEvents btnSaveFormChangesStockAnalaysis As System.Windows.Controls.Button
    
    Friend WithEvents chkDiscontinued As System.Windows.Controls.CheckBox
    
    Friend WithEvents dgvChildItems As System.Windows.Forms.DataGridView
    
    Friend WithEvents lblChildItemsIndex As System.Windows.Controls.TextBlock
    
    Friend WithEvents btnAddChildItem As System.Windows.Controls.Button
    
    Friend WithEvents btnChildQtychange As System.Windows.Controls.Button
    
    Friend WithEvents btnRemoveChildItem As System.Windows.Controls.Button
    
    Friend WithEvents chkStopSearch As System.Windows.Controls.CheckBox
    
    Friend WithEvents TabPageBuildPurch As System.Windows.Controls.TabItem
    
    Friend WithEvents lnkCurrentSupplierModify As System.Windows.Documents.Hyperlink
    
    Friend WithEvents txtSource As System.Windows.Controls.TextBox
    
    Friend WithEvents txtLeadTimePurch As System.Windows.Controls.TextBox
    
    Friend WithEvents txtUnitPricePurch As System.Windows.Controls.TextBox
    
    Friend WithEvents txtMinPurchQty As System.Windows.Controls.TextBox
    
    Friend WithEvents lnkItemBuildCostsModify As System.Windows.Documents.Hyperlink
    
    Friend WithEvents txtFixedBuildCosts As System.Windows.Controls.TextBox
    
    Friend WithEvents txtBuildProcessID As System.Windows.Controls.TextBox
    
    Friend WithEvents chkUpdateWhenOrderComplete As System.Windows.Controls.CheckBox
    
    Friend WithEvents txtBuildLeadTime As System.Windows.Controls.TextBox
    
    Friend WithEvents txtAvgInvValue As System.Windows.Controls.TextBox
    
    Friend WithEvents lblBuildLastUpdated As System.Windows.Controls.TextBlock
    
    Friend WithEvents txtBuildDetails As System.Windows.Controls.TextBox
    
    Friend WithEvents btnSaveFormChangesAdditionalDescription As System.Windows.Controls.Button
    
    Friend WithEvents btnUpdateInvValue As System.Windows.Controls.Button
    
    Friend WithEvents TabPageCreditDebit As System.Windows.Controls.TabItem
    
    Friend WithEvents dgvItemLog As System.Windows.Forms.DataGridView
    
    Friend WithEvents btnStockPlusMinus As System.Windows.Controls.Button
    
    Friend WithEvents btnTransfer As System.Windows.Controls.Button
    
    Friend WithEvents cmbLogTransactionMonths As System.Windows.Controls.ComboBox
    
    Friend WithEvents chkViewAllItems As System.Windows.Controls.CheckBox
    
    Friend WithEvents TabPageRequirements As System.Windows.Controls.TabItem
    
    Friend WithEvents RadioStockOrders As System.Windows.Controls.RadioButton
    
    Friend WithEvents RadioCustomerOrders As System.Windows.Controls.RadioButton
    
    Friend WithEvents RadioViewCompletedOrders As System.Windows.Controls.RadioButton
    
    Friend WithEvents dgvOnOrder As System.Windows.Forms.DataGridView
    
    Friend WithEvents TabPageImage As System.Windows.Controls.TabItem
    
    Friend WithEvents lblImagePath As System.Windows.Controls.TextBlock
    
    Friend WithEvents lblImageID As System.Windows.Controls.TextBlock
    
    Friend WithEvents ItemImage As System.Windows.Controls.Image
    
    Friend WithEvents RadioCatalogDisplay As System.Windows.Controls.CheckBox
    
    Friend WithEvents txtImageTitle As System.Windows.Controls.TextBox
    
    Friend WithEvents txtDisplayDescription As System.Windows.Controls.TextBox
    
    Friend WithEvents txtDisplaySummary As System.Windows.Controls.TextBox
    
    Friend WithEvents btuUpdateDisplayDescription As System.Windows.Controls.Button
    
    Friend WithEvents btnDeleteImage As System.Windows.Controls.Button
    
    Friend WithEvents btnselectNewImage As System.Windows.Controls.Button
    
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
        Dim resourceLocater As System.Uri = New System.Uri("/pms_inv;component/inv_item_status_page.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
End Class
