Imports Neodynamic.WinControls.BarcodeProfessional
Imports System.Data.SqlClient
Imports System
Imports System.Net.Mail
Imports System.Web.UI.WebControls

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class pur_sro_print_page
    Inherits System.Windows.Controls.Page
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' Every WithEvents field is Nothing until the XAML assigns it. Handlers bound with Handles
    ''' attach only when the field is set, so none of these controls can raise events before
    ''' InitializeComponent runs.
    ''' </summary>
    Friend WithEvents pur_sro_print_pg As pms_inv.pur_sro_print_page

    Friend WithEvents lblpdfFilepath As System.Windows.Controls.TextBlock

    Friend WithEvents lblPDFfilename As System.Windows.Controls.TextBlock

    Friend WithEvents txtCaptionText As System.Windows.Controls.TextBlock

    Friend WithEvents lblPurchaseReference As System.Windows.Controls.TextBlock

    Friend WithEvents chkSearchBy As System.Windows.Controls.CheckBox

    Friend WithEvents cmbSearchIndex As System.Windows.Controls.ComboBox

    Friend WithEvents btnIndexFind As System.Windows.Controls.Button

    Friend WithEvents chkViewAllSuppliers As System.Windows.Controls.CheckBox

    Friend WithEvents btnPrintDatatable As System.Windows.Controls.Button

    Friend WithEvents btnExcelDatatable As System.Windows.Controls.Button

    Friend WithEvents btnOK As System.Windows.Controls.Button

    Friend WithEvents btnHelp As System.Windows.Controls.Button

    Friend WithEvents lblRowCount As System.Windows.Controls.TextBlock

    Friend WithEvents btnIndexPrevious As System.Windows.Controls.Button

    Friend WithEvents btnIndexNext As System.Windows.Controls.Button

    Friend WithEvents cmbAccountIDs As System.Windows.Controls.ComboBox

    Friend WithEvents btnGo As System.Windows.Controls.Button

    Friend WithEvents bntModifyPurchasePrice As System.Windows.Controls.Button

    Friend WithEvents btnModifyAddresses As System.Windows.Controls.Button

    Friend WithEvents lblBalance As System.Windows.Controls.TextBlock

    Friend WithEvents TabControl1 As System.Windows.Controls.TabControl

    Friend WithEvents TabPageReleaseLines As System.Windows.Controls.TabItem

    Friend WithEvents cmbLocationType As System.Windows.Controls.ComboBox

    ''' <summary>
    ''' This is a Windows Forms grid hosted in the WPF page. Its events use Windows Forms argument
    ''' types, not WPF routed events.
    ''' </summary>
    Friend WithEvents dgvPrint As System.Windows.Forms.DataGridView

    Friend WithEvents lblPrintRow As System.Windows.Controls.TextBlock

    Friend WithEvents btnPreviousPrint As System.Windows.Controls.Button

    Friend WithEvents btnNextPrint As System.Windows.Controls.Button

    Friend WithEvents btnRemovePrint As System.Windows.Controls.Button

    Friend WithEvents btnLoadOrderLine As System.Windows.Controls.Button

    Friend WithEvents btnAddAllOrderLines As System.Windows.Controls.Button

    Friend WithEvents btnAlternateSuppliers As System.Windows.Controls.Button

    Friend WithEvents btnUpdateMinStocklevel As System.Windows.Controls.Button

    Friend WithEvents TabPagePreviewLines As System.Windows.Controls.TabItem

    Friend WithEvents dgvPreview As System.Windows.Forms.DataGridView

    Friend WithEvents lblPreviewRow As System.Windows.Controls.TextBlock

    Friend WithEvents btnPreviousPreview As System.Windows.Controls.Button

    Friend WithEvents btnNextPreview As System.Windows.Controls.Button

    Friend WithEvents btnRemovePreview As System.Windows.Controls.Button

    ''' <summary>
    ''' This is a Windows Forms picker, so its Value is always a DateTime and never empty.
    ''' </summary>
    Friend WithEvents wfDateTimeSetDeliveryDate As System.Windows.Forms.DateTimePicker

    Friend WithEvents txtDeliveryTime As System.Windows.Controls.TextBox

    Friend WithEvents cmbDefaultShipMethod As System.Windows.Controls.ComboBox

    Friend WithEvents btnPrintAll As System.Windows.Controls.Button

    Friend WithEvents cmbPrintAcrobat As System.Windows.Controls.ComboBox

    Friend WithEvents NumericPrintCopies As System.Windows.Controls.ComboBox

    Friend WithEvents btnFilePath As System.Windows.Controls.Button

    Friend WithEvents btnPDFOpen As System.Windows.Controls.Button

    Friend WithEvents btneMail As System.Windows.Controls.Button

    Friend WithEvents txtNotes As System.Windows.Controls.TextBox

    Friend WithEvents TabPagePrintedOrders As System.Windows.Controls.TabItem

    Friend WithEvents dgvCurrent As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' InitializeComponent checks this flag, so the XAML is loaded and connected only once; a
    ''' second call returns without rebuilding the controls.
    ''' </summary>
    Private _contentLoaded As Boolean

    Dim lf As Integer, m_UserS As String

    Dim lp As Integer
    Dim pc As Integer

    '''<summary>
    '''InitializeComponent
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub InitializeComponent() Implements System.Windows.Markup.IComponentConnector.InitializeComponent
        If _contentLoaded Then
            Return
        End If
        _contentLoaded = True
        Dim resourceLocater As System.Uri = New System.Uri("/pms_inv;component/pur_sro_print_page.xaml", System.UriKind.Relative)
        System.Windows.Application.LoadComponent(Me, resourceLocater)
    End Sub
End Class
