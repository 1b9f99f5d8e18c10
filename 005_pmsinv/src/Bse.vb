Imports System
Imports rem_gen
Imports System.Runtime.Remoting
Imports System.Data
Public Class Bse
    Inherits Addresses

    ''' <summary>
    ''' Bse keeps its own copy of the endpoint, built the same way as the inherited one, since that
    ''' field is private to Addresses.
    ''' </summary>
    Private locationURI As String = My.Settings.ConnectProtocol.ToString() & "://" & My.Settings.ConnectServer.ToString() & ":" & My.Settings.ConnectPort.ToString() & "/SrvMgr"
    ''' <summary>
    ''' Returns the server's details table; errors propagate.
    ''' </summary>
    Public Function loadDetails(ByVal UserID As Integer, ByVal UserS As String) As DataTable
        Dim util As IBse = CType(Activator.GetObject(GetType(IBse), locationURI), IBse)
        Return util.loadDetails(UserID, UserS)
    End Function
    ''' <summary>
    ''' Requests the logo for CompanyID through an itemImageData carrier; on any failure the error
    ''' is logged and an empty table is returned instead of throwing.
    ''' </summary>
    Public Function loadLogo(ByVal CompanyID As Integer, ByVal UserID As Integer, ByVal UserS As String) As DataTable

        Dim dtLogo As New DataTable

        Try
            Dim obj As IBse = CType(Activator.GetObject(GetType(IBse), locationURI), IBse)

            Dim dsLogo As New itemImageData
            dsLogo.intEntity = CompanyID
            dtLogo = obj.loadLogo(dsLogo, UserID, UserS).Copy()
            Return dtLogo
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg("  Error - unable to load logo   ", ex.Message, True)
            Return dtLogo
        End Try

    End Function

End Class
