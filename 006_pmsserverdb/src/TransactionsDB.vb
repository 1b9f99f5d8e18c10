' Writes accounting postings to the database inside one SQL Server transaction that every method
' shares through the pmsConn and tr fields. A caller first calls setTransaction, which opens the
' connection and starts the transaction; the other methods then enlist each command in tr. insert
' sends each DataTable row to a stored procedure or an inline SQL batch chosen by its JournalName.
' It is the only method that commits and closes the connection, so any DataAdapter-based update
' meant to join the same transaction has to run before it. A database error in any method rolls
' back everything done so far in tr, closes the connection and rethrows as a ServerException with
' a numbered message.
Imports rem_gen
Public Class TransactionsDB
    ''' <summary>
    ''' Created in the constructor but opened only by setTransaction; closed by insert on success
    ''' and by each error handler.
    ''' </summary>
    Dim pmsConn As SqlClient.SqlConnection
    ''' <summary>
    ''' Set by setTransaction and passed to every command. SqlClient refuses to run a command on a
    ''' connection with a pending local transaction unless the command is enlisted in it, so no
    ''' command here can omit tr.
    ''' </summary>
    Dim tr As SqlClient.SqlTransaction
    ''' <summary>
    ''' Only builds the connection from the currentDBStr setting; nothing touches the database until
    ''' setTransaction.
    ''' </summary>
    Sub New()
        pmsConn = New SqlClient.SqlConnection(My.Settings.currentDBStr)
    End Sub
    ''' <summary>
    ''' Must run before any other method, because until then pmsConn is closed and tr is Nothing.
    ''' Calling it twice without an intervening close fails, since Open throws on a connection that
    ''' is already open.
    ''' </summary>
    Sub setTransaction()
        pmsConn.Open()
        tr = pmsConn.BeginTransaction

    End Sub


    ''' <summary>
    ''' Posts each row of dt with ExecuteNonQuery, picking the procedure from the row's JournalName;
    ''' rows with any other JournalName are skipped without error. After the last row it commits tr,
    ''' so everything done earlier on this instance, including the DataAdapter updates, becomes
    ''' permanent together. An empty dt commits at once and returns True. A failure on any row also
    ''' undoes every earlier row. plClose is used only by GL rows.
    ''' </summary>
    Function insert(ByVal plClose As String, ByVal UserID As Integer, ByVal userS As String, ByVal dt As DataTable) As Boolean
        Dim cmd As SqlClient.SqlCommand

        For count = 0 To dt.Rows.Count - 1
            ' Each row runs through the first branch whose JournalName matches, so a row posts
            ' through exactly one procedure or none.
            If dt.Rows(count)("JournalName") = "GL" Then

                ' For GL rows the amount, side and references come from the row, while DateRaised
                ' is taken from the clock of the machine running this code.
                cmd = New SqlClient.SqlCommand("gl_post_insert", pmsConn, tr)
                cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = dt.Rows(count)("AccountID")
                cmd.Parameters.Add("@Amount", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Value")
                cmd.Parameters.Add("@DebitCredit", SqlDbType.VarChar, 50).Value = dt.Rows(count)("DebitCredit")
                cmd.Parameters.Add("@JournalNo", SqlDbType.VarChar, 50).Value = dt.Rows(count)("JournalNo")
                cmd.Parameters.Add("@Reference", SqlDbType.VarChar, 50).Value = dt.Rows(count)("Reference")
                ' Now is read again for every row, so rows in one call can get slightly different
                ' DateRaised values.
                cmd.Parameters.Add("@DateRaised", SqlDbType.DateTime, 50).Value = Now
                cmd.Parameters.Add("@plClose", SqlDbType.VarChar, 50).Value = plClose
                cmd.CommandType = CommandType.StoredProcedure
                Try
                    cmd.ExecuteNonQuery()

                Catch ex As Exception
                    Dim msg As String = "TransactionsDB , Database Error 1"
                    ' Every handler follows the same pattern: undo the whole transaction, release
                    ' the connection, then wrap the error. The number in msg is unique to each
                    ' step, so the message alone shows which branch or method failed.
                    tr.Rollback()
                    pmsConn.Close()
                    Throw New ServerException(msg, ex, 0)
                End Try

            ElseIf dt.Rows(count)("JournalName") = "Bank" Then
                ' Bank rows also carry Ledger, Discount, CurrencyID and BankID, which the GL
                ' branch does not send, but they get no date or plClose.
                cmd = New SqlClient.SqlCommand("gl_cashjournal_insert", pmsConn, tr)
                cmd.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = dt.Rows(count)("AccountID")
                cmd.Parameters.Add("@Ledger", SqlDbType.VarChar, 50).Value = dt.Rows(count)("Ledger")
                cmd.Parameters.Add("@JournalNo", SqlDbType.VarChar, 50).Value = dt.Rows(count)("JournalNo")
                cmd.Parameters.Add("@Amount", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Value")
                cmd.Parameters.Add("@Discount", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Discount")
                cmd.Parameters.Add("@DebitCredit", SqlDbType.VarChar, 50).Value = dt.Rows(count)("DebitCredit")
                cmd.Parameters.Add("@CurrencyID", SqlDbType.Int, 10).Value = dt.Rows(count)("CurrencyID")
                cmd.Parameters.Add("@Reference", SqlDbType.VarChar, 50).Value = dt.Rows(count)("Reference")
                cmd.Parameters.Add("@BankID", SqlDbType.Int, 50).Value = dt.Rows(count)("BankID")

                cmd.CommandType = CommandType.StoredProcedure
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    tr.Rollback()
                    pmsConn.Close()
                    Dim msg As String = "TransactionsDB , Database Error 2"
                    Throw New ServerException(msg, ex, 0)
                End Try


            ElseIf (dt.Rows(count)("JournalName") = "SalesInvoices") Then
                ' SalesInvoices rows send the generic Value column as @Net and Tax as @TotalTax.
                ' Remaining is passed through exactly as the caller set it.
                cmd = New SqlClient.SqlCommand("sj_invoices_insert", pmsConn, tr)

                cmd.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = dt.Rows(count)("AccountID")
                cmd.Parameters.Add("@InvoiceNo", SqlDbType.VarChar, 50).Value = dt.Rows(count)("InvoiceNo")
                cmd.Parameters.Add("@JournalNo", SqlDbType.VarChar, 50).Value = dt.Rows(count)("JournalNo")
                cmd.Parameters.Add("@Net", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Value")
                cmd.Parameters.Add("@Shipping", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Shipping")
                cmd.Parameters.Add("@CurrencyID", SqlDbType.Int, 10).Value = dt.Rows(count)("CurrencyID")
                cmd.Parameters.Add("@TotalTax", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Tax")
                cmd.Parameters.Add("@TaxCodeID", SqlDbType.Int, 50).Value = dt.Rows(count)("TaxCodeID")
                cmd.Parameters.Add("@Remaining", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Remaining")

                cmd.CommandType = CommandType.StoredProcedure
                Try
                    cmd.ExecuteNonQuery()

                Catch ex As Exception
                    tr.Rollback()
                    pmsConn.Close()
                    Dim msg As String = "TransactionsDB , Database Error 3"
                    Throw New ServerException(msg, ex, 0)
                End Try

            ElseIf (dt.Rows(count)("JournalName") = "PL") Then
                ' PL and SL rows send the same five values and differ only in the procedure
                ' called, so JournalName alone decides which ledger a row lands in.
                cmd = New SqlClient.SqlCommand("pl_ledgerPost", pmsConn, tr)
                cmd.Parameters.Add("@AccountID", SqlDbType.Int).Value = dt.Rows(count)("AccountID")
                cmd.Parameters.Add("@Reference", SqlDbType.VarChar, 100).Value = dt.Rows(count)("Reference")
                cmd.Parameters.Add("@Amount", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Value")
                cmd.Parameters.Add("@DebitCredit", SqlDbType.VarChar, 50).Value = dt.Rows(count)("DebitCredit")
                cmd.Parameters.Add("@JournalNo", SqlDbType.VarChar, 50).Value = dt.Rows(count)("JournalNo")
                cmd.CommandType = CommandType.StoredProcedure
                Try
                    cmd.ExecuteNonQuery()

                Catch ex As Exception
                    tr.Rollback()
                    pmsConn.Close()
                    Dim msg As String = "TransactionsDB , Database Error 4"
                    Throw New ServerException(msg, ex, 0)
                End Try
            ElseIf (dt.Rows(count)("JournalName") = "SL") Then
                cmd = New SqlClient.SqlCommand("sl_ledgerPost", pmsConn, tr)
                cmd.Parameters.Add("@AccountID", SqlDbType.Int).Value = dt.Rows(count)("AccountID")
                cmd.Parameters.Add("@Reference", SqlDbType.VarChar, 100).Value = dt.Rows(count)("Reference")
                cmd.Parameters.Add("@Amount", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Value")
                cmd.Parameters.Add("@DebitCredit", SqlDbType.VarChar, 50).Value = dt.Rows(count)("DebitCredit")
                cmd.Parameters.Add("@JournalNo", SqlDbType.VarChar, 50).Value = dt.Rows(count)("JournalNo")
                cmd.CommandType = CommandType.StoredProcedure
                Try
                    cmd.ExecuteNonQuery()

                Catch ex As Exception
                    tr.Rollback()
                    pmsConn.Close()
                    Dim msg As String = "TransactionsDB , Database Error 5"
                    Throw New ServerException(msg, ex, 0)
                End Try

            ElseIf (dt.Rows(count)("JournalName") = "PJ") Then

                ' PJ rows resemble SalesInvoices but send Tax as @InputTax, and they send no
                ' Remaining or TaxCodeID.
                cmd = New SqlClient.SqlCommand("pj_invoices_insert", pmsConn, tr)

                cmd.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = dt.Rows(count)("AccountID")
                cmd.Parameters.Add("@InvoiceNo", SqlDbType.VarChar, 50).Value = dt.Rows(count)("InvoiceNo")
                cmd.Parameters.Add("@JournalNo", SqlDbType.VarChar, 50).Value = dt.Rows(count)("JournalNo")
                cmd.Parameters.Add("@Net", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Value")
                cmd.Parameters.Add("@InputTax", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Tax")
                cmd.Parameters.Add("@Shipping", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Shipping")
                cmd.Parameters.Add("@CurrencyID", SqlDbType.Int, 10).Value = dt.Rows(count)("CurrencyID")


                cmd.CommandType = CommandType.StoredProcedure
                Try
                    cmd.ExecuteNonQuery()

                Catch ex As Exception
                    tr.Rollback()
                    pmsConn.Close()
                    Dim msg As String = "TransactionsDB , Database Error 6"
                    Throw New ServerException(msg, ex, 0)
                End Try
            ElseIf (dt.Rows(count)("JournalName") = "PJR") Then
                ' PJR and SJR share rj_jr_insert and differ only in the fixed @DebitCredit flag: 0
                ' here and 1 for SJR. The row's InvoiceNo column is sent as @Reference.
                cmd = New SqlClient.SqlCommand("rj_jr_insert", pmsConn, tr)
                cmd.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = dt.Rows(count)("AccountID")
                cmd.Parameters.Add("@Reference", SqlDbType.VarChar, 50).Value = dt.Rows(count)("InvoiceNo")
                cmd.Parameters.Add("@JournalNo", SqlDbType.VarChar, 50).Value = dt.Rows(count)("JournalNo")
                cmd.Parameters.Add("@Net", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Value")
                cmd.Parameters.Add("@Tax", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Tax")
                cmd.Parameters.Add("@Shipping", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Shipping")
                cmd.Parameters.Add("@Notes", SqlDbType.VarChar, 250).Value = dt.Rows(count)("Notes")
                cmd.Parameters.Add("@DebitCredit", SqlDbType.Int, 10).Value = 0
                cmd.Parameters.Add("@CurrencyID", SqlDbType.Int, 10).Value = dt.Rows(count)("CurrencyID")
                cmd.Parameters.Add("@TaxCodeID", SqlDbType.Int, 10).Value = dt.Rows(count)("TaxCodeID")
                cmd.Parameters.Add("@TaxRate", SqlDbType.Decimal, 50).Value = dt.Rows(count)("TaxRate")
                cmd.CommandType = CommandType.StoredProcedure
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    tr.Rollback()
                    pmsConn.Close()
                    Dim msg As String = "TransactionsDB , Database Error 7"
                    Throw New ServerException(msg, ex, 0)
                End Try
            ElseIf (dt.Rows(count)("JournalName") = "SJR") Then
                ' Same parameter set as the PJR branch; only the @DebitCredit constant below
                ' changes.
                cmd = New SqlClient.SqlCommand("rj_jr_insert", pmsConn, tr)
                cmd.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = dt.Rows(count)("AccountID")
                cmd.Parameters.Add("@Reference", SqlDbType.VarChar, 50).Value = dt.Rows(count)("InvoiceNo")
                cmd.Parameters.Add("@JournalNo", SqlDbType.VarChar, 50).Value = dt.Rows(count)("JournalNo")
                cmd.Parameters.Add("@Net", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Value")
                cmd.Parameters.Add("@Tax", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Tax")
                cmd.Parameters.Add("@Shipping", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Shipping")
                cmd.Parameters.Add("@Notes", SqlDbType.VarChar, 250).Value = dt.Rows(count)("Notes")
                cmd.Parameters.Add("@DebitCredit", SqlDbType.Int, 10).Value = 1
                cmd.Parameters.Add("@CurrencyID", SqlDbType.Int, 10).Value = dt.Rows(count)("CurrencyID")
                cmd.Parameters.Add("@TaxCodeID", SqlDbType.Int, 10).Value = dt.Rows(count)("TaxCodeID")
                cmd.Parameters.Add("@TaxRate", SqlDbType.Decimal, 50).Value = dt.Rows(count)("TaxRate")

                cmd.CommandType = CommandType.StoredProcedure
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As Exception
                    tr.Rollback()
                    pmsConn.Close()
                    Dim msg As String = "TransactionsDB , Database Error 8"
                    Throw New ServerException(msg, ex, 0)
                End Try

            ElseIf (dt.Rows(count)("JournalName") = "SBD") Then 'Sales Bad Debt

                ' Inline batch for a sales bad-debt write-off. It lowers the invoice's Remaining
                ' by Value divided by that transaction row's ConversionRate; for example, Value
                ' 100 with ConversionRate 1.25 lowers Remaining by 80. It then logs the write-off
                ' in gl_bd_lg with Ledger 1 and the account's currency from sl_acc. The new log
                ' key is the current maximum TransactionID plus one, so the first row in an empty
                ' table gets 1.
                Dim str As String = " update sj_jr_trn set Remaining=Remaining-@Value/ConversionRate where TransactionID=@TransactionID " & _
                " Declare @CurrencyID int,@ID int " &
                " Set @CurrencyID=(Select CurrencyID from sl_acc where AccountID=@AccountID) " & _
                " set @ID=isnull((Select max(TransactionID) from gl_bd_lg),0) " & _
                " insert gl_bd_lg(TransactionID,BadDebtValue, Notes, AccountID, Ledger, DateRaised, InvoiceNo,CurrencyID) " & _
                " Values(@ID+1,@Value,@Notes,@AccountID,1,getdate(),@InvoiceNo,@CurrencyID)"

                ' Runs as plain Text inside tr, so the Remaining update and the log insert commit
                ' or roll back together with the rest of the rows.
                cmd = New SqlClient.SqlCommand(str, pmsConn, tr)
                cmd.Parameters.Add("@TransactionID", SqlDbType.Int, 50).Value = dt.Rows(count)("TransactionID")
                cmd.Parameters.Add("@Journal", SqlDbType.VarChar, 50).Value = dt.Rows(count)("JournalName")
                cmd.Parameters.Add("@Notes", SqlDbType.VarChar, 250).Value = dt.Rows(count)("Notes")
                cmd.Parameters.Add("@Value", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Value")
                cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = dt.Rows(count)("AccountID")
                cmd.Parameters.Add("@InvoiceNo", SqlDbType.VarChar, 50).Value = dt.Rows(count)("InvoiceNo")
                cmd.CommandType = CommandType.Text
                Try
                    cmd.ExecuteNonQuery()

                Catch ex As Exception
                    tr.Rollback()
                    pmsConn.Close()
                    Dim msg As String = "TransactionsDB , Database Error 9"
                    Throw New ServerException(msg, ex, 0)
                End Try

            ElseIf (dt.Rows(count)("JournalName") = "PBD") Then 'Purchase Bad Debt

                ' Purchase counterpart of the sales batch: it works on pj_jr_trn, reads the
                ' currency from pl_acc and writes Ledger 0, so gl_bd_lg separates the two sides by
                ' that flag. With Value 50 and ConversionRate 0.5, Remaining falls by 100.
                Dim str As String = " update pj_jr_trn set Remaining=Remaining-@Value/ConversionRate where TransactionID=@TransactionID " & _
                " Declare @CurrencyID int,@ID int " & _
                " set @ID=isnull((Select max(TransactionID) from gl_bd_lg),0) " & _
                " Set @CurrencyID=(Select CurrencyID from pl_acc where AccountID=@AccountID) " & _
                " insert gl_bd_lg(TransactionID,BadDebtValue, Notes, AccountID, Ledger, DateRaised, InvoiceNo,CurrencyID)" & _
                " Values(@ID+1,@Value,@Notes,@AccountID,0,getdate(),@InvoiceNo,@CurrencyID)"

                cmd = New SqlClient.SqlCommand(str, pmsConn, tr)
                cmd.Parameters.Add("@TransactionID", SqlDbType.Int, 50).Value = dt.Rows(count)("TransactionID")
                cmd.Parameters.Add("@Journal", SqlDbType.VarChar, 50).Value = dt.Rows(count)("JournalName")
                cmd.Parameters.Add("@Notes", SqlDbType.VarChar, 250).Value = dt.Rows(count)("Notes")
                cmd.Parameters.Add("@Value", SqlDbType.Decimal, 50).Value = dt.Rows(count)("Value")
                cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = dt.Rows(count)("AccountID")
                cmd.Parameters.Add("@InvoiceNo", SqlDbType.VarChar, 50).Value = dt.Rows(count)("InvoiceNo")
                cmd.CommandType = CommandType.Text
                Try
                    cmd.ExecuteNonQuery()

                Catch ex As Exception
                    tr.Rollback()
                    pmsConn.Close()
                    Dim msg As String = "TransactionsDB , Database Error 10"
                    ' Unlike the earlier branches of insert, this one also passes the message and
                    ' the database error text to WriteMsg before rethrowing.
                    WriteMsg(msg, ex.Message, False)
                    Throw New ServerException(msg, ex, 0)
                End Try

            End If


        Next
        ' Reached only when every row has succeeded. Commit and close end the transaction started
        ' by setTransaction, so this instance takes no further postings until setTransaction runs
        ' again.
        tr.Commit()
        pmsConn.Close()
        Return True

    End Function

    ''' <summary>
    ''' Sends every row of dttransaction to gl_gj_trn_insert through a DataAdapter, with the same
    ''' transactionID and Notes for all rows. It does not commit, so the rows stay pending in tr
    ''' until insert commits them or an error rolls them back.
    ''' </summary>
    Function GeneralJournalPost(ByVal transactionID As Integer, ByVal dttransaction As DataTable, ByVal Notes As String, ByVal UserID As Integer, userS As String) As Boolean
        ' AcceptChanges first drops rows marked Deleted and turns Added or Modified rows into
        ' Unchanged ones, so the loop below can put every remaining row into one state.
        dttransaction.AcceptChanges()
        For count = 0 To dttransaction.Rows.Count - 1
            ' Assigning column 0 to itself marks each row as Modified, so Update runs
            ' UpdateCommand once per row. That is why an insert procedure is attached as the
            ' UpdateCommand. Without this step, Unchanged rows would be skipped and Added rows
            ' would need an InsertCommand.
            dttransaction.Rows(count)(0) = dttransaction.Rows(count)(0)
        Next
        Dim CMD As SqlClient.SqlCommand
        Dim adp As New SqlClient.SqlDataAdapter
        CMD = New SqlClient.SqlCommand("gl_gj_trn_insert", pmsConn, tr)

        ' A parameter given a source column name takes its value from the current row on each
        ' call, while one given a fixed Value is the same for every row.
        CMD.Parameters.Add("@DebitCredit", SqlDbType.VarChar, 50, "DebitCredit")
        CMD.Parameters.Add("@TransactionID", SqlDbType.Int, 50).Value = transactionID
        CMD.Parameters.Add("@AccountID", SqlDbType.Int, 50, "AccountID")
        CMD.Parameters.Add("@Ledger", SqlDbType.VarChar, 50, "Ledger")
        CMD.Parameters.Add("@JournalNo", SqlDbType.VarChar, 50, "JournalNo")
        CMD.Parameters.Add("@Dr", SqlDbType.VarChar, 50, "Dr")
        CMD.Parameters.Add("@Cr", SqlDbType.VarChar, 50, "Cr")
        CMD.Parameters.Add("@Reference", SqlDbType.VarChar, 250, "Reference")
        CMD.Parameters.Add("@Description", SqlDbType.VarChar, 250).Value = Notes

        CMD.CommandType = CommandType.StoredProcedure
        adp.UpdateCommand = CMD
        Try
            ' On success the adapter accepts changes on each row it sent, so the caller's table
            ' comes back with every row Unchanged.
            adp.Update(dttransaction)

        Catch ex As Exception
            tr.Rollback()
            pmsConn.Close()
            Dim msg As String = "TransactionsDB , Database Error 11"
            WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        End Try
        Return True

    End Function


    ''' <summary>
    ''' Calls gl_jr_postupdate once per row with that row's TransactionID and the single JournalName
    ''' given for the whole table. It uses the same Modified-row step as GeneralJournalPost and
    ''' likewise leaves the work pending in tr.
    ''' </summary>
    Function UpdateasPosted(ByVal dttransactions As DataTable, ByVal JournalName As String, ByVal UserID As Integer,
                         ByVal userS As String) As Boolean
        dttransactions.AcceptChanges()
        For count = 0 To dttransactions.Rows.Count - 1
            dttransactions.Rows(count)(0) = dttransactions.Rows(count)(0)
        Next

        Try
            Dim adp As SqlClient.SqlDataAdapter
            Dim cmdTrn As SqlClient.SqlCommand


            adp = New SqlClient.SqlDataAdapter

            cmdTrn = New SqlClient.SqlCommand("gl_jr_postupdate", pmsConn, tr)
            cmdTrn.Parameters.Add("@TransactionID", SqlDbType.Int, 50, "TransactionID")
            cmdTrn.Parameters.Add("@jrn", SqlDbType.VarChar, 50).Value = JournalName

            cmdTrn.CommandType = CommandType.StoredProcedure
            adp.UpdateCommand = cmdTrn


            ' Unlike GeneralJournalPost, the adapter setup here sits inside the Try, so a failure
            ' while building the command also rolls back the transaction.
            adp.Update(dttransactions)
        Catch ex As Exception
            tr.Rollback()
            pmsConn.Close()
            Dim msg As String = "TransactionsDB , Database Error 12"
            WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Sends each row's TotalPaid, Discount and ConversionRate to pl_ledgerAmtPaid_update, one call
    ''' per row, without committing.
    ''' </summary>
    Function UpdateAmtPaid(ByVal dttransactions As DataTable, ByVal UserID As Integer,
                         ByVal userS As String) As Boolean
        dttransactions.AcceptChanges()
        For count = 0 To dttransactions.Rows.Count - 1
            dttransactions.Rows(count)(0) = dttransactions.Rows(count)(0)
        Next

        Try
            Dim adp As SqlClient.SqlDataAdapter
            Dim cmdTrn As SqlClient.SqlCommand


            adp = New SqlClient.SqlDataAdapter

            cmdTrn = New SqlClient.SqlCommand("pl_ledgerAmtPaid_update", pmsConn, tr)
            cmdTrn.Parameters.Add("@TransactionID", SqlDbType.Int, 50, "TransactionID")
            cmdTrn.Parameters.Add("@AccountID", SqlDbType.Int, 50, "AccountID")
            cmdTrn.Parameters.Add("@TotalPaid", SqlDbType.Decimal, 50, "TotalPaid")
            cmdTrn.Parameters.Add("@Discount", SqlDbType.Decimal, 50, "Discount")
            cmdTrn.Parameters.Add("@ConversionRate", SqlDbType.Decimal, 50, "ConversionRate")
            ' @Journal comes from each row's JournalName column, so one table can mix journals
            ' here, unlike UpdateasPosted, which applies one journal to all rows.
            cmdTrn.Parameters.Add("@Journal", SqlDbType.VarChar, 50, "JournalName")

            cmdTrn.CommandType = CommandType.StoredProcedure
            adp.UpdateCommand = cmdTrn


            adp.Update(dttransactions)
        Catch ex As Exception
            tr.Rollback()
            pmsConn.Close()
            Dim msg As String = "TransactionsDB , Database Error 13"
            WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        End Try

        Return True
    End Function

    Function sjLinesUpdate(ByVal dtInvoicePreview As DataTable, ByVal InvoiceNo As String, ByVal UserID As Integer,
                                ByVal userS As String) As Boolean

        Dim cmd As SqlClient.SqlCommand
        Dim adp As SqlClient.SqlDataAdapter
        Try
            dtInvoicePreview.AcceptChanges()
            For count = 0 To dtInvoicePreview.Rows.Count - 1
                dtInvoicePreview.Rows(count)(0) = dtInvoicePreview.Rows(count)(0)
            Next

            adp = New SqlClient.SqlDataAdapter
            cmd = New SqlClient.SqlCommand("sj_invoicelines_update", pmsConn, tr)
            cmd.Parameters.Add("@TransactionID", SqlDbType.Int, 50, "TransactionID")
            cmd.Parameters.Add("@UnitPrice", SqlDbType.Decimal, 50, "UnitPrice")
            cmd.Parameters.Add("@ItemDiscount", SqlDbType.Decimal, 50, "ItemDiscount")

            cmd.Parameters.Add("@ShipmentCharges", SqlDbType.Decimal, 50, "ShipmentCharges")
            cmd.Parameters.Add("@InvoiceNo", SqlDbType.VarChar, 50).Value = InvoiceNo
            cmd.Parameters.Add("@TaxCodeID", SqlDbType.Int, 50).Value = 0

            cmd.CommandType = CommandType.StoredProcedure
            adp.UpdateCommand = cmd
            adp.Update(dtInvoicePreview)

        Catch ex As Exception
            tr.Rollback()
            pmsConn.Close()
            Dim msg As String = "TransactionsDB , Database Error 14"
            WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Updates delivery-note lines per row with their UnitPrice and PurchaseInvoiceNo, using the
    ''' same Modified-row step and leaving the changes uncommitted in tr.
    ''' </summary>
    Function updateReceiving(ByVal dtOrderLines As DataTable, ByVal UserID As Integer, ByVal userS As String) As Boolean
        dtOrderLines.AcceptChanges()
        For count = 0 To dtOrderLines.Rows.Count - 1
            dtOrderLines.Rows(count)(0) = dtOrderLines.Rows(count)(0)
        Next
        Try
            Dim adp As New SqlClient.SqlDataAdapter

            Dim cmd As New SqlClient.SqlCommand("pj_deliverynote_update", pmsConn, tr)
            cmd.Parameters.Add("@TransactionID", SqlDbType.BigInt, 50, "TransactionID")
            cmd.Parameters.Add("@UnitPrice", SqlDbType.VarChar, 50, "UnitPrice")
            cmd.Parameters.Add("@PurchaseInvoiceNo", SqlDbType.VarChar, 50, "PurchaseInvoiceNo")

            cmd.CommandType = CommandType.StoredProcedure
            adp.UpdateCommand = cmd
            adp.Update(dtOrderLines)
        Catch ex As Exception
            tr.Rollback()
            pmsConn.Close()
            Dim msg As String = "TransactionsDB , Database Error 15"
            WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Records tax amounts per row through gl_tx_trn_insert, again using the Modified-row step so
    ''' the insert procedure runs as the UpdateCommand. As a Sub it returns nothing, so success
    ''' shows only as the absence of an exception, and the work waits in tr for insert to commit it.
    ''' </summary>
    Sub taxCodesTrnInsert(ByVal dt As DataTable, ByVal UserID As Integer, ByVal userS As String)
        dt.AcceptChanges()
        For count = 0 To dt.Rows.Count - 1
            dt.Rows(count)(0) = dt.Rows(count)(0)
        Next
        Try
            Dim adp As New SqlClient.SqlDataAdapter
            Dim cmd As SqlClient.SqlCommand
            cmd = New SqlClient.SqlCommand("gl_tx_trn_insert", pmsConn, tr)

            cmd.Parameters.Add("@TaxCodeID", SqlDbType.Int, 50, "TaxCodeID")
            cmd.Parameters.Add("@Tax", SqlDbType.Decimal, 50, "Tax")
            cmd.Parameters.Add("@Reference", SqlDbType.VarChar, 50, "Reference")
            cmd.Parameters.Add("@JournalNo", SqlDbType.VarChar, 50, "JournalNo")
            cmd.Parameters.Add("@InputOutput", SqlDbType.Int, 10, "InputOutput")
            cmd.Parameters.Add("@DebitCredit", SqlDbType.VarChar, 50, "DebitCredit")
            cmd.Parameters.Add("@CurrencyID", SqlDbType.Int, 10, "CurrencyID")
            cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50, "AccountID")
            cmd.CommandType = CommandType.StoredProcedure
            adp.UpdateCommand = cmd
            ' Every value except the procedure name comes from the row's own columns, so rows with
            ' different tax codes, currencies and accounts can go in one call.
            adp.Update(dt)
        Catch ex As Exception
            tr.Rollback()
            pmsConn.Close()
            Dim msg As String = "TransactionsDB , Database Error 16"
            WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        End Try

    End Sub

End Class
