Imports System.Windows.Interop
Imports DRABETRO.SharedFunctions.Globals
Imports DRABETRO.SharedFunctions.Constants
Imports MoreLinq

Imports System

Imports System.Data.Odbc
Imports System.Data
Imports System.Web.HttpUtility
Imports System.Data.SqlClient
Imports System.Security.Permissions


<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class stock_transfer_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' As WithEvents fields, Handles clauses bind to whatever object is currently assigned here.
    ''' Assigning a new object moves those handlers from the old one to the new one. Setting a field
    ''' to Nothing detaches them.
    ''' </summary>
    Friend WithEvents stock_transfer_pg As stock_transfer_page
    Friend WithEvents lblpdfFilepath As System.Windows.Controls.TextBlock
    Friend WithEvents lblPDFfilename As System.Windows.Controls.TextBlock
    Friend WithEvents txtCaptionText As System.Windows.Controls.TextBlock
    Friend WithEvents btnPrintDatatable As System.Windows.Controls.Button
    Friend WithEvents btnExcelDatatable As System.Windows.Controls.Button
    Friend WithEvents btnFilePath As System.Windows.Controls.Button
    Friend WithEvents btnPDFOpenReceipt As System.Windows.Controls.Button
    Friend WithEvents btnOK As System.Windows.Controls.Button
    Friend WithEvents btnRefresh As System.Windows.Controls.Button
    Friend WithEvents btnHelp As System.Windows.Controls.Button
    Friend WithEvents TabControl1 As System.Windows.Controls.TabControl
    Friend WithEvents TabPageImportTransfer As System.Windows.Controls.TabItem
    Friend WithEvents btnAddNewItemCredit As System.Windows.Controls.Button
    Friend WithEvents btnViewAdditionalSearchImport As System.Windows.Controls.Button
    Friend WithEvents cmbItemNoImport As System.Windows.Controls.ComboBox
    Friend WithEvents mnuImportNoLoc As System.Windows.Controls.MenuItem
    Friend WithEvents mnuImport_Loc_Qty As System.Windows.Controls.MenuItem
    Friend WithEvents mnuImport_Loc_Qty_Value As System.Windows.Controls.MenuItem
    Friend WithEvents mnuImport_Excel As System.Windows.Controls.MenuItem
    Friend WithEvents txtWorkSheetName As System.Windows.Controls.TextBox
    ''' <summary>
    ''' This is a Windows Forms grid on a WPF page, so it can only sit inside a WindowsFormsHost.
    ''' Its events, styling and selection follow the Windows Forms model, not WPF data binding.
    ''' </summary>
    Friend WithEvents dgvCredit As System.Windows.Forms.DataGridView
    Friend WithEvents lblRowImport As System.Windows.Controls.TextBlock
    Friend WithEvents txtCreditCurrentRow As System.Windows.Controls.TextBox
    Friend WithEvents btnFindCredit As System.Windows.Controls.Button
    Friend WithEvents btnPrevCredit As System.Windows.Controls.Button
    Friend WithEvents btnNextCredit As System.Windows.Controls.Button
    Friend WithEvents btnRemoveCredit As System.Windows.Controls.Button
    Friend WithEvents btnViewLocationsImport As System.Windows.Controls.Button
    Friend WithEvents chkDoNotDisplayLocSel As System.Windows.Controls.CheckBox
    Friend WithEvents btnImportSave As System.Windows.Controls.Button
    Friend WithEvents cmbPrintAcrobatCredit As System.Windows.Controls.ComboBox
    Friend WithEvents txtImportReference As System.Windows.Controls.TextBox
    Friend WithEvents TabPageCreateTransfer As System.Windows.Controls.TabItem
    Friend WithEvents btnAddNewItemDebit As System.Windows.Controls.Button
    Friend WithEvents btnViewAdditionalSearchDebit As System.Windows.Controls.Button
    Friend WithEvents cmbItemNoDebits As System.Windows.Controls.ComboBox
    Friend WithEvents mnuImportNoLoc_debit As System.Windows.Controls.MenuItem
    Friend WithEvents mnuImport_Loc_Qty_debit As System.Windows.Controls.MenuItem
    Friend WithEvents cmbBranchName As System.Windows.Controls.ComboBox
    Friend WithEvents btnDeleteBranch As System.Windows.Controls.Button
    ''' <summary>
    ''' Like dgvCredit, this is a Windows Forms grid hosted inside the WPF page, with Windows Forms
    ''' events and cell styling.
    ''' </summary>
    Friend WithEvents dgvDebit As System.Windows.Forms.DataGridView
    Friend WithEvents lblRowDebit As System.Windows.Controls.TextBlock
    Friend WithEvents txtDebitCurrentRow As System.Windows.Controls.TextBox
    Friend WithEvents btnFindDebit As System.Windows.Controls.Button
    Friend WithEvents btnPrevDebit As System.Windows.Controls.Button
    Friend WithEvents btnNextDebit As System.Windows.Controls.Button
    Friend WithEvents btnRemoveDebit As System.Windows.Controls.Button
    Friend WithEvents btnViewLocations_Debit As System.Windows.Controls.Button
    Friend WithEvents chkShowCosts As System.Windows.Controls.CheckBox
    Friend WithEvents chkDoNotDisplayLocSel_Debit As System.Windows.Controls.CheckBox
    Friend WithEvents btnDebitSave As System.Windows.Controls.Button
    Friend WithEvents cmbPrintAcrobatDebit As System.Windows.Controls.ComboBox
    Friend WithEvents txtNotes As System.Windows.Controls.TextBox
    Friend WithEvents TabPageDebitsHistory As System.Windows.Controls.TabItem
    Friend WithEvents cmbBranchIndexLog As System.Windows.Controls.ComboBox
    ''' <summary>
    ''' This Windows Forms DateTimePicker is hosted in the WPF page too. Its Value is always a
    ''' DateTime and never Nothing, unlike a WPF DatePicker's nullable SelectedDate.
    ''' </summary>
    Friend WithEvents wfDateTimeSched As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnPreviousLog As System.Windows.Controls.Button
    Friend WithEvents btnNextLog As System.Windows.Controls.Button
    Friend WithEvents ChkMonth As System.Windows.Controls.CheckBox
    Friend WithEvents chkItemLogCount As System.Windows.Controls.CheckBox
    ''' <summary>
    ''' This is a third hosted Windows Forms grid, so the same Windows Forms event and styling rules
    ''' apply as for dgvCredit and dgvDebit.
    ''' </summary>
    Friend WithEvents dgvDebitLog As System.Windows.Forms.DataGridView
    Friend WithEvents TabPageCreateBranch As System.Windows.Controls.TabItem
    Friend WithEvents txtNewBranchName As System.Windows.Controls.TextBox
    Friend WithEvents btnInsertNewBranchName As System.Windows.Controls.Button

    Private m_UserS As String
    Private lp As Integer
    Private pc As Integer
    Private dtcompanyLoc As DataTable
    Private shippingAdr As Integer
    Private trRef As String

    Private dtCredits As DataTable
    Private dtTemp As DataTable
    Private cE As Integer
    Private dtBranchIndex As DataTable
    Private lf As Integer
    Private dgvDebitStyl As Boolean
    Private dgvCreditStyl As Boolean
    Private dtDebits As DataTable

End Class
