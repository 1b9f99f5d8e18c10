''' <summary>
''' Returns the text after the last backslash, so "C:\data\a.txt" gives "a.txt"; with no backslash,
''' the whole string comes back.
''' </summary>
Public Class extractFileName
Public Shared Function strip(ByVal source As String) As String
    Dim I As Integer
    Dim NewName As String = ""
    Dim NewChar As String
    For I = source.Length To 1 Step -1
        NewChar = source.Substring(I - 1, 1)
        If NewChar = "\" Then
            Exit For
        End If
        NewName = NewChar & NewName
            Next
    Return NewName
End Function
End Class
