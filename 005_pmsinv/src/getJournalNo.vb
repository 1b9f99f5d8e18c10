Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports rem_gen
''' <summary>
''' JournalNo keeps the last reference fetched. It stays Nothing until fetch succeeds and keeps
''' its old value after a failure.
''' </summary>
Public Class getJournalNo

    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    Private m_verify As Boolean
    Private m_JournalNo As String
    Public ReadOnly Property JournalNo() As String
        Get
            Return m_JournalNo
        End Get
    End Property


    ''' <summary>
    ''' Returns False and shows a message on any failure. Read JournalNo only after this returns
    ''' True.
    ''' </summary>
    Public Function fetch(ByVal m_UserID As Integer, ByVal m_UserS As String) As Boolean

        Try
            Dim Iglac As IglAccountsform
            Iglac = DirectCast(Activator.GetObject(GetType(IglAccountsform), locationURI), IglAccountsform)
            m_JournalNo = Iglac.getJournalReference(My.Settings.UserID, m_UserS)
        Catch ex As Exception
            MsgBox("Unable to get Journal no." & ex.Message)
            Return False
        End Try
        Return True

    End Function

End Class
