' Reads and updates SQL Server data for the server side: shipping references, invoice lines,
' outstanding invoices, ledger logs, account balances from sl_acc or pl_acc, and the tax codes
' linked to an account. Every member is a shared method that opens its own connection from
' My.Settings.currentDBStr, builds one command, and then either fills a DataTable or DataSet or
' runs one non-query. No state is shared between calls, so they can be made in any order. On
' failure, each method logs through ErrorMsgWrite.WriteMsg with a numbered label and then throws a
' ServerException that carries that label and the original exception. The Finally blocks close
' each connection whether the call succeeded or failed.
Imports rem_gen
Public Class sjDB
    '------------------------------------------------------------------LOADS INFO

    'Loads all shipping numbers that have not been invoiced yet
    Public Shared Function loadShippingRefs(ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim da As SqlClient.SqlDataAdapter
        ' The adapter is built from a plain command string, so its command type stays Text. SQL
        ' Server runs a procedure name that opens a batch as if it were called with EXEC, and that
        ' is how gl_shippingref_load runs here with no parameters.
        da = New SqlClient.SqlDataAdapter("gl_shippingref_load", conn)
        Dim dt As New DataTable
        Try
            ' Fill opens the closed connection itself and returns it to closed when done, so no
            ' explicit Open is needed in the loaders.
            da.Fill(dt)
        Catch e As Exception
            Dim errStr As String = "sjDB , Database Error 1 "
            ErrorMsgWrite.WriteMsg(errStr, e.Message, False)
            ' The message is written to the log before the wrapped exception is thrown. The caller
            ' only sees the label and the inner exception.
            Throw New ServerException(errStr, e, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
        Return dt
    End Function
    'Loads invoice details using just the shipping ref that is connected to the order.
    Public Shared Function loadShippingRefDetails(ByVal ShippingrefNo As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        cmd = New SqlClient.SqlCommand("sj_invoicedetails_load", conn)
        ' The reference is sent as a typed VarChar(50) parameter rather than being joined into the
        ' SQL text. A longer value is cut to 50 characters when sent.
        cmd.Parameters.Add("@ShippingRefNo", SqlDbType.VarChar, 50).Value = ShippingrefNo
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        Dim dt As New DataTable
        Try
            da.Fill(dt)
            ' Returning inside Try still runs Finally, so the connection is closed before the
            ' table reaches the caller.
            Return dt
        Catch e As Exception
            Dim errStr As String = "sjDB , Database Error 2 "
            ErrorMsgWrite.WriteMsg(errStr, e.Message, False)
            Throw New ServerException(errStr, e, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
    End Function



    'Loads additional information about the invoice. Uses InvoiceNo and Customer ID
    Public Shared Function InvoiceLinesInvoiceNo(ByVal InvoiceNo As String, ByVal AccountID As Integer, ByVal Ledger As String, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        cmd = New SqlClient.SqlCommand("sl_pl_lines_invoiceno", conn)
        ' The size given here has no effect because Int is a fixed-length type. The same holds for
        ' every Int and DateTime parameter in this class.
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        cmd.Parameters.Add("@InvoiceNo", SqlDbType.VarChar, 50).Value = InvoiceNo
        cmd.Parameters.Add("@Ledger", SqlDbType.VarChar, 50).Value = Ledger
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        Dim ds As New DataSet
        Try
            ' A DataSet is used so that each result set the procedure returns lands in its own
            ' table, named Table, Table1 and so on in order.
            da.Fill(ds)
        Catch e As Exception
            Dim errStr As String = "sjDB , Database Error 3 "
            ErrorMsgWrite.WriteMsg(errStr, e.Message, False)
            Throw New ServerException(errStr, e, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
        Return ds
    End Function
    'Loads invoices for Manage Sales Journal Transactions window.
    Public Shared Function salesjournalInvoicesLoad(ByVal fromDate As Date, ByVal tillDate As Date, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        cmd = New SqlClient.SqlCommand("sj_invoices_load", conn)
        ' Both bounds reach sj_invoices_load unchanged, including any time part. Whether the range
        ' includes its ends is therefore decided by the procedure.
        cmd.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        cmd.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        Try
            da.Fill(dt)
        Catch e As Exception
            Dim errStr As String = "sjDB , Database Error 4 "
            ErrorMsgWrite.WriteMsg(errStr, e.Message, False)
            Throw New ServerException(errStr, e, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
        Return dt
    End Function
    'Loads all invoices post and invoced (s/os/bo).
    '[sj_os_invoices_load]
    Public Shared Function osInvoicesLoad(ByVal AccountID As Integer, ByVal tillDays As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim ds As New DataSet
        Dim oConn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Try
            ' Here the command is set up inside Try, unlike in the other loaders. A failure while
            ' building the command is therefore also logged and wrapped as Error 6.
            Dim cmd As SqlClient.SqlCommand
            Dim da As New SqlClient.SqlDataAdapter
            cmd = New SqlClient.SqlCommand("sj_os_invoices_load", oConn)
            cmd.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID
            cmd.Parameters.Add("@tillDays", SqlDbType.Int, 10).Value = tillDays
            cmd.CommandType = CommandType.StoredProcedure
            da.SelectCommand = cmd
            da.Fill(ds)
        Catch ex As Exception
            Dim errStr As String = "sjDB , Database Error 6 "
            ErrorMsgWrite.WriteMsg(errStr, ex.Message, False)
            Throw New ServerException(errStr, ex, 0)
        Finally
            If oConn IsNot Nothing Then oConn.Close()
        End Try
        Return ds
    End Function

    'Load ledger log + balance
    '[sl_ledgerlog_load]
    Public Shared Function loadLedgerLogCu(ByVal AccountID As Integer, ByVal from As Date, ByVal till As Date, ByVal ShowFromLastZeroBalance As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim con As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        cmd = New SqlClient.SqlCommand("sl_ledgerlog_load", con)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        cmd.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = from
        cmd.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = till
        cmd.Parameters.Add("@ShowFromLastZeroBalance", SqlDbType.Int, 50).Value = ShowFromLastZeroBalance
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd

        Dim ds As New DataSet
        Try
            ' Each result set from sl_ledgerlog_load becomes its own table in the DataSet, in the
            ' order the procedure returns them.
            da.Fill(ds)
        Catch e As Exception
            Dim errStr As String = "sjDB , Database Error 7 "
            ErrorMsgWrite.WriteMsg(errStr, e.Message, False)
            Throw New ServerException(errStr, e, 0)
        Finally
            If con IsNot Nothing Then con.Close()
        End Try
        Return ds
    End Function
    'Loads the balance
    Public Shared Function getBalanceOnly(ByVal AccountID As Integer, ByVal ledger As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim sql As String = ""
        ' Ledger 3 reads sl_acc and includes CreditLimit, while ledger 2 reads pl_acc without it.
        ' For any other value, sql stays empty, Fill raises because the command has no text, and
        ' the caller gets Error 7a.
        If ledger = 3 Then
            ' CASE maps a Prefix of 1 to 'Dr' and every other value to 'Cr'. A NULL Prefix matches
            ' no WHEN, so it also comes out as 'Cr'.
            sql = "Select case(Prefix) when 1  then 'Dr' else 'Cr' end as Prefix,Bal,CreditLimit from sl_acc " &
            "where AccountID=@AccountID"
        ElseIf ledger = 2 Then
            sql = "Select case(Prefix) when 1  then 'Dr' else 'Cr' end as Prefix,Bal from pl_acc " &
            "where AccountID=@AccountID"

        End If
        Dim dt As DataTable
        dt = New DataTable
        Dim conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlClient.SqlDataAdapter
        Dim cmd As SqlClient.SqlCommand
        cmd = New SqlClient.SqlCommand(sql, conn)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID

        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        Try
            da.Fill(dt)
            Return dt

        Catch e As Exception
            Dim errStr As String = "sjDB , Database Error 7a "
            ErrorMsgWrite.WriteMsg(errStr, e.Message, False)
            Throw New ServerException(errStr, e, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
    End Function

    'Loads additional tax
    Public Shared Function loadAdditionalTaxes(ByVal AccountID As Integer, ByVal LedgerID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim sql As String
        ' TaxCode and Description are selected twice: once with NULL replaced by 'n.a', and once
        ' raw. Fill keeps the first pair under the plain names and gives the second pair numbered
        ' names, TaxCode1 and Description1. A NULL Accum is returned as 0.
        sql = "Select tx.TaxCodeID,tx.TaxRate,isnull(tx.TaxCode,'n.a') as TaxCode,isnull(tx.Description,'n.a') as Description,tx.TaxCode,tx.Description,tx.TaxShipping,isnull(tx.Accum,0) as Accum  from sl_pl_tx sl " &
            " join gl_tx tx on sl.CodeID=tx.TaxCodeID " &
            " where sl.AccountID=@AccountID and sl.SourceID=@LedgerID " &
            " Order by sl.TransactionID"
        Dim da As New SqlClient.SqlDataAdapter
        Dim cmd As SqlClient.SqlCommand
        cmd = New SqlClient.SqlCommand(sql, conn)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        cmd.Parameters.Add("@LedgerID", SqlDbType.Int, 50).Value = LedgerID

        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        Dim dt As New DataTable
        Try
            da.Fill(dt)
            Return dt
        Catch e As Exception
            Dim errStr As String = "sjDB , Database Error 8.5 "
            ErrorMsgWrite.WriteMsg(errStr, e.Message, False)
            Throw New ServerException(errStr, e, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
    End Function


    'Loads additional tax and the balance
    Public Shared Function loadAdditionalTaxesBalance(ByVal AccountID As Integer, ByVal LedgerID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim sql As String
        Dim sql2 As String
        sql2 = ""
        ' sql2 is appended as a second statement in the same batch. With LedgerID 3 or 2, Fill
        ' returns two tables: the taxes as Table and the balance as Table1. Any other LedgerID
        ' yields only the tax table.
        If LedgerID = 3 Then
            sql2 = " Select case(Prefix) when 1  then 'Dr' else 'Cr' end as Prefix,Bal,CreditLimit from sl_acc " & _
                   "where AccountID=@AccountID "
        ElseIf LedgerID = 2 Then
            sql2 = " Select case(Prefix) when 1  then 'Dr' else 'Cr' end as Prefix,Bal from pl_acc " & _
                   "where AccountID=@AccountID "

        End If

        ' Tax, ReCalc and Standard are constants: 0.0, 1 and 1 on every row. The returned table
        ' therefore already holds these columns for the caller to update.
        sql = "Select tx.TaxCodeID,tx.TaxRate,isnull(tx.TaxCode,'n.a') as TaxCode,isnull(tx.Description,'n.a') as Description,tx.TaxShipping,isnull(tx.Accum,0) as Accum,0.0 as Tax,1 as ReCalc, 1 as Standard  from sl_pl_tx sl " &
            " join gl_tx tx on sl.CodeID=tx.TaxCodeID " &
            " where sl.AccountID=@AccountID and sl.SourceID=@LedgerID " &
            " Order by sl.TransactionID ; " &
            sql2

        Dim da As New SqlClient.SqlDataAdapter

        Dim cmd As SqlClient.SqlCommand
        cmd = New SqlClient.SqlCommand(sql, conn)

        ' Both statements share these parameters. Only the first statement uses @LedgerID, because
        ' the ledger choice for the second is made in the VB code above.
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        cmd.Parameters.Add("@LedgerID", SqlDbType.Int, 50).Value = LedgerID
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        Dim ds As New DataSet
        Try
            da.Fill(ds)
            Return ds
        Catch e As Exception
            Dim errStr As String = "sjDB , Database Error 8.5 "
            ErrorMsgWrite.WriteMsg(errStr, e.Message, False)
            Throw New ServerException(errStr, e, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try
    End Function

    Public Shared Sub addCodesModify(ByVal SourceID As Integer, ByVal AccountID As Integer, ByVal CodeID As Integer, ByVal ID As Integer, ByVal UserID As Integer, ByVal userS As String)
        Dim sql As String = ""
        ' ID selects the action: 0 inserts a link from the account to the tax code for that
        ' source, and 1 deletes it. Any other value leaves sql empty, ExecuteNonQuery fails, and
        ' the caller gets Error 9.
        If ID = 0 Then
            ' No check for an existing row is made. Inserting the same SourceID, AccountID and
            ' CodeID twice adds a second row unless the table itself prevents it.
            sql = "Insert sl_pl_tx(SourceID,AccountID,CodeID) Values(@SourceID,@AccountID,@CodeID)"
        ElseIf ID = 1 Then 'remove
            ' The delete matches on all three values, so it removes every duplicate row for that
            ' code at once. If nothing matches, it affects zero rows and raises no error.
            sql = "Delete sl_pl_tx where SourceID=@SourceID and AccountID=@AccountID and CodeID=@CodeID"
        End If
        Dim conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlClient.SqlCommand
        cmd = New SqlClient.SqlCommand(sql, conn)
        cmd.Parameters.Add("@SourceID", SqlDbType.Int, 50).Value = SourceID
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        cmd.Parameters.Add("@CodeID", SqlDbType.Int, 50).Value = CodeID
        cmd.CommandType = CommandType.Text
        Try
            ' Unlike Fill, ExecuteNonQuery needs an open connection, so it is opened explicitly.
            ' Finally closes it again.
            conn.Open()
            cmd.ExecuteNonQuery()

        Catch e As Exception
            Dim errStr As String = "sjDB , Database Error 9 "
            ErrorMsgWrite.WriteMsg(errStr, e.Message, False)
            Throw New ServerException(errStr, e, 0)
        Finally
            If conn IsNot Nothing Then conn.Close()
        End Try

    End Sub

End Class
