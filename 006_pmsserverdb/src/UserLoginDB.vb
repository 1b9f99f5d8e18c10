Imports System.Data
Imports System.Data.SqlClient
Imports rem_gen


''' <summary>
''' Data access for login: verifying a user against the database, loading a user's permissions for a
''' form, and reporting the application version and database name to a client.
''' </summary>
Public Class UserLoginDB

    ''' <summary>
    ''' All five identifying strings go to user_verifyuser, which decides whether they match. The
    ''' returned table holds whatever rows the procedure selects and is empty when there is no
    ''' match.
    ''' </summary>
    Public Shared Function verifyUser(ByVal DomainName As String, ByVal DomainUserName As String, _
            ByVal MachineName As String, ByVal Application As String, ByVal UserName As String, _
            ByVal UserS As String) As DataTable
        Dim datRet As New DataTable
        Dim dbconn As New SqlConnection(My.Settings.currentDBStr)
        Try
            ' The adapter and command are built inside the Try, so a failure while setting
            ' parameters is logged and wrapped the same way as a failure in Fill.
            Dim db_adapt As New SqlDataAdapter
            Dim dbcomm As New SqlCommand("user_verifyuser", dbconn)

            dbcomm.Parameters.Add("@DomainName", SqlDbType.VarChar, 50).Value = DomainName
            dbcomm.Parameters.Add("@DomainUserName", SqlDbType.VarChar, 50).Value = DomainUserName
            dbcomm.Parameters.Add("@MachineName", SqlDbType.VarChar, 50).Value = MachineName
            dbcomm.Parameters.Add("@Application", SqlDbType.VarChar, 50).Value = Application
            dbcomm.Parameters.Add("@UserName", SqlDbType.VarChar, 50).Value = UserName
            dbcomm.CommandType = CommandType.StoredProcedure

            db_adapt.SelectCommand = dbcomm
            db_adapt.Fill(datRet)

        Catch ex As Exception
            Dim msgStr = "UserLoginDB , Database Error  - unable to verify user"
            ErrorMsgWrite.WriteMsg(msgStr, ex.Message, False)
            Throw (New ServerException(msgStr, ex, 0))
        Finally
            If Not dbconn Is Nothing Then
                dbconn.Close()
            End If
        End Try
        Return datRet
    End Function

    ''' <summary>
    ''' Loads the permissions of one user for one form. Fill adds one table per result set the
    ''' procedure returns.
    ''' </summary>
    Public Shared Function userPermissions(ByVal UserID As Integer, ByVal formID As Integer, ByVal userS As String) As DataSet
        Dim datRet As New DataSet
        Dim dbconn As New SqlConnection(My.Settings.currentDBStr)
        Try
            Dim db_adapt As New SqlDataAdapter
            Dim dbcomm As New SqlCommand("user_permissions", dbconn)

            dbcomm.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
            dbcomm.Parameters.Add("@formID", SqlDbType.Int, 10).Value = formID
            dbcomm.CommandType = CommandType.StoredProcedure
            db_adapt.SelectCommand = dbcomm
            db_adapt.Fill(datRet)

        Catch ex As Exception
            Dim msgStr = "UserLoginDB , Database Error  - unable to load user permissions,  "
            ErrorMsgWrite.WriteMsg(msgStr, ex.Message, False)
            ' Here the numeric UserID is passed as the third ServerException argument.
            Throw (New ServerException(msgStr, ex, UserID))
        Finally
            If Not dbconn Is Nothing Then
                dbconn.Close()
            End If
        End Try
        Return datRet
    End Function
    ''' <summary>
    ''' Builds a one-row table of application and database identity without touching the database.
    ''' The Catch therefore covers only failures in building the table or reading the version, title
    ''' or setting.
    ''' </summary>
    Public Shared Function Connect() As DataTable
        Dim datRet As DataTable
        Try

            datRet = New DataTable
            datRet.Columns.Add("VersionNoMajor", GetType(String))
            datRet.Columns.Add("VersionNo", GetType(String))
            datRet.Columns.Add("AppName", GetType(String))
            datRet.Columns.Add("dbName", GetType(String))

            Dim datRow As DataRow = datRet.NewRow
            datRow.Item("VersionNoMajor") = My.Application.Info.Version.Major + My.Application.Info.Version.Minor
            datRow.Item("VersionNo") = My.Application.Info.Version.ToString
            datRow.Item("AppName") = My.Application.Info.Title
            datRow.Item("dbName") = My.Settings.currentDB.ToString

            datRet.Rows.Add(datRow)
            ' AcceptChanges marks the added row as Unchanged, so a caller calling GetChanges sees
            ' no pending edits.
            datRet.AcceptChanges()

        Catch ex As Exception
            Dim msgStr = "UserLoginDB , Database Error 99"
            ErrorMsgWrite.WriteMsg(msgStr, ex.Message, False)
            Throw (New ServerException(msgStr, ex, 0))
        End Try
        Return datRet
    End Function

End Class
