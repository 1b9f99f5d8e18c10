' Shared methods that delete, update and insert GL attribute types in SQL Server, each opening its
' own connection from the configured connection string. Delete and update pass their arguments to
' stored procedures, while insert builds an INSERT statement for one of two tables. All three
' share one failure path: log a numbered message with the database error text, then rethrow it as
' a ServerException that wraps the original exception. The Finally block closes the connection on
' success and on failure.
Imports System.Data.SqlClient

Imports rem_gen

Public Class AccAdmininstrationDB

    'function used in removing attribute type GL
    Public Shared Sub removeAttributeTypeGL(ByVal AttributeTypeID As Integer, ByVal Attribute As String)

        Dim conn As New SqlConnection(My.Settings.currentDBStr)

        Dim cmd As SqlCommand

        cmd = New SqlCommand("admin_attribute_gl_delete", conn)
        cmd.Parameters.Add("@AttributeTypeID", SqlDbType.Int, 10).Value = AttributeTypeID
        cmd.Parameters.Add("@Attribute", SqlDbType.VarChar, 50).Value = Attribute

        cmd.CommandType = CommandType.StoredProcedure

        Try
            conn.Open()
            cmd.ExecuteNonQuery()
        Catch e As Exception
            ' The number in the message tells which of the three methods failed, since all three
            ' log under the same class name.
            Dim message As String = "AccAdministrationDB , Database Error 1"
            ErrorMsgWrite.WriteMsg(message, e.Message, False)
            Throw New ServerException(message, e, 0)
        Finally
            If conn IsNot Nothing Then
                ' Runs after both success and a rethrown error, so no connection is left open when
                ' the exception leaves the method.
                conn.Close()
            End If
        End Try
    End Sub
    'function used in updating attribute type GL
    Public Shared Sub updateAttributeTypeGL(ByVal AttributeTypeID As Integer, ByVal Attribute As String, ByVal Description As String, ByVal CodeID1 As Integer, ByVal CodeID2 As Integer)
        Dim conn As New SqlConnection(My.Settings.currentDBStr)

        Dim cmd As SqlCommand

        cmd = New SqlCommand("admin_attribute_gl_update", conn)
        ' The attribute type and attribute name together identify the row the procedure changes;
        ' the description and the two code values are the new data.
        cmd.Parameters.Add("@AttributeTypeID", SqlDbType.Int, 10).Value = AttributeTypeID
        cmd.Parameters.Add("@Attribute", SqlDbType.VarChar, 50).Value = Attribute
        cmd.Parameters.Add("@Description", SqlDbType.VarChar, 50).Value = Description
        cmd.Parameters.Add("@CodeID1", SqlDbType.Int, 50).Value = CodeID1
        cmd.Parameters.Add("@CodeID2", SqlDbType.Int, 50).Value = CodeID2

        cmd.CommandType = CommandType.StoredProcedure

        Try
            conn.Open()
            cmd.ExecuteNonQuery()
        Catch e As Exception
            Dim message As String = "AccAdministrationDB , Database Error 2"
            ErrorMsgWrite.WriteMsg(message, e.Message, False)
            Throw New ServerException(message, e, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
    End Sub
    'function used in adding attribute types
    Public Shared Sub insertTypeAttributeGL(ByVal NewAttributeName As String, ByVal tableName As String, ByVal attributecode As String, ByVal intCode1 As Integer, ByVal intCode2 As Integer)
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlCommand
        Dim CmdStr As String = ""

        ' Only these two names produce a statement; "gl_defaults" writes to the gl_acc_defaults
        ' table.
        If tableName = "gl_acc_type" Then
            ' The new ID is the current maximum plus one, for example 7 gives 8, and isnull makes
            ' an empty table start at 1; updlock and holdlock keep the table's range locked so two
            ' concurrent inserts cannot read the same maximum.
            CmdStr = " Insert gl_acc_type(TypeID,TypeDesc, DateRaised, LowerLimit, UpperLimit)" & _
            " Select isnull(max(TypeID),0)+1,@attributename,getdate(),@intCode1,@intCode2 from gl_acc_type with (updlock, holdlock)"
        ElseIf tableName = "gl_defaults" Then
            ' Only the name and the current date are stored here, so the two integer codes have no
            ' effect for this table.
            CmdStr = " Insert gl_acc_defaults(DefaultID,Description, DateRaised) " & _
            "Select isnull(max(DefaultID),0)+1,@attributename,getdate() from gl_acc_defaults with (updlock, holdlock)"
        End If

        cmd = New SqlCommand(CmdStr, conn)
        cmd.Parameters.Add("@attributename", SqlDbType.VarChar, 50).Value = NewAttributeName
        cmd.Parameters.Add("@tablename", SqlDbType.VarChar, 50).Value = tableName
        If attributecode Is Nothing Then
            attributecode = ""
        End If
        cmd.Parameters.Add("@attributecode", SqlDbType.VarChar, 50).Value = attributecode
        cmd.Parameters.Add("@intCode1", SqlDbType.Int, 10).Value = intCode1
        cmd.Parameters.Add("@intCode2", SqlDbType.Int, 10).Value = intCode2

        ' Text rather than StoredProcedure, because the SQL is built in this method.
        cmd.CommandType = CommandType.Text

        Try
            conn.Open()
            cmd.ExecuteNonQuery()
        Catch e As Exception
            Dim message As String = "AccAdministrationDB , Database Error 3"
            ErrorMsgWrite.WriteMsg(message, e.Message, False)
            Throw New ServerException(message, e, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
    End Sub
End Class
