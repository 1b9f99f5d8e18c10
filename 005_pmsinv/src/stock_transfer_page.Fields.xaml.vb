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


Partial Public Class stock_transfer_page
    Inherits System.Windows.Controls.Page

    Private m_UserS As String
    ''' <summary>
    ''' Index of the next table row to print; printDoc_PrintPage resumes from it on each following
    ''' page.
    ''' </summary>
    Private lp As Integer
    Private pc As Integer
    Private dtcompanyLoc As DataTable
    ''' <summary>
    ''' Row index of the shipping address in dtcompanyLoc, found by loadCompanyAddress.
    ''' </summary>
    Private shippingAdr As Integer
    Private trRef As String

    Private dtCredits As DataTable
    Private dtTemp As DataTable
    Private cE As Integer
    ''' <summary>
    ''' Row 0 is "Not Specified", so branch combo indexes match row indexes.
    ''' </summary>
    Private dtBranchIndex As DataTable
    ''' <summary>
    ''' While 0, tab changes reload nothing; it is set to 0 while combo text is set from code.
    ''' </summary>
    Private lf As Integer
    Private dgvDebitStyl As Boolean
    Private dgvCreditStyl As Boolean
    Private dtDebits As DataTable

End Class
