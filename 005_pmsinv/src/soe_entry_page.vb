Imports pms_inv.pmsDB
Imports pms_inv.pmsInterface
Imports pms_inv.FileIO
Imports pms_inv.Quotations
Imports pms_inv.sConfigs
Imports pms_inv.MySharedFunctions
Imports pms_inv.SharedUtilities
Imports pms_inv.Sale_Orders
Imports System.Net.Mail
Imports System.Windows.Controls

Partial Public Class soe_entry_page

    Inherits Page

    ''' <summary>
    ''' Class-level Dim makes this private to the page; it holds Nothing until assigned.
    ''' </summary>
    Dim m_UserS As String   'passed user id string
    '-----------Constant for Quotation line edits------------------
    Dim cE As Integer  'Constant

    ''' <summary>
    ''' These Integer fields start at 0 and keep their values for the life of the page instance.
    ''' </summary>
    Dim adrFr As Integer
    Dim adrTo As Integer
    Dim lf As Integer
    Dim lp As Integer
    Dim pc As Integer

    ''' <summary>
    ''' Both header strings start as Nothing until assigned.
    ''' </summary>
    Dim printheader As String
    Dim printheader2 As String

End Class
