' Appends a record to SharedFunctions-ErrorMsgs.txt in the current directory, framed by blank
' lines: machine name, message, system message and timestamp. It can also show the message in a
' box. Returns True, or False after a fixed message box when anything in the block throws.
Imports System.io
Public Class ErrorMsgWrite
    Public Shared Function WriteMsg(ByVal Msg As String, ByVal SystemErrorMsg As String, Optional ByVal display As Boolean = True) As Boolean
        Try
            Dim errorPath As String = Environment.CurrentDirectory()
            errorPath &= "\SharedFunctions-ErrorMsgs.txt"
            Dim sw As StreamWriter = New StreamWriter(errorPath, True)
            sw.WriteLine()
            sw.WriteLine(Environment.MachineName.ToString() & ", SharedFunctions, " & Msg & ", " & SystemErrorMsg & ", Date - " & Now())
            sw.WriteLine()
            sw.Close()

            If display = True Then MsgBox(Msg & ", " & SystemErrorMsg)
        Catch exMsg As Exception
            MsgBox("pmsInventory Operations  Error - unable to write error message")
            Return False
        End Try
        Return True
    End Function
End Class
