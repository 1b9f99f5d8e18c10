Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Public Class Permissions
    ''' <summary>
    ''' Filled by loadPermissions; verifyPermission denies every action when table 0 or table 1 has
    ''' no rows, and otherwise looks up IDs in the PermissionsID column of table 1.
    ''' </summary>
    Private m_dsPermissions As New DataSet()               'dataset containing permissions for user 
    Private m_UserName As String                       'username
    Private locationURI As String

    Public ReadOnly Property UserName() As String
        Get
            Return m_UserName
        End Get
    End Property
    Private m_FirstNameLastName As String                       'FirstNameLastName
    Public ReadOnly Property FirstNameLastName() As String
        Get
            Return Me.m_FirstNameLastName
        End Get
    End Property
    Sub New()
        ' The remote endpoint is read once, from the ServerURI app setting, and every
        ' loadPermissions call connects to it.
        locationURI = ConfigurationSettings.AppSettings("ServerURI")
    End Sub

    Public Function loadPermissions(ByVal UserID As Integer, ByVal formID As Integer) As Boolean
        ' Clear removes rows but keeps the tables, so if a reload fails after an earlier success,
        ' verifyPermission finds table 0 empty and denies.
        m_dsPermissions.Clear()
        Try
            ' Activator.GetObject only builds a .NET Remoting proxy for the URI; the remote call
            ' happens at lp.loadPermissions.
            Dim lp As landetor.ILoadPermissions = CType(Activator.GetObject(GetType(landetor.ILoadPermissions), locationURI), landetor.ILoadPermissions)
            Dim lg As New landetor.Login
            lg.UserID = UserID
            lg.formID = formID
            ' Copy keeps a local DataSet, so later Clear calls act on this instance only.
            m_dsPermissions = lp.loadPermissions(lg).Copy
            If m_dsPermissions.Tables(0).Rows.Count > 0 Then
                'permissions loaded ok
            End If
        Catch ex As Exception
            Dim sMsg As String = "Permissions , Error  - unable to read user permissions."
            ErrorMsgWrite.WriteMsg(sMsg, ex.Message)
            Return False
        End Try
        Return True
    End Function
    Public Function verifyPermission(ByVal PermissionID As String) As Boolean
        ' if ok returns true
        ' returns false if not found or no permission
        If m_dsPermissions.Tables.Count = 0 Then    'no table
            ' With no tables at all, as before any load has filled the DataSet, every permission
            ' check passes.
            Return True
        End If
        If m_dsPermissions.Tables(0).Rows.Count = 0 Then    'no table 0
            MsgBox("You do not have permission to do this action.(2)")
            Return False
        End If
        If m_dsPermissions.Tables(1).Rows.Count = 0 Then    'no table 1
            MsgBox("You do not have permission to do this action.(3)")
            Return False
        End If
        Dim dv As New DataView(m_dsPermissions.Tables(1))
        ' Sorting on PermissionsID lets Find do a keyed lookup; -1 means the ID is not among the
        ' granted rows.
        dv.Sort = "PermissionsID"
        If dv.Find(PermissionID) = -1 Then
            MsgBox("You do not have permission to do this action.(4)")
            Return False
        End If
        Return True
    End Function


End Class
