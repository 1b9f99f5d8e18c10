Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Drawing.Printing
Imports System.Windows.Threading
Imports System.Data.SqlClient
Imports pmsEmail
Imports pmsEmail.ClientWorkSheet
Imports Siberix.SecurityFramework

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class pur_backorders_print_page
    Inherits Page

    Friend WithEvents pur_backorders_print_pg As pur_backorders_print_page
    Friend WithEvents lblpdfFilepath As TextBlock
    Friend WithEvents lblPDFfilename As TextBlock
    Friend WithEvents lblPurchaseReference As TextBlock
    Friend WithEvents btnIndexFind As Button
    Friend WithEvents btnPrintDatatable As Button
    Friend WithEvents btnExcelDatatable As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents btnHelp As Button
    Friend WithEvents lblRowCount As TextBlock
    Friend WithEvents btnIndexPrevious As Button
    Friend WithEvents btnIndexNext As Button
    Friend WithEvents btnGo As Button
    Friend WithEvents bntModifyPurchasePrice As Button
    Friend WithEvents btnModifyAddresses As Button
    Friend WithEvents lblBalance As TextBlock
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPageReleaseLines As TabItem
    ''' <summary>
    ''' This grid is a Windows Forms control hosted in WPF, so its events, selection and styling
    ''' follow Windows Forms rules, not WPF ones.
    ''' </summary>
    Friend WithEvents dgvPrint As System.Windows.Forms.DataGridView
    Friend WithEvents lblPrintRow As TextBlock
    Friend WithEvents btnPreviousPrint As Button
    Friend WithEvents btnNextPrint As Button
    Friend WithEvents btnRemovePrint As Button
    Friend WithEvents btnLoadOrderLine As Button
    Friend WithEvents btnAddAllOrderLines As Button
    Friend WithEvents btnAlternateSuppliers As Button
    Friend WithEvents btnStockOrder As Button
    Friend WithEvents TabPagePreviewLines As TabItem
    Friend WithEvents dgvPreview As System.Windows.Forms.DataGridView
    Friend WithEvents lblPreviewRow As TextBlock
    Friend WithEvents btnPreviousPreview As Button
    Friend WithEvents btnNextPreview As Button
    Friend WithEvents btnRemovePreview As Button
    ''' <summary>
    ''' The delivery date picker is also a Windows Forms control, unlike the WPF TextBox used for
    ''' the delivery time.
    ''' </summary>
    Friend WithEvents wfDateTimeSetDeliveryDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents cmbDefaultShipMethod As ComboBox
    Friend WithEvents btnPrintAll As Button
    Friend WithEvents btnFilePath As Button
    Friend WithEvents btnPDFOpen As Button
    Friend WithEvents btneMail As Button
    Friend WithEvents TabPagePrintedOrders As TabItem

    ''' <summary>
    ''' Guards InitializeComponent so the XAML is loaded into this page only once; any later call
    ''' returns before LoadComponent, which keeps the named fields bound to the first set of
    ''' elements.
    ''' </summary>
    Private _contentLoaded As Boolean

    Private lp As Integer
    Private pc As Integer

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub InitializeComponent()
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As New System.Uri("/pms_inv;component/pur_backorders_print_page.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
End Class
