' Loads delivery, invoice, balance and ledger-log data for an account or a date range, mostly
' through stored procedures plus two SQL text queries. Each method builds its command on a fresh
' SqlConnection and fills a DataTable or DataSet through SqlDataAdapter. On failure, each method
' writes a numbered label ("Database Error 1" to "8") and the exception message through
' ErrorMsgWrite, then throws a ServerException with the same label. The number is the only part of
' the message that tells which method failed.
Imports System.Data.SqlClient
Imports rem_gen
Public Class pjDB


    Public Shared Function loadDelivery(ByVal AccountID As Integer, ByVal DeliveryNote As String, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim cmd As SqlCommand
        Dim da As New SqlDataAdapter
        Dim dt As DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)

        ' There is no Open call because Fill opens the connection for the read and closes it
        ' afterwards, leaving the Finally Close as a second guard. DeliveryNote is sent as VarChar
        ' 50, so a longer note is cut to 50 characters before the lookup.
        cmd = New SqlCommand("pj_delivery_load", conn)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID
        cmd.Parameters.Add("@DeliveryNote", SqlDbType.VarChar, 50).Value = DeliveryNote
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        dt = New DataTable

        Try
            da.Fill(dt)


        Catch ex As Exception
            Dim progName As String = "pjDB , Database Error 1 "
            ErrorMsgWrite.WriteMsg(progName, ex.Message, False)
            Throw New ServerException(progName, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try

        loadDelivery = dt

    End Function
    Public Shared Function loadDeliveryInvoiceNo(ByVal AccountID As Integer, ByVal InvoiceNo As String, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim cmd As SqlCommand
        Dim da As New SqlDataAdapter
        Dim dt As DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)

        ' This follows the same steps as loadDelivery but calls pl_delivery_InvoiceNo with an
        ' invoice number, and it logs under label 2.
        cmd = New SqlCommand("pl_delivery_InvoiceNo", conn)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID
        cmd.Parameters.Add("@InvoiceNo", SqlDbType.VarChar, 50).Value = InvoiceNo
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        dt = New DataTable

        Try
            da.Fill(dt)


        Catch ex As Exception
            Dim progName As String = "pjDB , Database Error 2 "
            ErrorMsgWrite.WriteMsg(progName, ex.Message, False)
            Throw New ServerException(progName, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try

        loadDeliveryInvoiceNo = dt

    End Function
    Public Shared Function InvoicesLoad(ByVal fromDate As DateTime, ByVal tillDate As DateTime, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim dt As New DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim cmd As New SqlCommand("pj_invoices_load", conn)

        ' Both dates go to pj_invoices_load unchanged, including any time of day, so how the
        ' bounds are compared is decided inside the procedure.
        cmd.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        cmd.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate

        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim progName As String = "pjDB , Database Error 3 "
            ErrorMsgWrite.WriteMsg(progName, ex.Message, False)
            Throw New ServerException(progName, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        InvoicesLoad = dt
    End Function
    Public Shared Function osInvoicesLoad(ByVal AccountID As Integer, ByVal tillDays As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim ds As New DataSet
        Dim conn As New SqlConnection(My.Settings.currentDBStr)

        Try
            Dim da As New SqlDataAdapter
            Dim cmd As New SqlCommand("pj_os_invoices_load", conn)
            cmd.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID

            cmd.Parameters.Add("@tillDays", SqlDbType.Int, 10).Value = tillDays


            cmd.CommandType = CommandType.StoredProcedure
            da.SelectCommand = cmd
            ' Filling a DataSet keeps every result set the procedure returns, each as its own
            ' table in order, instead of only the first.
            da.Fill(ds)

        Catch ex As Exception
            Dim msg As String = "pjDB , Database Error 5 "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        osInvoicesLoad = ds
    End Function
    ''' <summary>
    ''' The leading tables of the returned DataSet hold the result sets of pl_balance_load, and the
    ''' last table holds the account's tax codes. For example, if the procedure returns two result
    ''' sets, the tax list is ds.Tables(2).
    ''' </summary>
    Public Shared Function loadLedgerBalanceSu(ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet

        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim ds As DataSet
        Dim conn As New SqlConnection(My.Settings.currentDBStr)

        da = New SqlDataAdapter
        cmd = New SqlCommand("pl_balance_load", conn)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        ds = New DataSet

        Try
            da.Fill(ds)


        Catch ex As Exception
            Dim progName As String = "pjDB , Database Error 6 "
            ErrorMsgWrite.WriteMsg(progName, ex.Message, False)
            Throw New ServerException(progName, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try

        Dim SQLstr As String
        ' Joins this account's sl_pl_tx rows that have SourceID 2 to their gl_tx tax codes, in
        ' TransactionID order, reading null TaxShipping and Accum as 0. Both is built as code, two
        ' spaces, the rate formatted by STR(rate,8,2) right-aligned in eight characters, then '%',
        ' five spaces and the description. For example, code T1, rate 17.5 and description Std
        ' give 'T1     17.50%     Std'. Under default settings, a null Description makes Both
        ' null.
        SQLstr = "Select tx.TaxCodeID,tx.TaxRate,tx.TaxCode,tx.Description,isnull(tx.TaxShipping,0) as TaxShipping,tx.LastUpdated, tx.TaxCode+'  '+str(tx.TaxRate,8,2)+'%     '+tx.Description as Both,tx.TaxType,isnull(tx.Accum,0) as Accum  from sl_pl_tx sl  join gl_tx tx on sl.CodeID=tx.TaxCodeID  where sl.AccountID=@AccountID and sl.SourceID=2  Order by sl.TransactionID"

        Dim da2 As New SqlDataAdapter
        ' This reuses conn after the first Finally has closed it. Fill reopens and closes it
        ' again, so the two reads run in separate open sessions.
        Dim cmd2 As New SqlCommand(SQLstr, conn)

        cmd2.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        cmd2.CommandType = CommandType.Text


        da2.SelectCommand = cmd2

        Dim dt As New DataTable
        Try
            da2.Fill(dt)
        Catch ex As Exception
            Dim progName As String = "sjDB , Database Error 6.5 "
            ErrorMsgWrite.WriteMsg(progName, ex.Message, False)
            Throw New ServerException(progName, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        ' The tax table is added unnamed, after all the tables the procedure produced.
        ds.Tables.Add(dt)

        loadLedgerBalanceSu = ds

    End Function
    Public Shared Function loadLedgerLogSu(ByVal AccountID As Integer, ByVal from As DateTime, ByVal till As DateTime, ByVal ShowFromLastZeroBalance As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim ds As New DataSet
        Dim conn As New SqlConnection(My.Settings.currentDBStr)

        Dim da As New SqlDataAdapter
        Dim cmd As New SqlCommand("pl_ledgerlog_load", conn)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID
        cmd.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = from
        cmd.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = till
        ' All four values go to pl_ledgerlog_load as given, and every result set it returns
        ' becomes a table of the DataSet.
        cmd.Parameters.Add("@ShowFromLastZeroBalance", SqlDbType.Int, 50).Value = ShowFromLastZeroBalance
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        Try
            da.Fill(ds)
        Catch ex As Exception
            Dim progName As String = "pjDB , Database Error 7 "
            ErrorMsgWrite.WriteMsg(progName, ex.Message, False)
            Throw New ServerException(progName, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        loadLedgerLogSu = ds
    End Function
    Public Shared Function purchaseInvoiceUnique(ByVal InvoiceNo As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim dt As New DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        ' Returns one row for each pj_jr_trn row whose InvoiceNo matches. Zero rows means the
        ' number is not stored, and more than one row means it is stored repeatedly. Whether
        ' letter case matters in the match follows the column's collation.
        Dim cmd As New SqlCommand("Select InvoiceNo from pj_jr_trn where InvoiceNo=@InvoiceNo", conn)

        cmd.Parameters.Add("@InvoiceNo", SqlDbType.VarChar, 50).Value = InvoiceNo

        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim msg As String = "pjDB , Database Error 8 "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        purchaseInvoiceUnique = dt
    End Function


End Class
