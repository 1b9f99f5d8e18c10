Imports System.IO
Imports Microsoft.SqlServer.TransactSql.ScriptDom

' The database scripts of 006_pmsserverdb/sql: SQL Server is not on this machine, so each script is
' read with Microsoft's own T-SQL parser.
Public Class SqlScriptsTests

    Private Shared Function sqlFolder() As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do While d IsNot Nothing
            Dim p As String = Path.Combine(d.FullName, "006_pmsserverdb", "sql")
            If Directory.Exists(p) Then Return p
            d = d.Parent
        Loop
        Return Nothing
    End Function

    <Fact>
    Public Sub EveryScriptParsesAsTSql()
        Dim folder As String = sqlFolder()
        Assert.NotNull(folder)
        Dim files As String() = Directory.GetFiles(folder, "*.sql")
        Array.Sort(files, StringComparer.Ordinal)
        ' The tables script runs first, and each area's procedures come after it.
        Assert.Equal("01_tables.sql", Path.GetFileName(files(0)))
        Assert.Contains(files, Function(f) Path.GetFileName(f) = "10_company.sql")
        Assert.Contains(files, Function(f) Path.GetFileName(f) = "20_inventory.sql")
        Dim procs As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each f As String In files
            Dim errors As IList(Of ParseError) = Nothing
            Dim script As TSqlScript
            Using r As New StreamReader(f)
                script = DirectCast(New TSql160Parser(False).Parse(r, errors), TSqlScript)
            End Using
            Assert.True(errors.Count = 0, Path.GetFileName(f) & ": " & String.Join("; ", errors.Select(Function(e) "line " & e.Line & " " & e.Message)))
            Assert.NotEmpty(script.Batches)
            ' A procedure made twice would fail on the server at the second CREATE.
            For Each b As TSqlBatch In script.Batches
                For Each st As TSqlStatement In b.Statements
                    Dim cp As CreateProcedureStatement = TryCast(st, CreateProcedureStatement)
                    If cp IsNot Nothing Then
                        Dim name As String = cp.ProcedureReference.Name.BaseIdentifier.Value
                        Assert.True(procs.Add(name), Path.GetFileName(f) & ": " & name & " is created twice")
                        Assert.True(b.Statements.Count = 1, Path.GetFileName(f) & ": " & name & " must stand alone in its batch")
                    End If
                Next
            Next
        Next
    End Sub

End Class
