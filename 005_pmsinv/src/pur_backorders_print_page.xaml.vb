Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Drawing.Printing
Imports System.Windows.Threading
Imports System.Data.SqlClient
Imports pmsEmail
Imports pmsEmail.ClientWorkSheet
Imports Siberix.SecurityFramework

Partial Public Class pur_backorders_print_page
    Inherits Page

    ''' <summary>
    ''' Starts at 0, the default Visual Basic gives Integer fields, until code assigns it.
    ''' </summary>
    Private lp As Integer
    ''' <summary>
    ''' Likewise holds 0 until assigned, as every Integer field starts at zero.
    ''' </summary>
    Private pc As Integer
End Class
