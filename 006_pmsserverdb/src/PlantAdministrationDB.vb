' Runs the two stored procedures that delete or add a plant attribute type. Each call opens its
' own connection from the configured connection string and closes it in Finally, on success or
' failure. On any database failure the message and the exception text are written through
' ErrorMsgWrite, then a ServerException carrying the original exception is thrown.
Imports System.Data.SqlClient
Imports rem_gen
Public Class PlantAdministrationDB
    Public Shared Sub RemoveTypeAttributePlant(ByVal AttributeTypeID As Integer, ByVal Attribute As String, ByVal UserID As Integer, ByVal userS As String)

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As New SqlCommand("admin_attribute_plant_delete", conn)

        ' The attribute is sent as VarChar of size 50, so a longer string reaches the procedure
        ' cut to its first 50 characters.
        cmd.Parameters.Add("@AttributeTypeID", SqlDbType.Int, 10).Value = AttributeTypeID
        cmd.Parameters.Add("@Attribute", SqlDbType.VarChar, 50).Value = Attribute
        cmd.CommandType = CommandType.StoredProcedure

        Try
            conn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "PlantAdministrationDB , Database Error   - unable to remove attribute type for- " & Attribute
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub
    Public Shared Sub insertTypeAttributePlant(ByVal NewAttributeName As String, ByVal tableName As String, ByVal UserID As Integer, ByVal userS As String)

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As New SqlCommand("admin_attribute_plant_insert", conn)

        ' Both names go as VarChar 50 and are cut to 50 characters if longer. Only tableName, not
        ' the new attribute name, goes into the failure message.
        cmd.Parameters.Add("@attributename", SqlDbType.VarChar, 50).Value = NewAttributeName
        cmd.Parameters.Add("@tablename", SqlDbType.VarChar, 50).Value = tableName
        cmd.CommandType = CommandType.StoredProcedure

        Try
            conn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "PlantAdministrationDB , Database Error   - unable to insert new attribute type " & tableName
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub

End Class
