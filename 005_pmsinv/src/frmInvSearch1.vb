' Declares the inventory search form. The form holds toolbar controls for barcode layout settings,
' a barcode control, a font dialog, a print button and public fields that other code can read or
' set. Dispose frees the designer component container before the base form's cleanup. The
' constructor builds the controls through InitializeComponent.
Imports rstreporting
Imports rstbarcoding
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports Drawing = System.Drawing


'used for searching inventory database.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmInvSearch1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only for an explicit Dispose call, and components may be Nothing when
        ' the designer added no components, so both are checked.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base form's Dispose runs on both paths, whether or not the component container was
        ' freed.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These toolbar text and combo boxes hold barcode layout values: bar width, Code 128 character
    ''' set, left/right, top and bottom quiet zones, and bar ratio.
    ''' </summary>
    Friend WithEvents txtBarWidth As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel13 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmbCharSetCode128 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel14 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStrip4 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel15 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel16 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents txtQuietZoneLeftRight As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel17 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents txtQuietZoneTop As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel18 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents txtQuietZoneBottom As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents BarcodeProfessional1 As Neodynamic.WinControls.BarcodeProfessional.BarcodeProfessional
    Friend WithEvents ToolStripLabel21 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents cmbBarCodeRatio As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents FontDialog3 As System.Windows.Forms.FontDialog
    Friend WithEvents lblBarcodeSymbology As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtAdditionalText As System.Windows.Forms.TextBox
    Friend WithEvents chkCalcCheckSum As System.Windows.Forms.CheckBox
    Friend WithEvents PrintToolStripButton As System.Windows.Forms.ToolStripButton

    Dim m_UserS As String
    Dim m_UserID As Integer

    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    Dim lf As Integer = 0 ' used in closing which form calls are made from
    Dim dtIndex As New DataTable
    Public dsAttributesCache As New DataSet
    Dim landscape As Integer = 0
    Dim Printername As String
    ''' <summary>
    ''' Public so code outside the form can read or set them; find, Cancel, discontinued and
    ''' nonstock start False, strings start Nothing and integers start at zero.
    ''' </summary>
    Public find As Boolean = False
    Public findItem As String
    Public ItemDesc As String
    Public itemUnit As Integer
    Public Cancel As Boolean = False
    Public buildbuy As String
    Public discontinued As Boolean = False
    Public nonstock As Boolean = False
    Public TaxCodeID As Integer

    Dim barcodeLoad As Integer
    Private toolTip1 As New ToolTip()
    Dim lp As Integer 'left position
    Dim pc As Integer 'Printer copies

    ''' <summary>
    ''' Field initializers such as locationURI and dtIndex have already run when InitializeComponent
    ''' creates the controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
