' Turns a DataTable, or a list of column headings, into comma-separated plain text and returns it;
' nothing here puts text on the clipboard itself. Both functions build the text in a
' StringBuilder. Any exception goes to ErrorMsgWrite.WriteMsg, after which the text built so far
' is still returned.
Imports System.text
<Serializable()> _
Public Class CopyToClipBoard

    Public Function CopyToClipboard(ByVal dt As DataTable) As String

        Dim sb As StringBuilder = New StringBuilder()
        Try


            Dim delimiter As String = ""
            Dim col As DataColumn
            ' Only columns whose ColumnMapping is not Hidden are written, in table order; the row
            ' loop below applies the same test, so each value stays under its heading.
            For Each col In dt.Columns
                If col.ColumnMapping <> MappingType.Hidden Then
                    sb.Append(delimiter).Append(col.ColumnName)
                    delimiter = ", "
                End If
            Next
            sb.Append(vbCrLf)

            Dim row, Column As Integer
            Column = -1
            For row = 0 To dt.Rows.Count - 1
                delimiter = ""
                For Column = 0 To dt.Columns.Count - 1
                    If dt.Columns(Column).ColumnMapping <> MappingType.Hidden Then
                        Dim s As String = ""
                        If Not IsDBNull(dt.Rows(row)(Column)) Then
                            ' A null cell is read as an empty string; the caller's table is left
                            ' as it is.
                            s = dt.Rows(row)(Column)
                        End If
                        ' An empty value also becomes "-", so a row holding "A", a null and ""
                        ' reads "A, -, -".
                        If s = "" Then s = "-"
                        sb.Append(delimiter + s)
                        delimiter = ", "
                    End If
                Next
                sb.Append(vbCrLf)
            Next

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg("Copy to clipboard , Error  - unable to copy file", ex.Message)
        End Try

        Return sb.ToString
    End Function


    ''' <summary>
    ''' Puts a fixed heading line, a blank line and a dated line above one line of the list items
    ''' joined by ", "; items {"Name", "Qty"} give "Name, Qty". A Nothing item makes ToString throw,
    ''' which ends the list there.
    ''' </summary>
    Public Function importTemplate(ByVal it As ArrayList) As String

        Dim sb As StringBuilder = New StringBuilder()
        Try
            sb.Append("Data Sheet Name")
            sb.Append(vbCrLf)
            sb.Append(vbCrLf)
            sb.Append("Date:  " & Now.ToLongDateString)
            sb.Append(vbCrLf)

            Dim delimiter As String = ""
            Dim i As Integer
            For i = 0 To it.Count - 1
                sb.Append(delimiter).Append(it.Item(i).ToString)
                delimiter = ", "
            Next
            sb.Append(vbCrLf)

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg("Copy to clipboard , Error  - unable to copy template", ex.Message)
        End Try

        Return sb.ToString

    End Function


End Class
