Public Class safeFileName
''' <summary>
''' Replaces each character that a file name cannot hold with "_", so "A/B Ltd" gives "A_B Ltd".
''' </summary>
Public Shared Function clean(ByVal source As String) As String
    Return String.Join("_", source.Split(IO.Path.GetInvalidFileNameChars()))
End Function
End Class
