' Provides the server's data access for the gl_ journal tables and stored procedures, each call
' opening its own connection from My.Settings.currentDBStr. The loader methods run a stored
' procedure or SQL text and return a filled DataTable or DataSet. The two template inserts write a
' whole table of lines inside one transaction. Journal numbers live in gl_gj_trn_ids, whose
' Template column is 0, 1 or 2: gjrTransactionNo issues a number with its Template value,
' gjTemplateInsert and blTemplateInsert set it to 1 or 2 and name it, and deleteTemplate sets it
' back to 0. Each method logs a failure through ErrorMsgWrite and rethrows it as a
' ServerException.
Imports System.Data
Imports System.Data.SqlClient
Imports rem_gen

Public Class cjDB
    ''' <summary>
    ''' Runs gl_cjr_load for one bank and date range and returns the first result set as a
    ''' DataTable. Fill opens the closed connection itself and closes it again, so the Finally close
    ''' only guards the connection. On failure the ServerException text also carries the inner
    ''' exception's text, or an empty string when there is none.
    ''' </summary>
    Public Shared Function loadCJR(ByVal BankID As Integer, ByVal fromDate As Date, ByVal tillDate As Date, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim sqlcon As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim sqlcmd As New SqlCommand("gl_cjr_load", sqlcon)
        ' The size argument 50 has no effect on Int and DateTime parameters; only the type and
        ' value matter.
        sqlcmd.Parameters.Add("@BankID", SqlDbType.Int, 50).Value = BankID
        sqlcmd.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        sqlcmd.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate
        sqlcmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = sqlcmd

        Dim dt As New DataTable
        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim innerS As String = Nothing
            If ex.InnerException IsNot Nothing Then
                innerS = ex.InnerException.ToString
            End If
            If innerS Is Nothing Then
                innerS = ""
            End If
            Dim errStr As String = "cjDB , Database Error 1"
            ' Logs first, then throws a ServerException wrapping ex. The number in errStr is
            ' different in each method (1 to 9), so the log shows which call failed.
            ErrorMsgWrite.WriteMsg(errStr, ex.Message, False)
            Throw New ServerException(errStr & "; " & innerS, ex, 0)
        Finally
            If sqlcon IsNot Nothing Then
                sqlcon.Close()
            End If
        End Try

        Return dt
    End Function

    ''' <summary>
    ''' Fills a DataSet from gl_gj_trn_load for the date range, so each result set the procedure
    ''' returns becomes its own table (Table, Table1 and so on), unlike loadCJR, which keeps only
    ''' the first.
    ''' </summary>
    Public Shared Function loadGJR(ByVal from As Date, ByVal till As Date, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim ds As New DataSet
        Dim sqlcon As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim sqlcmd As New SqlCommand("gl_gj_trn_load", sqlcon)
        sqlcmd.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = from
        sqlcmd.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = till
        sqlcmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = sqlcmd

        Try
            da.Fill(ds)
        Catch ex As Exception
            Dim errStr As String = "cjDB , Database Error 2"
            ErrorMsgWrite.WriteMsg(errStr, ex.Message, False)
            Throw New ServerException(errStr, ex, 0)
        Finally
            If sqlcon IsNot Nothing Then
                sqlcon.Close()
            End If
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Reserves the next transaction number by inserting it into gl_gj_trn_ids with the given
    ''' Template value, and returns that number. The three branches build the same batch and differ
    ''' only in the literal stored in Template.
    ''' </summary>
    Public Shared Function gjrTransactionNo(ByVal Template As Integer, ByVal UserID As Integer, ByVal userS As String) As Integer
        Dim sqlcom As String = ""
        If Template = 0 Then
            ' updlock with holdlock keeps the read of max(TransactionNo) locked until the
            ' transaction commits, so two callers cannot both read the same maximum and insert the
            ' same number. isnull turns an empty table into 0, so the first number issued is 1. If
            ' the highest stored number is 41, row 42 is inserted and 42 is returned.
            sqlcom = "Declare @ID int " & _
                     "set @ID=isnull((Select max(TransactionNo) from gl_gj_trn_ids with (updlock, holdlock)),0) " & _
                     "Insert gl_gj_trn_ids(TransactionNo,DateRaised,Template) " & _
                     "Values(@ID+1,getdate(),0) " & _
                     "Select @ID+1 AS TransactionNo"
        ElseIf Template = 1 Then
            sqlcom = "Declare @ID int " & _
                     "set @ID=isnull((Select max(TransactionNo) from gl_gj_trn_ids with (updlock, holdlock)),0) " & _
                     "Insert gl_gj_trn_ids(TransactionNo,DateRaised,Template) " & _
                     "Values(@ID+1,getdate(),1) " & _
                     "Select @ID+1 AS TransactionNo"
        ElseIf Template = 2 Then
            sqlcom = "Declare @ID int " & _
                     "set @ID=isnull((Select max(TransactionNo) from gl_gj_trn_ids with (updlock, holdlock)),0) " & _
                     "Insert gl_gj_trn_ids(TransactionNo,DateRaised,Template) " & _
                     "Values(@ID+1,getdate(),2) " & _
                     "Select @ID+1 AS TransactionNo"
        End If

        Dim sqlcon As New SqlConnection(My.Settings.currentDBStr)
        Dim sqlcmd As New SqlCommand(sqlcom, sqlcon)
        sqlcmd.CommandType = CommandType.Text

        Dim transNo As Integer
        Try
            sqlcon.Open()
            ' The explicit transaction holds the locks from the select through the insert until
            ' Commit. If ExecuteScalar throws, Commit is skipped, and closing the connection in
            ' Finally rolls back the uncommitted insert.
            Dim sqltran As SqlTransaction = sqlcon.BeginTransaction
            sqlcmd.Transaction = sqltran
            ' ExecuteScalar returns the first column of the first row, which is the value of the
            ' final Select @ID+1.
            transNo = CInt(sqlcmd.ExecuteScalar)
            sqltran.Commit()
        Catch ex As Exception
            Dim errStr As String = "cjDB , Database Error 3"
            ErrorMsgWrite.WriteMsg(errStr, ex.Message, False)
            Throw New ServerException(errStr, ex, 0)
        Finally
            If sqlcon IsNot Nothing Then
                sqlcon.Close()
            End If
        End Try

        Return transNo
    End Function

    ''' <summary>
    ''' Like loadGJR, returns each result set of gl_cjr_recon_load for one account and date range as
    ''' a table of the DataSet.
    ''' </summary>
    Public Shared Function loadCJRrecon(ByVal AccountID As Integer, ByVal from As Date, ByVal till As Date, ByVal UserID As Integer, ByVal userS As String) As DataSet

        Dim sqlcon As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim sqlcmd As New SqlCommand("gl_cjr_recon_load", sqlcon)

        sqlcmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        sqlcmd.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = from
        sqlcmd.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = till
        sqlcmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = sqlcmd

        Dim ds As New DataSet
        Try
            da.Fill(ds)
        Catch ex As Exception
            Dim errStr As String = "cjDB , Database Error 4"
            ErrorMsgWrite.WriteMsg(errStr, ex.Message, False)
            Throw New ServerException(errStr, ex, 0)
        Finally
            If sqlcon IsNot Nothing Then
                sqlcon.Close()
            End If
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Saves each row of dttransaction as a template line through gl_gj_temp_insert under
    ''' transactionID, then names that number's gl_gj_trn_ids row and sets its Template to 1. Both
    ''' steps share one transaction, so if either fails, the lines and the rename are undone
    ''' together. The connection is opened and the transaction begun before the Try, so an exception
    ''' there reaches the caller without ErrorMsgWrite logging.
    ''' </summary>
    Public Shared Sub gjTemplateInsert(ByVal dttransaction As DataTable, ByVal tempName As String, ByVal transactionID As Integer, ByVal UserID As Integer, ByVal userS As String)

        Dim sqlcon As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter

        sqlcon.Open()
        Dim sqltran As SqlTransaction
        sqltran = sqlcon.BeginTransaction

        ' AcceptChanges marks every row Unchanged, and assigning column 0 to itself in the loop
        ' then marks each row Modified. That makes da.Update send every row exactly once to the
        ' UpdateCommand, which here performs the insert. Added or Deleted rows would need an
        ' InsertCommand or DeleteCommand, and neither is set.
        dttransaction.AcceptChanges()
        For x As Integer = 0 To dttransaction.Rows.Count - 1
            dttransaction.Rows(x).Item(0) = dttransaction.Rows(x).Item(0) 'DebCre
            ' An empty Dr or Cr becomes "0", so a line filled in on one side only sends "0" rather
            ' than an empty string for the other side.
            If dttransaction.Rows(x).Item("Dr") = "" Then
                dttransaction.Rows(x).Item("Dr") = "0"
            End If
            If dttransaction.Rows(x).Item("Cr") = "" Then
                dttransaction.Rows(x).Item("Cr") = "0"
            End If
        Next

        ' Parameters given a source column name take their value from that column of each row as
        ' Update walks the table. @TransactionID has one fixed value, so every line is filed under
        ' the same transactionID.
        Dim sqlcmd As New SqlCommand("gl_gj_temp_insert", sqlcon, sqltran)
        sqlcmd.Parameters.Add("@DebitCredit", SqlDbType.VarChar, 50, "DebitCredit")
        sqlcmd.Parameters.Add("@TransactionID", SqlDbType.Int, 50).Value = transactionID
        sqlcmd.Parameters.Add("@AccountID", SqlDbType.Int, 50, "AccountID")
        sqlcmd.Parameters.Add("@Ledger", SqlDbType.VarChar, 50, "Ledger")
        sqlcmd.Parameters.Add("@Dr", SqlDbType.VarChar, 50, "Dr")
        sqlcmd.Parameters.Add("@Cr", SqlDbType.VarChar, 50, "Cr")
        sqlcmd.Parameters.Add("@Reference", SqlDbType.VarChar, 250, "Reference")
        sqlcmd.Parameters.Add("@ConversionRate", SqlDbType.Decimal, 50, "ConversionRate")
        sqlcmd.CommandType = CommandType.StoredProcedure
        da.UpdateCommand = sqlcmd

        Try
            ' Runs gl_gj_temp_insert once per Modified row, inside sqltran because the command was
            ' created with it.
            da.Update(dttransaction)

            'update template name
            Dim sqlcmd2 As New SqlCommand("Update gl_gj_trn_ids set TemplateName=@TempName,Template=1 where TransactionNo=@TransactionID", sqlcon, sqltran)
            sqlcmd2.Parameters.Add("@TransactionID", SqlDbType.Int, 50).Value = transactionID
            sqlcmd2.Parameters.Add("@TempName", SqlDbType.VarChar, 50).Value = tempName
            sqlcmd2.CommandType = CommandType.Text
            ' Sets the name and Template=1 on the number's row in the same transaction. Template 1
            ' is the value that loadGJTemplateIndex(1) lists and loadTemplate(1) loads through the
            ' gl_gj procedure.
            sqlcmd2.ExecuteNonQuery()

            sqltran.Commit()
        Catch ex As Exception
            ' Rollback undoes both the inserted lines and the rename before the error is logged
            ' and rethrown.
            sqltran.Rollback()
            Dim errStr As String = "cjDB , Database Error 5"
            ErrorMsgWrite.WriteMsg(errStr, ex.Message, False)
            Throw New ServerException(errStr, ex, 0)
        Finally
            sqlcon.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Lists saved templates of one kind (1 or 2, the Template value written by gjTemplateInsert or
    ''' blTemplateInsert), newest number first, with TemplateName returned under the column name
    ''' Template.
    ''' </summary>
    Public Shared Function loadGJTemplateIndex(ByVal TemplateType As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim sqlcom As String = ""

        If TemplateType = 1 Then
            sqlcom = "Select TransactionNo,TemplateName as Template from gl_gj_trn_ids where Template=1 order by TransactionNo DESC"
        ElseIf TemplateType = 2 Then
            sqlcom = "Select TransactionNo,TemplateName as Template from gl_gj_trn_ids where Template=2 order by TransactionNo DESC"
        End If
        Dim sqlcon As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim sqlcmd As New SqlCommand(sqlcom, sqlcon)
        sqlcmd.CommandType = CommandType.Text
        da.SelectCommand = sqlcmd

        Dim dt As New DataTable
        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim errStr As String = "cjDB , Database Error 6"
            ErrorMsgWrite.WriteMsg(errStr, ex.Message, False)
            Throw New ServerException(errStr, ex, 0)
        Finally
            If sqlcon IsNot Nothing Then
                sqlcon.Close()
            End If
        End Try

        Return dt
    End Function

    ''' <summary>
    ''' Loads the lines of one saved template. Type 1 reads through gl_gj_temp_load and type 2
    ''' through gl_bl_temp_load, matching the procedures the two insert methods write through.
    ''' </summary>
    Public Shared Function loadTemplate(ByVal TemplateTypeID As Integer, ByVal TransactionID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim sqlcon As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim sqlCom As String = ""
        If TemplateTypeID = 1 Then
            sqlCom = "gl_gj_temp_load"
        ElseIf TemplateTypeID = 2 Then
            sqlCom = "gl_bl_temp_load"
        End If
        Dim sqlcmd As New SqlCommand(sqlCom, sqlcon)
        sqlcmd.Parameters.Add("@TransactionID", SqlDbType.Int, 50).Value = TransactionID
        sqlcmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = sqlcmd

        Dim dt As New DataTable
        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim errStr As String = "cjDB , Database Error 7"
            ErrorMsgWrite.WriteMsg(errStr, ex.Message, False)
            Throw New ServerException(errStr, ex, 0)
        Finally
            If sqlcon IsNot Nothing Then
                sqlcon.Close()
            End If
        End Try

        Return dt
    End Function

    Public Shared Sub deleteTemplate(ByVal TemplateType As Integer, ByVal TransactionID As Integer, ByVal UserID As Integer, ByVal userS As String)

        ' Deletes the number's lines from gl_gj_template and sets its Template back to 0, so it
        ' drops out of both loadGJTemplateIndex lists while the number itself stays in
        ' gl_gj_trn_ids. The two statements run as one batch through Fill, and no rows come back
        ' into dt.
        Dim sqlcom As String = "Delete gl_gj_template where TransactionID =@TransactionID " & _
        "update gl_gj_trn_ids set Template=0 where TransactionNo=@TransactionID "

        Dim sqlcon As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim sqlcmd As New SqlCommand(sqlcom, sqlcon)
        sqlcmd.Parameters.Add("@TransactionID", SqlDbType.Int, 50).Value = TransactionID
        sqlcmd.CommandType = CommandType.Text
        da.SelectCommand = sqlcmd

        Dim dt As New DataTable
        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim errStr As String = "cjDB , Database Error 8"
            ErrorMsgWrite.WriteMsg(errStr, ex.Message, False)
            Throw New ServerException(errStr, ex, 0)
        Finally
            If sqlcon IsNot Nothing Then
                sqlcon.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Follows the same flow as gjTemplateInsert, but rows go through gl_bl_temp_insert with value,
    ''' tax code and method columns. Blank Dr and Cr are not rewritten here, and the number's row is
    ''' marked Template 2.
    ''' </summary>
    Public Shared Sub blTemplateInsert(ByVal dttransaction As DataTable, ByVal tempName As String, ByVal TransactionID As Integer, ByVal UserID As Integer, ByVal userS As String)

        Dim sqlcon As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter

        sqlcon.Open()
        Dim sqltran As SqlTransaction
        sqltran = sqlcon.BeginTransaction

        ' As in gjTemplateInsert, AcceptChanges followed by the self-assignment marks every row
        ' Modified, so Update sends each one to the UpdateCommand.
        dttransaction.AcceptChanges()

        For x As Integer = 0 To dttransaction.Rows.Count - 1
            dttransaction.Rows(x).Item(0) = dttransaction.Rows(x).Item(0) 'DebCre
        Next

        Dim sqlcmd As New SqlCommand("gl_bl_temp_insert", sqlcon, sqltran)
        sqlcmd.Parameters.Add("@TransactionID", SqlDbType.Int, 50).Value = TransactionID
        sqlcmd.Parameters.Add("@AccountID", SqlDbType.Int, 50, "AccountID")
        sqlcmd.Parameters.Add("@Value", SqlDbType.Decimal, 50, "Value")
        sqlcmd.Parameters.Add("@TaxCodeID", SqlDbType.Int, 50, "TaxCodeID")
        sqlcmd.Parameters.Add("@Reference", SqlDbType.VarChar, 50, "Reference")
        sqlcmd.Parameters.Add("@Method", SqlDbType.VarChar, 50, "Method")
        sqlcmd.CommandType = CommandType.StoredProcedure
        da.UpdateCommand = sqlcmd

        Try
            da.Update(dttransaction)

            'update template name
            Dim sqlcmd2 As New SqlCommand("Update gl_gj_trn_ids set TemplateName=@TempName,Template=2 where TransactionNo=@TransactionID", sqlcon, sqltran)
            sqlcmd2.Parameters.Add("@TransactionID", SqlDbType.Int, 50).Value = TransactionID
            sqlcmd2.Parameters.Add("@TempName", SqlDbType.VarChar, 50).Value = tempName
            sqlcmd2.CommandType = CommandType.Text
            sqlcmd2.ExecuteNonQuery()

            sqltran.Commit()
        Catch ex As Exception
            ' Rolls back the inserted lines and the rename together.
            sqltran.Rollback()
            Dim errStr As String = "cjDB , Database Error 9"
            ErrorMsgWrite.WriteMsg(errStr, ex.Message, False)
            Throw New ServerException(errStr, ex, 0)
        Finally
            sqlcon.Close()
        End Try
    End Sub

End Class
