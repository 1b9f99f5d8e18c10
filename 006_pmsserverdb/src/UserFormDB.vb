Imports System.Data
Imports System.Data.SqlClient
Imports rem_gen

''' <summary>
''' Shared data-access wrappers for user and role maintenance. Each method builds its own connection
''' from My.Settings.currentDBStr and runs one named stored procedure. On any exception it logs the
''' message through ErrorMsgWrite and rethrows it wrapped in a ServerException, so callers only ever
''' see ServerException for database failures.
''' </summary>
Public Class UserFormDB

    ''' <summary>
    ''' Returns the user list from users_indexload. UserID and userS are not sent to the database,
    ''' so every caller gets the same rows.
    ''' </summary>
    Public Shared Function loadUserIndex(ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim dt As New DataTable
        Dim dbconn As New SqlConnection(My.Settings.currentDBStr)
        ' The procedure name is the adapter's command text and CommandType is left at Text. SQL
        ' Server runs a batch made of a bare procedure name as a call to that procedure.
        Dim da As New SqlDataAdapter("users_indexload", dbconn)

        Try
            ' Fill opens the closed connection itself and closes it again when it finishes, so no
            ' explicit Open is needed. When the procedure returns no rows the table is empty, not
            ' Nothing.
            da.Fill(dt)

        Catch ex As Exception
            Dim msgStr = "UserFormDB , Database Error 1  "
            ErrorMsgWrite.WriteMsg(msgStr, ex.Message, False)
            Throw (New ServerException(msgStr, ex, 0))
        Finally
            ' dbconn is created before the Try, so it is never Nothing here. Close on a connection
            ' that was never opened or is already closed has no effect, so this block runs cleanly
            ' on both the success and failure paths.
            If Not dbconn Is Nothing Then
                dbconn.Close()
            End If
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Deletes a user through user_remove. Only UserID is sent; the sender id and userS take no
    ''' part in the call.
    ''' </summary>
    Public Shared Sub removeUser(ByVal UserID As Integer, ByVal UserIDSender As Integer, ByVal userS As String)

        Dim dbconn As New SqlConnection(My.Settings.currentDBStr)
        Dim dbcomm As New SqlCommand("user_remove", dbconn)

        ' For SqlDbType.Int the size argument 10 has no effect, because the type fixes the value
        ' at four bytes.
        dbcomm.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
        dbcomm.CommandType = CommandType.StoredProcedure
        Try
            ' Open is explicit here because ExecuteNonQuery needs an already open connection and
            ' throws if it is closed, unlike an adapter's Fill.
            dbconn.Open()

            dbcomm.ExecuteNonQuery()
        Catch ex As Exception
            Dim msgStr = "UserFormDB , Database Error 2 "
            ErrorMsgWrite.WriteMsg(msgStr, ex.Message, False)
            Throw (New ServerException(msgStr, ex, 0))
        Finally
            If Not dbconn Is Nothing Then
                dbconn.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Creates a user and returns the new id, read from the first column of the first row that
    ''' user_insert returns.
    ''' </summary>
    Public Shared Function insertUser(ByVal UserName As String, ByVal UserPassword As String, _
            ByVal FirstName As String, ByVal LastName As String, ByVal UserType As Integer, _
            ByVal UserIDSender As Integer, ByVal userS As String) As Integer
        Dim UserID As Integer
        Dim dbconn As New SqlConnection(My.Settings.currentDBStr)
        Dim dbcomm As New SqlCommand("user_insert", dbconn)

        ' Size 50 caps what is sent: a longer string is cut to 50 characters without an error. A
        ' Nothing argument leaves the parameter unsent, so the procedure's own default, if it has
        ' one, applies.
        dbcomm.Parameters.Add("@UserName", SqlDbType.VarChar, 50).Value = UserName
        dbcomm.Parameters.Add("@UserPassword", SqlDbType.VarChar, 50).Value = UserPassword
        dbcomm.Parameters.Add("@FirstName", SqlDbType.VarChar, 50).Value = FirstName
        dbcomm.Parameters.Add("@LastName", SqlDbType.VarChar, 50).Value = LastName
        dbcomm.Parameters.Add("@UserType", SqlDbType.Int, 10).Value = UserType
        dbcomm.CommandType = CommandType.StoredProcedure
        Try
            dbconn.Open()

            ' ExecuteScalar gives Nothing when no row comes back, and CInt(Nothing) is 0, so a
            ' return of 0 means no id was produced. A DBNull value cannot be converted; it throws
            ' InvalidCastException, which is logged and wrapped as Database Error 3.
            UserID = CInt(dbcomm.ExecuteScalar())
        Catch ex As Exception
            Dim msgStr = "UserFormDB , Database Error 3 "
            ErrorMsgWrite.WriteMsg(msgStr, ex.Message, False)
            Throw (New ServerException(msgStr, ex, 0))
        Finally
            If Not dbconn Is Nothing Then
                dbconn.Close()
            End If
        End Try
        Return UserID
    End Function
    ''' <summary>
    ''' Sends the id together with all five user fields to user_update in a single call.
    ''' </summary>
    Public Shared Sub updateUser(ByVal UserID As Integer, ByVal UserName As String, ByVal UserPassword As String, _
            ByVal FirstName As String, ByVal LastName As String, ByVal UserType As Integer, _
            ByVal UserIDSender As Integer, ByVal userS As String)

        Dim dbconn As New SqlConnection(My.Settings.currentDBStr)
        Dim dbcomm As New SqlCommand("user_update", dbconn)

        dbcomm.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
        dbcomm.Parameters.Add("@UserName", SqlDbType.VarChar, 50).Value = UserName
        dbcomm.Parameters.Add("@UserPassword", SqlDbType.VarChar, 50).Value = UserPassword
        dbcomm.Parameters.Add("@FirstName", SqlDbType.VarChar, 50).Value = FirstName
        dbcomm.Parameters.Add("@LastName", SqlDbType.VarChar, 50).Value = LastName
        dbcomm.Parameters.Add("@UserType", SqlDbType.Int, 10).Value = UserType
        dbcomm.CommandType = CommandType.StoredProcedure
        Try
            dbconn.Open()

            UserID = CInt(dbcomm.ExecuteScalar())
        Catch ex As Exception
            Dim msgStr = "UserFormDB , Database Error 4  "
            ErrorMsgWrite.WriteMsg(msgStr, ex.Message, False)
            Throw (New ServerException(msgStr, ex, 0))
        Finally
            If Not dbconn Is Nothing Then
                dbconn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns a DataSet because user_roles_load may yield several result sets. Fill adds one table
    ''' per result set, named Table, Table1 and so on, in the order the procedure returns them.
    ''' </summary>
    Public Shared Function loadUserRoles(ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim dbconn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim dbcomm As New SqlCommand("user_roles_load", dbconn)
        Dim ds As New DataSet

        dbcomm.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
        dbcomm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = dbcomm
        Try
            da.Fill(ds)

        Catch ex As Exception
            Dim msgStr = "UserFormDB , Database Error 5  "
            ErrorMsgWrite.WriteMsg(msgStr, ex.Message, False)
            ' Here the third ServerException argument is userS, whereas most methods in this class
            ' pass 0.
            Throw (New ServerException(msgStr, ex, userS))
        Finally
            If Not dbconn Is Nothing Then
                dbconn.Close()
            End If
        End Try
        Return ds
    End Function
    Public Shared Sub assignDeAssignRole(ByVal UserID As Integer, ByVal RoleID As Integer, _
                    ByVal AssignDelete As Integer, ByVal UserIDSender As Integer, ByVal userS As String)

        Dim dbconn As New SqlConnection(My.Settings.currentDBStr)
        Dim dbcomm As New SqlCommand("user_assign_deassign_role", dbconn)

        dbcomm.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
        dbcomm.Parameters.Add("@RoleID", SqlDbType.Int, 10).Value = RoleID
        dbcomm.Parameters.Add("@AssignDeAssign", SqlDbType.Int, 10).Value = AssignDelete
        dbcomm.CommandType = CommandType.StoredProcedure
        Try
            dbconn.Open()

            dbcomm.ExecuteNonQuery()
        Catch ex As Exception
            Dim msgStr = "UserFormDB , Database Error 6 "
            ErrorMsgWrite.WriteMsg(msgStr, ex.Message, False)
            Throw (New ServerException(msgStr, ex, 0))
        Finally
            If Not dbconn Is Nothing Then
                dbconn.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Removes one user-role link through user_removerole, sending both ids.
    ''' </summary>
    Public Shared Sub removeRole(ByVal UserID As Integer, ByVal RoleID As Integer, ByVal userS As String)

        Dim dbconn As New SqlConnection(My.Settings.currentDBStr)
        Dim dbcomm As New SqlCommand("user_removerole", dbconn)

        dbcomm.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
        dbcomm.Parameters.Add("@RoleID", SqlDbType.Int, 10).Value = RoleID
        dbcomm.CommandType = CommandType.StoredProcedure
        Try
            dbconn.Open()

            dbcomm.ExecuteNonQuery()
        Catch ex As Exception
            Dim msgStr = "UserFormDB , Database Error 7  "
            ErrorMsgWrite.WriteMsg(msgStr, ex.Message, False)
            Throw (New ServerException(msgStr, ex, 0))
        Finally
            If Not dbconn Is Nothing Then
                dbconn.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Like loadUserIndex, this sends no parameters, so the role list does not depend on UserID or
    ''' userS.
    ''' </summary>
    Public Shared Function loadRoleIndex(ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim dbconn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter("user_roleindex_load", dbconn)
        Dim dt As New DataTable

        Try
            da.Fill(dt)

        Catch ex As Exception
            Dim msgStr = "UserFormDB , Database Error 8 "
            ErrorMsgWrite.WriteMsg(msgStr, ex.Message, False)
            Throw (New ServerException(msgStr, ex, 0))
        Finally
            If Not dbconn Is Nothing Then
                dbconn.Close()
            End If
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Only RoleID reaches user_rolepermissions_load. Each result set it returns becomes its own
    ''' table in the DataSet.
    ''' </summary>
    Public Shared Function loadRolePermissions(ByVal RoleID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim dbconn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim dbcomm As New SqlCommand("user_rolepermissions_load", dbconn)
        Dim ds As New DataSet

        dbcomm.Parameters.Add("@RoleID", SqlDbType.Int, 10).Value = RoleID
        dbcomm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = dbcomm
        Try
            da.Fill(ds)

        Catch ex As Exception
            Dim msgStr = "UserFormDB , Database Error 9  "
            ErrorMsgWrite.WriteMsg(msgStr, ex.Message, False)
            Throw (New ServerException(msgStr, ex, userS))
        Finally
            If Not dbconn Is Nothing Then
                dbconn.Close()
            End If
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' Creates a role by name and returns its id the same way insertUser does, giving 0 when no row
    ''' comes back.
    ''' </summary>
    Public Shared Function insertRole(ByVal Role As String, ByVal UserID As Integer, ByVal userS As String) As Integer
        Dim RoleID As Integer
        Dim dbconn As New SqlConnection(My.Settings.currentDBStr)
        Dim dbcomm As New SqlCommand("user_role_insert", dbconn)

        dbcomm.Parameters.Add("@Role", SqlDbType.VarChar, 50).Value = Role
        dbcomm.CommandType = CommandType.StoredProcedure
        Try
            dbconn.Open()

            RoleID = CInt(dbcomm.ExecuteScalar())
        Catch ex As Exception
            Dim msgStr = "UserFormDB , Database Error 11  "
            ErrorMsgWrite.WriteMsg(msgStr, ex.Message, False)
            Throw (New ServerException(msgStr, ex, 0))
        Finally
            If Not dbconn Is Nothing Then
                dbconn.Close()
            End If
        End Try
        Return RoleID
    End Function
    ''' <summary>
    ''' Takes only the role id, and failures are reported as Database Error 12.
    ''' </summary>
    Public Shared Sub deleteRole(ByVal RoleID As Integer)

        Dim dbconn As New SqlConnection(My.Settings.currentDBStr)
        Dim dbcomm As New SqlCommand("user_role_delete", dbconn)

        dbcomm.Parameters.Add("@RoleID", SqlDbType.Int, 10).Value = RoleID
        dbcomm.CommandType = CommandType.StoredProcedure
        Try
            dbconn.Open()

            dbcomm.ExecuteNonQuery()
        Catch ex As Exception
            Dim msgStr = "UserFormDB , Database Error 12  "
            ErrorMsgWrite.WriteMsg(msgStr, ex.Message, False)
            Throw (New ServerException(msgStr, ex, 0))
        Finally
            If Not dbconn Is Nothing Then
                dbconn.Close()
            End If
        End Try
    End Sub


End Class
