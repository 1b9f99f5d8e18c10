' Maintains attribute lookup entries through three stored procedures, for deleting, updating and
' inserting. Each call opens its own connection, runs a non-query and closes the connection in
' Finally. Delete and update identify an attribute by AttributeTypeID together with its Attribute
' name, while insert also passes a table name. Failures are logged with an AdminDB tag numbered 1
' to 3 and rethrown as rem_gen.ServerException.
Imports rem_gen
Imports System.Data
Imports System.Data.SqlClient

Public Class AdminDB

    ''' <summary>
    ''' Deletes the attribute with this name under the given type; the type ID and name are the only
    ''' values sent to the procedure.
    ''' </summary>
    Public Shared Sub attribDel(ByVal AttributeTypeID As Integer, ByVal Attribute As String, ByVal UserID As Integer, ByVal userS As String)
        Dim conn As SqlConnection = New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlCommand = New SqlCommand("admin_attribute_delete", conn)

        cmd.Parameters.Add("@AttributeTypeID", SqlDbType.Int, 10).Value = AttributeTypeID
        cmd.Parameters.Add("@Attribute", SqlDbType.VarChar, 50).Value = Attribute
        cmd.CommandType = CommandType.StoredProcedure
        Try
            conn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim ers As String = "AdminDB , Database Error 1"
            ErrorMsgWrite.WriteMsg(ers, ex.Message, False)
            Throw New Global.rem_gen.ServerException(ers, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try

    End Sub 'delete

    ''' <summary>
    ''' Updates the description, decimal value and code of the attribute found by type ID and name.
    ''' </summary>
    Public Shared Sub attribUpdate(ByVal AttributeTypeID As Integer, ByVal Attribute As String, ByVal Description As String, ByVal Value As Decimal, ByVal Code As String, ByVal UserID As Integer, ByVal userS As String)
        Dim conn As SqlConnection = New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlCommand = New SqlCommand("admin_attribute_update", conn)


        cmd.Parameters.Add("@AttributeTypeID", SqlDbType.Int, 10).Value = AttributeTypeID
        cmd.Parameters.Add("@Attribute", SqlDbType.VarChar, 50).Value = Attribute
        cmd.Parameters.Add("@Description", SqlDbType.VarChar, 50).Value = Description
        cmd.Parameters.Add("@Value", SqlDbType.Decimal, 50).Value = Value
        cmd.Parameters.Add("@Code", SqlDbType.VarChar, 50).Value = Code
        cmd.CommandType = CommandType.StoredProcedure
        Try
            conn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim ers As String = "AdminDB , Database Error 2"
            ErrorMsgWrite.WriteMsg(ers, ex.Message, False)
            Throw New Global.rem_gen.ServerException(ers, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try

    End Sub 'update

    ''' <summary>
    ''' Inserts a new attribute. Only the user, name and table are required; a missing type ID goes
    ''' in as 0, missing codes as empty strings, and a missing value as "0".
    ''' </summary>
    Public Shared Sub attribInsert(ByVal UserID As Integer, _
                                                    ByVal userS As String, _
                                                    ByVal NewAttributeName As String, _
                                                    ByVal tableName As String, _
                                                    Optional ByVal attributetypeID As Integer = 0, _
                                                    Optional ByVal attributecode As String = "", _
                                                     Optional ByVal Value As String = "0", _
                                                      Optional ByVal Code As String = "")

        ' A Nothing value would leave the parameter without a value, which a stored procedure
        ' treats as not supplied, so an empty string is substituted first.
        If attributecode Is Nothing Then
            attributecode = ""
        End If
        Dim conn As SqlConnection = New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlCommand = New SqlCommand("admin_attribute_insert", conn)

        cmd.Parameters.Add("@attributename", SqlDbType.VarChar, 50).Value = NewAttributeName
        cmd.Parameters.Add("@tablename", SqlDbType.VarChar, 50).Value = tableName
        cmd.Parameters.Add("@attributetypeID", SqlDbType.Int, 10).Value = attributetypeID
        cmd.Parameters.Add("@attributecode", SqlDbType.VarChar, 50).Value = attributecode
        ' Value arrives as a string and is converted to decimal only when the command runs, so
        ' text that is not a number fails inside the Try and is reported as Error 3.
        cmd.Parameters.Add("@Value", SqlDbType.Decimal, 50).Value = Value
        cmd.Parameters.Add("@Code", SqlDbType.VarChar, 50).Value = Code
        cmd.CommandType = CommandType.StoredProcedure
        Try
            conn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim ers As String = "AdminDB , Database Error 3"
            ErrorMsgWrite.WriteMsg(ers, ex.Message, False)
            Throw New Global.rem_gen.ServerException(ers, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try

    End Sub 'insert


End Class 'AdminDB
