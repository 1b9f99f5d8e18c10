Imports Neodynamic.WinControls.BarcodeProfessional
Imports System.Data.SqlClient
Imports System
Imports System.Net.Mail
Imports System.Web.UI.WebControls

Partial Public Class pur_sro_print_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Class-level Dim makes these fields private; lf starts at 0 and m_UserS at Nothing until
    ''' assigned.
    ''' </summary>
    Dim lf As Integer, m_UserS As String

    ''' <summary>
    ''' Like lf, lp and pc are private and start at 0.
    ''' </summary>
    Dim lp As Integer
    Dim pc As Integer
End Class
