' Appends one error entry, framed by blank lines, to a text log in the application folder and can
' also show it in a message box; returns False only when something inside the Try fails.
Imports System.IO
Public Class ErrorMsgWrite

    Public Shared Function WriteMsg(ByVal Msg As String, ByVal SystemErrorMsg As String, Optional ByVal display As Boolean = True) As Boolean
        Const FILE_NAME As String = "ServerErrorMessages.txt"
        Try
            ' Open the log file for appending; it is created if it does not exist.
            Dim filestr As String = My.Application.Info.DirectoryPath & "\" & FILE_NAME
            Dim OpenLog_Info As New StreamWriter(filestr, True)
            OpenLog_Info.WriteLine()
            ' Each entry is comma separated: machine name, a fixed ServerDB tag, the caller's
            ' message, the system message and the current local date and time.
            OpenLog_Info.WriteLine(System.Environment.MachineName.ToString & ", ServerDB, " + Msg + ", " + SystemErrorMsg + ", Date - " & Now())
            OpenLog_Info.WriteLine()
            OpenLog_Info.Close()
            If display = True Then
                MsgBox(Msg + ", " + SystemErrorMsg)
            End If
        Catch e As Exception
            MsgBox("pmsInventory Operations  Error - unable to write error message")
            Return False
        End Try
        Return True
    End Function

End Class
