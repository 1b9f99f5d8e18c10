' Appends a line naming the machine, the given messages and the current time to a log file in the
' process's working directory, then shows the same messages in a message box. It returns True when
' both steps succeed, and shows its own box and returns False if either one throws.
Imports System.IO

Public Class ErrorMsgWrite

Public Shared Function WriteMsg(ByVal Msg As String, ByVal SystemErrorMsg As String) As Boolean
        Try
            Dim sw As StreamWriter = New StreamWriter(System.Environment.CurrentDirectory & "\SharedFunctions-ErrorMsgs.txt", True)

            sw.WriteLine()
            sw.WriteLine(System.Environment.MachineName.ToString & _
            ", SharedFunctions, " & Msg & ", " & SystemErrorMsg & _
            ", Date - " & Now)

            sw.WriteLine()
            sw.Close()
            MsgBox(Msg & ", " & SystemErrorMsg)
        Catch Ex As Exception
            MsgBox("pmsInventory Operations  Error - unable to write error message")
            Return False
        End Try
        Return True
    End Function


End Class
