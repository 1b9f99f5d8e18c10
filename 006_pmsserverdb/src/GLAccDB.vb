Imports System.Data.SqlClient
Imports rem_gen

''' <summary>
''' Every method here is Shared and opens its own SqlConnection from My.Settings.currentDBStr, so
''' calls share no state but that setting. Any database failure is logged through
''' ErrorMsgWrite.WriteMsg and rethrown as a ServerException that wraps the original exception,
''' which means callers only need to catch one exception type.
''' </summary>
Public Class GLAccDB

    ''' <summary>
    ''' Returns one row per account, sorted by AccountID. The inner join to gl_acc_type drops any
    ''' account whose AccountTypeID has no matching type row. The left join keeps accounts with no
    ''' matching default and shows 'None' for them. The description column is named
    ''' DefaultDescrption, and callers that read it by name must use that spelling.
    ''' </summary>
    Public Shared Function loadAccountIndex(ByVal ShowBal As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable

        ' With ShowBal 1, Balance is a text column taken from the account's gl_acc_trn row with
        ' the highest TransactionID: BalancePrefix, three spaces, then Balance converted to
        ' varchar. For example, prefix P and balance B become 'P   B'. If the account has no
        ' transactions, or the prefix is null (which makes the concatenation null), the column
        ' reads 0.
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim strSQL As String = ""
        If ShowBal = 0 Then
            ' ShowBal 0 lists accounts without balances; ShowBal 1 adds a Balance column. Any
            ' other value leaves the command text empty, so Fill throws and the caller gets a
            ' ServerException.
            strSQL = "Select AccountID,AccountName,g.AccountTypeID,gl_acc_type.TypeDesc as [Type],g.DateCreated," & _
                        "g.DefaultID,isnull(def.Description,'None') as DefaultDescrption " & _
                           "from gl_acc g join gl_acc_type on g.AccountTypeID = gl_acc_type.TypeID " & _
                            "left join gl_acc_defaults def on g.DefaultID=def.DefaultID Order By g.AccountID"
        ElseIf ShowBal = 1 Then
            'Show Balance
            strSQL = "Select AccountID,AccountName,g.AccountTypeID,gl_acc_type.TypeDesc as [Type],g.DateCreated," & _
                         "g.DefaultID,isnull(def.Description,'None') as DefaultDescrption, " & _
                        " isnull((Select BalancePrefix +'   '+  convert(varchar(50),Balance) from gl_acc_trn where TransactionID=" & _
                            "(Select max(TransactionID)  from gl_acc_trn where AccountID=g.AccountID) ),0) as Balance " & _
                            " from gl_acc g  join gl_acc_type on g.AccountTypeID = gl_acc_type.TypeID " & _
                             " left join gl_acc_defaults def on g.DefaultID=def.DefaultID  Order By g.AccountID"

        End If

        Dim da As New SqlDataAdapter
        Dim cmd As New SqlCommand(strSQL, conn)

        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        Dim accTable As New DataTable

        ' Fill opens and closes a closed connection itself; the Close in Finally also covers the
        ' error path.
        Try
            da.Fill(accTable)
        Catch ex As Exception
            Dim errmsg As String = "GlAccDB , Database Error 1"
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, False)

            ' Each method has its own error number, so a logged message shows which call failed.
            Throw New ServerException(errmsg, ex, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try

        Return accTable

    End Function

    ''' <summary>
    ''' Removes an account together with all of its ledger transactions. An AccountID that matches
    ''' nothing deletes zero rows and still commits without error.
    ''' </summary>
    Public Shared Sub deleteAccount(ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String)

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        ' Both deletes run as one batch in one transaction, so if the second statement fails the
        ' account's transactions are restored. Deleting them first means the account row is
        ' never removed while transaction rows still point at it.
        Dim strSQL As String = "Delete gl_acc_trn where AccountID=@AccountID " & _
                                  "Delete gl_acc where AccountID = @AccountID"

        Dim cmd As New SqlCommand(strSQL, conn)
        ' The same parameter value feeds both DELETE statements in the batch, so they always act
        ' on the same account.
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID
        cmd.CommandType = CommandType.Text

        Try
            conn.Open()
            ' The transaction is attached to the command before it runs, because SqlClient refuses
            ' to execute a command on a connection that has a pending local transaction the
            ' command is not enlisted in.
            cmd.Transaction = conn.BeginTransaction()
            cmd.ExecuteNonQuery()
            cmd.Transaction.Commit()
        Catch ex As Exception
            ' Rollback is attempted only while the transaction still has a connection. After the
            ' server has already aborted it, Connection is Nothing, and calling Rollback would
            ' throw and hide the original error.
            If cmd.Transaction IsNot Nothing AndAlso cmd.Transaction.Connection IsNot Nothing Then cmd.Transaction.Rollback()
            Dim errmsg As String = "GlAccDB , Database Error 2"
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, False)

            Throw New ServerException(errmsg, ex, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try


    End Sub

    ''' <summary>
    ''' Overwrites the name, type and default in one statement, so callers must pass the current
    ''' values for any field they don't mean to change. If no row has this AccountID, nothing
    ''' changes and no error is raised.
    ''' </summary>
    Public Shared Sub updateGLAccount(ByVal AccountID As Integer, ByVal AccountName As String, ByVal AccountTypeID As Integer, ByVal GLDefaultsID As Integer, ByVal UserID As Integer, ByVal userS As String)

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim strSQL As String = "Update gl_acc set AccountName=@AccountName, AccountTypeID=@AccountTypeID,DefaultID=@GLDefaultsID where AccountID=@AccountID"

        Dim cmd As New SqlCommand(strSQL, conn)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID
        ' The parameter is sized to 50 characters, so a longer name is cut to its first 50
        ' characters before it is stored.
        cmd.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = AccountName
        cmd.Parameters.Add("@AccountTypeID", SqlDbType.Int, 10).Value = AccountTypeID
        cmd.Parameters.Add("@GLDefaultsID", SqlDbType.Int, 10).Value = GLDefaultsID
        cmd.CommandType = CommandType.Text

        Try
            conn.Open()

            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim errmsg As String = "GlAccDB , Database Error 3"
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, False)

            Throw New ServerException(errmsg, ex, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Points the account at DefaultID 1 no matter which default it held before. As with the update
    ''' above, an unknown AccountID changes no rows and raises no error.
    ''' </summary>
    Public Shared Sub removeCurrentGLDefault(ByVal AccountID As Integer, ByVal GLDefaultID As Integer, ByVal UserID As Integer, ByVal userS As String)

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As New SqlCommand("Update gl_acc set DefaultID =1 where AccountID=@AccountID", conn)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID
        cmd.Parameters.Add("@GLDefaultID", SqlDbType.Int, 10).Value = GLDefaultID
        cmd.CommandType = CommandType.Text

        Try
            conn.Open()

            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim errmsg As String = "GlAccDB , Database Error 4"
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, False)

            Throw New ServerException(errmsg, ex, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Returns a DataSet with one table for each result set the procedure produces. The adapter
    ''' names them Table, Table1 and so on, so callers pick tables by position or by those names.
    ''' </summary>
    Public Shared Function loadAttributes(ByVal UserID As Integer, ByVal userS As String) As DataSet

        Dim dataSet As New DataSet
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        ' With no CommandType set this runs as text. A bare procedure name as the whole batch
        ' still executes the procedure, and each result set becomes its own table.
        Dim da As New SqlDataAdapter("gl_attributes_load", conn)

        Try
            da.Fill(dataSet)
        Catch ex As Exception
            Dim errmsg As String = "GlAccDB , Database Error  5"
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, False)

            Throw New ServerException(errmsg, ex, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try

        Return dataSet

    End Function

    ''' <summary>
    ''' Inserts the account through the gl_acc_insert procedure. What happens when the AccountID
    ''' already exists depends on that procedure.
    ''' </summary>
    Public Shared Sub insertNewAccountNo(ByVal NewAccountID As Integer, ByVal NewAccountName As String, ByVal AccountTypeID As Integer, ByVal UserID As Integer, ByVal userS As String)

        Dim conn As New SqlConnection(My.Settings.currentDBStr)

        Try
            ' The connection is opened explicitly here because ExecuteNonQuery, unlike Fill, does
            ' not open a closed connection itself.
            conn.Open()
            Dim cmd2 As New SqlCommand("gl_acc_insert", conn)
            ' The caller supplies the account number; it is not generated here.
            cmd2.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = NewAccountID
            cmd2.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = NewAccountName
            cmd2.Parameters.Add("@AccountTypeID", SqlDbType.Int, 10).Value = AccountTypeID
            cmd2.CommandType = CommandType.StoredProcedure
            cmd2.ExecuteNonQuery()
        Catch ex As Exception
            Dim errmsg As String = "GlAccDB , Database Error 6"
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, False)

            Throw New ServerException(errmsg, ex, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Returns a DataSet holding a single table named Table, with one row per default, sorted by
    ''' Description rather than by ID.
    ''' </summary>
    Public Shared Function loadGLDefaults(ByVal UserID As Integer, ByVal userS As String) As DataSet

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim strSQL As String = "Select d.DefaultID,d.Description  from gl_acc_defaults d order by d.Description"
        Dim cmd As New SqlCommand(strSQL, conn)
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        Dim glDefaultsDS As New DataSet

        Try
            da.Fill(glDefaultsDS)
        Catch ex As Exception
            Dim errmsg As String = "GlAccDB , Database Error  7"
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, False)

            Throw New ServerException(errmsg, ex, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try

        Return glDefaultsDS

    End Function

    Public Shared Function verifyGLDefault(ByVal glDefaultAccount As String, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        ' The match is on the default's Description text, not its ID. Every account carrying that
        ' default comes back, and an unknown description gives an empty table.
        Dim strSQL As String = "Select gl.AccountID,gl.AccountName from gl_acc gl join gl_acc_defaults d on gl.DefaultID= d.DefaultID and d.Description=@GLDefaultAccount"
        Dim glTable As New DataTable
        Dim da As New SqlDataAdapter
        Dim cmd As New SqlCommand(strSQL, conn)
        ' The description is sent as varchar(50), so a longer string is cut to 50 characters
        ' before the comparison is made.
        cmd.Parameters.Add("@GLDefaultAccount", SqlDbType.VarChar, 50).Value = glDefaultAccount
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd

        Try
            da.Fill(glTable)
        Catch ex As Exception
            Dim errmsg As String = "GlAccDB , Database Error  8"
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, False)

            Throw New ServerException(errmsg, ex, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try

        Return glTable

    End Function

    ''' <summary>
    ''' Returns whatever result sets gl_ledgerLog_load produces, one DataTable each, for a single
    ''' account.
    ''' </summary>
    Public Shared Function loadLedgerLog(ByVal AccountID As Integer, ByVal from As Date, ByVal till As Date, ByVal UserID As Integer, ByVal userS As String) As DataSet

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim cmd As New SqlCommand("gl_ledgerLog_load", conn)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID
        ' The dates go through unchanged; whether the range includes its ends is up to
        ' gl_ledgerLog_load.
        cmd.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = from
        cmd.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = till
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd

        Dim LedgerDS As New DataSet

        Try
            da.Fill(LedgerDS)
        Catch ex As Exception
            Dim errmsg As String = "GlAccDB , Database Error  9"
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, False)

            Throw New ServerException(errmsg, ex, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try

        Return LedgerDS

    End Function

    Public Shared Function loadLedgerBalance(ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable

        ' Worked case: if the account has transactions 5 and 9, the batch reads Balance and
        ' BalancePrefix from transaction 9, stores the balance as decimal(19,4), and returns it in
        ' one row together with the account name.
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        ' This batch always returns exactly one row. A missing account gives AccountName 'n.a.',
        ' and no transactions gives Balance 0.0 and an empty prefix.
        Dim strSQL As String = "Declare @Balance decimal(19,4), @BalancePrefix varchar(50),@AccountName varchar(50) " & _
                                    " set @AccountName=(Select AccountName from gl_acc where AccountID=@AccountID) " & _
                                " Select @Balance= Balance, @BalancePrefix =BalancePrefix  from gl_acc_trn " & _
                                "where TransactionID=(Select max(TransactionID) from gl_acc_trn where AccountID=@AccountID) " & _
                                " Select isnull(@Balance,0.0) as Balance, isnull(@BalancePrefix,'') as BalancePrefix, isnull(@AccountName,'n.a.') as AccountName"

        Dim cmd As New SqlCommand(strSQL, conn)
        ' The same @AccountID is used for both the name lookup and the latest-transaction lookup,
        ' so the name and the balance always belong to the same account.
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd

        Dim ledgeBalTable As New DataTable

        Try
            da.Fill(ledgeBalTable)
        Catch ex As Exception
            Dim errmsg As String = "GlAccDB , Database Error  10"
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, False)

            Throw New ServerException(errmsg, ex, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try

        Return ledgeBalTable

    End Function

    ''' <summary>
    ''' Reserves the next journal number by inserting it into gl_jr, then returns that number. If
    ''' the highest JournalNo is 41, the batch inserts 42 with the current server time and returns
    ''' 42.
    ''' </summary>
    Public Shared Function getJournalReference(ByVal UserID As Integer, ByVal userS As String) As Integer

        Dim Ref As Integer
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        ' References start at 1 when gl_jr is empty and otherwise are max(JournalNo)+1. The row is
        ' inserted before the number is returned, so each call uses up a number even if the caller
        ' never uses it.
        Dim cmd As New SqlCommand("Declare @ID int set @ID=isnull((Select max(JournalNo) from gl_jr with (updlock, holdlock)),0) Insert gl_jr(JournalNo,DateRaised) Values(@ID+1,getdate()) Select @ID+1 as Ref", conn)
        cmd.CommandType = CommandType.Text

        Try
            conn.Open()
            cmd.Transaction = conn.BeginTransaction()
            ' ExecuteScalar returns the first column of the first row of the first result set. The
            ' INSERT produces no result set, so that value comes from the final SELECT.
            Ref = CInt(cmd.ExecuteScalar)
            cmd.Transaction.Commit()
        Catch ex As Exception
            Dim errmsg As String = "GlAccDB , Database Error  11"
            ErrorMsgWrite.WriteMsg(errmsg, ex.Message, False)

            Throw New ServerException(errmsg, ex, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
        ' Ref is only returned after a successful commit, because every failure path rethrows
        ' before reaching this line.
        Return Ref


    End Function

End Class
