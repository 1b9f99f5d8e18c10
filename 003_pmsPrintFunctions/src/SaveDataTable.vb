' Writes a DataTable to a text file as comma-separated lines: first the names of the columns not
' marked Hidden, then one line per row with their values in the same order. An existing file of
' that name is overwritten.
Imports System.IO
Imports System.text
Public Class SaveDataTable

  
    Public Sub DataTableSave(ByVal dt As DataTable, ByVal filename As String)

        Dim delimiter As String = ""
        Dim sb As StringBuilder = New StringBuilder
        ' The writer is opened before the Try, so a bad path or denied access reaches the caller
        ' rather than WriteMsg. The Finally block closes it, flushing the text, even when writing
        ' fails.
        Dim writer As System.IO.StreamWriter = New System.IO.StreamWriter(filename)
        Try


        Dim col As DataColumn
        For Each col In dt.Columns
            If col.ColumnMapping <> MappingType.Hidden Then
                sb.Append(delimiter).Append(col.ColumnName)
                delimiter = ", "
            End If
        Next

        writer.Write(sb.ToString)
        writer.WriteLine()

        For row As Integer = 0 To dt.Rows.Count - 1
            delimiter = ""
            For column As Integer = 0 To dt.Columns.Count - 1
                If dt.Columns(column).ColumnMapping <> MappingType.Hidden Then
                    Dim s As String = ""
                    If Not IsDBNull(dt.Rows(row)(column)) Then
                        ' A null field is left empty here, and the empty field is then
                        ' written as "-".
                        s = dt.Rows(row)(column)
                    End If
                    If s = "" Then s = "-"
                    writer.Write(delimiter + s)
                    delimiter = ", "
                End If
            Next

            writer.WriteLine()
        Next

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg("SaveDatatable , Error  - unable to save file", ex.Message)
        Finally
            If (Not writer Is Nothing) Then
                writer.Close()
            End If

        End Try

    End Sub


End Class
