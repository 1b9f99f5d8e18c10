' Reads and writes customer accounts and their contract lines in SQL Server. Every method is
' shared and builds its own connection from the configured connection string. Reads fill a DataSet
' or DataTable through SqlDataAdapter, and writes run stored procedures or short parameterised
' SQL. recordFind and loadIndexSeamless add computed Row and Count columns, so a caller can show
' where a page of accounts sits in the whole table. insertRecord and importAccounts share the
' cu_record_insert procedure. Each failure is logged under its own numbered message and rethrown
' as a ServerException that wraps the original exception.
Imports System.Data.SqlClient
Imports rem_gen

''' <summary>
''' The class holds no fields, so no state carries over between calls. Each connection lives only
''' for one call and is closed in that call's Finally block.
''' </summary>
Public Class cuAdminDB

    ''' <summary>
    ''' Returns every result set of cu_attributes_load as one DataSet, one table per set. The
    ''' command text is the bare procedure name with the default Text command type, and SQL Server
    ''' runs a procedure named as the first statement of a batch. Fill opens the closed connection
    ''' itself and closes it again, so no Open call is needed.
    ''' </summary>
    Public Shared Function attributes(ByVal UserID As Integer, ByVal userS As String) As DataSet


        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As SqlClient.SqlDataAdapter
        Dim ds As DataSet

        da = New SqlDataAdapter("cu_attributes_load", conn)
        ds = New DataSet

        Try
            da.Fill(ds)
            Return ds
        Catch excep As Exception
            Dim excepStr As String = "cuAdminDB - Database Error 1"
            ErrorMsgWrite.WriteMsg(excepStr, excep.Message, False)
            Throw New ServerException(excepStr, excep, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()

        End Try


    End Function


    ''' <summary>
    ''' Overwrites the editable fields of one account through cu_details_update. CreditLimit and
    ''' Discount are sent as text of up to 50 characters, so any numeric conversion, and any failure
    ''' of it, happens inside the procedure. The affected-row count is discarded, so an AccountID
    ''' that matches nothing raises no error.
    ''' </summary>
    Public Shared Sub Update(ByVal AccountID As Integer, ByVal AccountName As String, ByVal CustomerTypeID As Integer, ByVal CustomerStatusID As Integer, ByVal RegionID As Integer, ByVal CreditLimit As String, ByVal ShipMethodID As Integer, ByVal CustVatNo As String, ByVal TaxCodeID As Integer, ByVal Discount As String, ByVal UserID As Integer, ByVal userS As String)


        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlCommand = New SqlCommand("cu_details_update", conn)

        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID
        cmd.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = AccountName
        cmd.Parameters.Add("@CustomerTypeID", SqlDbType.Int, 10).Value = CustomerTypeID
        cmd.Parameters.Add("@CustomerStatusID", SqlDbType.Int, 10).Value = CustomerStatusID
        cmd.Parameters.Add("@RegionID", SqlDbType.Int, 10).Value = RegionID
        cmd.Parameters.Add("@CreditLimit", SqlDbType.VarChar, 50).Value = CreditLimit
        cmd.Parameters.Add("@ShipMethodID", SqlDbType.Int, 10).Value = ShipMethodID
        cmd.Parameters.Add("@CustVatNo", SqlDbType.VarChar, 50).Value = CustVatNo
        cmd.Parameters.Add("@TaxCodeID", SqlDbType.Int, 10).Value = TaxCodeID
        cmd.Parameters.Add("@Discount", SqlDbType.VarChar, 50).Value = Discount
        cmd.CommandType = CommandType.StoredProcedure

        Try
            ' ExecuteNonQuery needs an open connection, unlike adapter Fill. Opening inside the
            ' Try means a connection failure is also logged as error 2.
            conn.Open()
            cmd.ExecuteNonQuery()
        Catch excep As Exception

            Dim excepStr As String = "cuAdminDB - Database Error 2"
            ErrorMsgWrite.WriteMsg(excepStr, excep.Message, False)
            Throw New ServerException(excepStr, excep, 0)

        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the contract lines of one account from sl_pl_contr_load. Ledger is passed through as
    ''' text, in the same SL or PL codes that deleteContract tests. The adapter opens and closes the
    ''' connection around Fill.
    ''' </summary>
    Public Shared Function Contracts(ByVal AccountID As Integer, ByVal Ledger As String, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim comm As SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim dt As New Data.DataTable


        comm = New SqlCommand("sl_pl_contr_load", conn)
        comm.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID
        comm.Parameters.Add("@Ledger", SqlDbType.VarChar, 50).Value = Ledger

        comm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = comm
        Try
            da.Fill(dt)
            Return dt
        Catch excep As Exception
            Dim excepStr As String = "cuAdminDB - Database Error 3"
            ErrorMsgWrite.WriteMsg(excepStr, excep.Message, False)
            Throw New ServerException(excepStr, excep, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try

    End Function


    ''' <summary>
    ''' Runs cu_newcontr_test for one contract number and returns whatever rows it yields. The
    ''' caller decides what an empty or non-empty table means.
    ''' </summary>
    Public Shared Function contractTest(ByVal ContractNo As String, ByVal UserID As Integer, ByVal userS As String) As Data.DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim comm As SqlCommand
        Dim dt As New Data.DataTable
        Dim da As New SqlClient.SqlDataAdapter

        comm = New SqlCommand("cu_newcontr_test", conn)
        comm.Parameters.Add("@ContractNo", SqlDbType.VarChar, 50).Value = ContractNo
        comm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = comm
        Try
            da.Fill(dt)
            Return dt
        Catch excep As Exception
            Dim excepStr As String = "cuAdminDB - Database Error 4"
            ErrorMsgWrite.WriteMsg(excepStr, excep.Message, False)
            Throw New ServerException(excepStr, excep, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Inserts each row of dt as a contract line of one account through sl_pl_contr_insert. It
    ''' returns the scalar from the last row's call, or 0 when dt has no rows, because the loop
    ''' never runs. dt must carry the columns ContractNo, ItemNumber, MinQty, EffectiveFrom,
    ''' EffectiveTill, UnitPrice, Notes, StatusID, LeadTime and DefaultContract.
    ''' </summary>
    Public Shared Function insertContract(ByVal dt As Data.DataTable, ByVal Ledger As String, ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As Integer

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        ' The connection opens before the Try, so a failure to connect reaches the caller as the
        ' raw exception, neither logged nor wrapped.
        conn.Open()

        Try

            Dim i As Integer

            ' No transaction spans the loop. If row 3 of 5 fails, rows 1 and 2 stay inserted while
            ' the error is logged and rethrown.
            For i = 0 To dt.Rows.Count - 1

                ' Each row gets a new command, so each call carries exactly one set of parameters
                ' on the shared open connection.
                Dim comm As New SqlCommand("sl_pl_contr_insert", conn)


                comm.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID

                comm.Parameters.Add("@ContractNo", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("ContractNo")
                comm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("ItemNumber")
                comm.Parameters.Add("@MinQty", SqlDbType.Int, 10).Value = dt.Rows(i).Item("MinQty")
                comm.Parameters.Add("@EffectiveFrom", SqlDbType.DateTime, 50).Value = dt.Rows(i).Item("EffectiveFrom")
                comm.Parameters.Add("@EffectiveTill", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("EffectiveTill")
                comm.Parameters.Add("@UnitPrice", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("UnitPrice")
                comm.Parameters.Add("@Notes", SqlDbType.VarChar, 250).Value = dt.Rows(i).Item("Notes")
                comm.Parameters.Add("@StatusID", SqlDbType.Int, 10).Value = dt.Rows(i).Item("StatusID")
                comm.Parameters.Add("@LeadTime", SqlDbType.Int, 10).Value = dt.Rows(i).Item("LeadTime")
                comm.Parameters.Add("@DefaultContract", SqlDbType.Int, 10).Value = dt.Rows(i).Item("DefaultContract")
                comm.Parameters.Add("@Ledger", SqlDbType.VarChar, 50).Value = Ledger

                comm.CommandType = CommandType.StoredProcedure
                ' Assigning to the function name sets the return value, so each pass replaces the
                ' previous row's result.
                insertContract = CInt(comm.ExecuteScalar())
            Next
        Catch excep As Exception
            Dim excepStr As String = "cuAdminDB - Database Error 5"
            ErrorMsgWrite.WriteMsg(excepStr, excep.Message, False)
            Throw New ServerException(excepStr, excep, 0)

        Finally

            If Not conn Is Nothing Then conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Updates one contract line, found by TransactionID, through sl_pl_contr_update. Only
    ''' EffectiveFrom is turned into a date here. EffectiveTill and UnitPrice stay text for the
    ''' procedure to interpret.
    ''' </summary>
    Public Shared Sub updateContract(ByVal TransactionID As Integer, ByVal ContractNo As String, ByVal MinQty As Integer, ByVal EffectiveFrom As String, ByVal EffectiveTill As String, ByVal UnitPrice As String, ByVal Notes As String, ByVal StatusID As Integer, ByVal LeadTime As Integer, ByVal DefaultContract As Integer, ByVal Ledger As String, ByVal UserID As Integer, ByVal userS As String)
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim comm As SqlCommand



        comm = New SqlCommand("sl_pl_contr_update", conn)


        comm.Parameters.Add("@TransactionID", SqlDbType.Int, 50).Value = TransactionID
        comm.Parameters.Add("@ContractNo", SqlDbType.VarChar, 50).Value = ContractNo
        comm.Parameters.Add("@MinQty", SqlDbType.Int, 10).Value = MinQty
        ' DateTime.Parse follows the current culture and runs before the Try. Text it cannot parse
        ' throws FormatException straight to the caller, without being logged as error 6.
        comm.Parameters.Add("@EffectiveFrom", SqlDbType.DateTime, 50).Value = DateTime.Parse(EffectiveFrom)
        comm.Parameters.Add("@UnitPrice", SqlDbType.VarChar, 50).Value = UnitPrice
        comm.Parameters.Add("@EffectiveTill", SqlDbType.VarChar, 50).Value = EffectiveTill
        comm.Parameters.Add("@Notes", SqlDbType.VarChar, 250).Value = Notes
        comm.Parameters.Add("@StatusID", SqlDbType.Int, 10).Value = StatusID
        comm.Parameters.Add("@LeadTime", SqlDbType.Int, 10).Value = LeadTime
        comm.Parameters.Add("@DefaultContract", SqlDbType.Int, 10).Value = DefaultContract
        comm.Parameters.Add("@Ledger", SqlDbType.VarChar, 50).Value = Ledger

        comm.CommandType = CommandType.StoredProcedure
        Try
            conn.Open()
            comm.ExecuteNonQuery()
        Catch excep As Exception
            Dim excepStr As String = "cuAdminDB - Database Error 6"
            ErrorMsgWrite.WriteMsg(excepStr, excep.Message, False)
            Throw New ServerException(excepStr, excep, 0)

        Finally
            If Not conn Is Nothing Then conn.Close()

        End Try


    End Sub

    ''' <summary>
    ''' Deletes contract lines with plain SQL. Ledger picks the table: SL for cu_con and PL for
    ''' su_con. AccountID picks the scope: 0 deletes the single line with TransactionID, and any
    ''' positive value deletes all lines of that account. For example, AccountID 0, Ledger PL and
    ''' TransactionID 17 delete one su_con row.
    ''' </summary>
    Public Shared Sub deleteContract(ByVal AccountID As Integer, ByVal TransactionID As String, ByVal Ledger As String, ByVal UserID As Integer, ByVal userS As String)
        Dim conn As SqlConnection
        Dim comm As SqlCommand
        Dim sql As String = ""

        If AccountID = 0 Then
            If Ledger = "SL" Then
                sql = "Delete cu_con where TransactionID=@TransactionID"
            ElseIf Ledger = "PL" Then
                sql = "Delete su_con where TransactionID=@TransactionID"
            End If
        ElseIf AccountID > 0 Then
            If Ledger = "SL" Then
                sql = "Delete cu_con where AccountID=@AccountID"
            ElseIf Ledger = "PL" Then
                sql = "Delete su_con where AccountID=@AccountID"
            End If
        End If

        conn = New SqlConnection(My.Settings.currentDBStr)
        comm = New SqlCommand(sql, conn)
        ' Both parameters are always added, though each statement refers to only one.
        ' TransactionID is text and is converted to int when the command executes, so it must be
        ' numeric even for a delete by account.
        comm.Parameters.Add("@TransactionID", SqlDbType.Int, 50).Value = TransactionID
        comm.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        comm.CommandType = CommandType.Text
        Try
            conn.Open()
            comm.ExecuteNonQuery()
        Catch excep As Exception
            Dim excepStr As String = "cuAdminDB - Database Error 7"
            ErrorMsgWrite.WriteMsg(excepStr, excep.Message, False)
            Throw New ServerException(excepStr, excep, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Creates one account through cu_record_insert and returns the procedure's scalar result.
    ''' importAccounts uses that same result as the new account's ID. The call runs in a transaction
    ''' that is rolled back on any failure before the error is logged and rethrown.
    ''' </summary>
    Public Shared Function insertRecord(ByVal Name As String, ByVal CustomerTypeID As Integer, ByVal CurrencyID As Integer, ByVal CustomerStatusID As Integer, ByVal RegionID As Integer, ByVal ShipMethodID As Integer, ByVal TaxCodeID As Integer, ByVal creditlimit As Decimal, ByVal UserID As Integer, ByVal userS As String) As Integer

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        conn.Open()

        Dim currCust As Integer

        ' Open and BeginTransaction both run before the Try, so a failure there skips the log and
        ' the rollback.
        Dim trans As SqlTransaction = conn.BeginTransaction()

        Try

            Dim cust As Integer = CInt(My.Settings.customerStartFrom)
            Dim comm As New SqlCommand("cu_record_insert", conn, trans)

            comm.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = Name
            comm.Parameters.Add("@CustomerTypeID", SqlDbType.Int, 10).Value = CustomerTypeID
            comm.Parameters.Add("@CurrencyID", SqlDbType.Int, 10).Value = CurrencyID
            comm.Parameters.Add("@CustomerStatusID", SqlDbType.Int, 10).Value = CustomerStatusID
            comm.Parameters.Add("@RegionID", SqlDbType.Int, 10).Value = RegionID
            comm.Parameters.Add("@ShipMethodID", SqlDbType.Int, 10).Value = ShipMethodID
            comm.Parameters.Add("@TaxCodeID", SqlDbType.Int, 10).Value = TaxCodeID
            comm.Parameters.Add("@CreditLimit", SqlDbType.Decimal, 50).Value = creditlimit
            comm.CommandType = CommandType.StoredProcedure
            currCust = CInt(comm.ExecuteScalar())

            trans.Commit()

        Catch excep As Exception
            trans.Rollback()
            Dim excepStr As String = "cuAdminDB - Database Error 8"
            ErrorMsgWrite.WriteMsg(excepStr, excep.Message, False)
            Throw New ServerException(excepStr, excep, 0)

        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try

        ' Reached only after a successful commit, since every failure rethrows. By then the
        ' Finally has closed the connection.
        Return currCust

    End Function
    ''' <summary>
    ''' Removes one account by running cu_record_delete. No row count is checked, so an unknown
    ''' AccountID raises no error.
    ''' </summary>
    Public Shared Sub deleteRecord(ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String)


        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim comm As SqlCommand

        comm = New SqlCommand("cu_record_delete", conn)

        comm.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID
        comm.CommandType = CommandType.StoredProcedure

        Try
            conn.Open()
            comm.ExecuteNonQuery()
        Catch excep As Exception
            Dim excepStr As String = "cuAdminDB - Database Error 9"
            ErrorMsgWrite.WriteMsg(excepStr, excep.Message, False)
            Throw New ServerException(excepStr, excep, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try


    End Sub

    ''' <summary>
    ''' Finds up to six accounts, joined to their currency, and numbers them by position in the
    ''' whole table. searchString 0 lists from the lowest AccountID. Otherwise Column 1 matches
    ''' names that start with the text, and Column 0 matches IDs whose digits start with it. A
    ''' missing currency shows as n.a with rate 1.0, and Prefix 1 reads Dr while any other value
    ''' reads Cr.
    ''' </summary>
    Public Shared Function recordFind(ByVal Column As Integer, ByVal searchString As String, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim findStr As String = ""

        If searchString = "0" Then
            findStr = " where g.AccountID  >  0 Order By g.AccountID"
        Else
            If Column = 1 Then
                findStr = " where g.AccountName LIKE @searchString + '%' Order By g.AccountName"
            ElseIf Column = 0 Then
                ' LIKE compares AccountID as text. Searching 12 returns 12, 120, 121 and 1200 in
                ' numeric order, which is not a contiguous range of IDs.
                findStr = " where g.AccountID LIKE @searchString + '%' Order By g.AccountID"
            End If
        End If


        ' findStr holds only fixed text. The user's text reaches SQL only through the
        ' @searchString parameter.
        Dim sql As String = " Select top 6 g.AccountID,g.AccountName,g.CustomerTypeID ,g.CustomerStatusID,g.CurrencyID,g.CreditLimit,g.ShipMethodID ,isnull(c.CurrencySymbol,'n.a') as CurrencySymbol,g.CustVatNo,g.RegionID,g.TaxCodeID,isnull(c.ConversionRate,1.0) as ConversionRate,g.Discount,case(g.Prefix) when 1  then 'Dr' else 'Cr' end as Prefix,Bal  from sl_acc g left join cp_cur c on g.CurrencyID = c.CurrencyID" & findStr

        Dim dt As New Data.DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlClient.SqlDataAdapter
        Dim comm As New SqlCommand(sql, conn)

        comm.Parameters.Add("@searchString", SqlDbType.VarChar, 50).Value = searchString
        comm.CommandType = CommandType.Text
        da.SelectCommand = comm

        Try
            da.Fill(dt)

            ' Row and Count are added after Fill, so they start empty and are filled below only
            ' when rows came back. An empty result is still returned with both columns present.
            dt.Columns.Add("Row", GetType(Integer))
            dt.Columns.Add("Count", GetType(Integer))

            If dt.Rows.Count > 0 Then

                Dim i As Integer
                Dim recount As Integer

                Dim sql2 As String = ""

                ' searchString 0 is tested next to Column 0 because that listing is ordered by
                ' AccountID whatever Column says.
                If Column = 0 OrElse searchString = "0" Then
                    sql2 = "Select count(AccountID) from sl_acc where AccountID<=@AccountID"
                ElseIf Column = 1 Then
                    sql2 = "Select count(AccountName) from sl_acc where AccountName<=@AccountName"

                End If


                Dim comm2 As New SqlCommand(sql2, conn)

                If Column = 0 OrElse searchString = "0" Then
                    comm2.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = dt.Rows(0).Item("AccountID")
                ElseIf Column = 1 Then
                    comm2.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = dt.Rows(0).Item("AccountName")
                End If
                comm2.CommandType = CommandType.Text

                ' Fill closed the connection it had opened, so it must be opened again for the
                ' scalar queries. The Finally closes it.
                conn.Open()

                ' recount is the number of accounts whose key is at or below the first returned
                ' row's key, which is that row's 1-based position.
                recount = CInt(comm2.ExecuteScalar())

                Dim comm3 As New SqlCommand("Select count(AccountID) from sl_acc", conn)
                comm3.CommandType = CommandType.Text
                ' countTot counts all accounts, regardless of the search filter.
                Dim countTot As Integer = CInt(comm3.ExecuteScalar())

                For i = 0 To dt.Rows.Count - 1
                    ' Row is the position of each returned row in the full key ordering, counted
                    ' from the first row. If 41 accounts have a key at or below the first row's
                    ' key, six rows are numbered 41..46, and Count holds the total number of
                    ' accounts. An ID digit search can skip IDs, so there each row is counted.
                    If i > 0 AndAlso Column = 0 AndAlso searchString <> "0" Then
                        ' Reuses comm2 and only swaps its AccountID value for each later row.
                        comm2.Parameters("@AccountID").Value = dt.Rows(i).Item("AccountID")
                        dt.Rows(i).Item("Row") = CInt(comm2.ExecuteScalar())
                    Else
                        dt.Rows(i).Item("Row") = recount + i
                    End If
                    dt.Rows(i).Item("Count") = countTot
                Next
                ' AcceptChanges marks the computed values as original, so the rows read as
                ' Unchanged and a later GetChanges does not report them.
                dt.AcceptChanges()

            End If

        Catch excep As Exception
            Dim excepStr As String = "cuAdminDB - Database Error 10"
            ErrorMsgWrite.WriteMsg(excepStr, excep.Message, False)
            Throw New ServerException(excepStr, excep, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try

        Return dt


    End Function
    ''' <summary>
    ''' Pages ten accounts forward or back from a key the caller already holds, returning the same
    ''' columns as recordFind. Direction 1 takes the ten keys after valueString in ascending order.
    ''' Direction 0 takes the ten before it in descending order, so TOP picks the nearest ones, and
    ''' the outer select re-sorts them ascending. For example, with IDs 1 to 60, Column 0, Direction
    ''' 0 and valueString 50 pick 49 down to 40 and return 40 to 49.
    ''' </summary>
    Public Shared Function loadIndexSeamless(ByVal Direction As Integer, ByVal Column As Integer, ByVal valueString As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim findStr As String = ""
        Dim findStr2 As String = ""

        If Direction = 1 Then
            If Column = 1 Then
                findStr = " where g.AccountName > @valueString Order By g.AccountName"
                findStr2 = ") d order by AccountName"
            ElseIf Column = 0 Then
                findStr = " where g.AccountID > @valueString Order By g.AccountID"
                findStr2 = ") d order by AccountID"
            End If
        ElseIf Direction = 0 Then
            If Column = 1 Then
                findStr = " where g.AccountName < @valueString Order By g.AccountName DESC"
                findStr2 = ") d order by AccountName"
            ElseIf Column = 0 Then
                findStr = " where g.AccountID < @valueString Order By g.AccountID DESC"
                findStr2 = ") d order by AccountID"
            End If
        End If

        ' The inner query is the derived table d, and findStr2 closes it and sets the final
        ' ascending order. For Column 0, the varchar @valueString is compared with the int
        ' AccountID, so SQL Server converts it to int. A non-numeric value therefore fails as
        ' error 11.
        Dim sql As String = "Select * from ( Select top 10 g.AccountID,g.AccountName,g.CustomerTypeID ,g.CustomerStatusID,g.CurrencyID,g.CreditLimit,g.ShipMethodID ,isnull(c.CurrencySymbol,'n.a') as CurrencySymbol,g.CustVatNo,g.RegionID,g.TaxCodeID,isnull(c.ConversionRate,1.0) as ConversionRate,g.Discount,case(g.Prefix) when 1  then 'Dr' else 'Cr' end as Prefix,Bal  from sl_acc g left join cp_cur c on g.CurrencyID = c.CurrencyID " & findStr & findStr2

        Dim dt As New Data.DataTable

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlClient.SqlDataAdapter

        Dim comm As New SqlCommand(sql, conn)
        comm.Parameters.Add("@valueString", SqlDbType.VarChar, 50).Value = valueString
        comm.CommandType = CommandType.Text
        da.SelectCommand = comm

        Try
            da.Fill(dt)

            dt.Columns.Add("Row", GetType(Integer))
            dt.Columns.Add("Count", GetType(Integer))

            If dt.Rows.Count > 0 Then
                Dim i As Integer
                Dim recount As Integer

                Dim sql2 As String = ""
                If Column = 0 Then
                    sql2 = "Select count(AccountID) from sl_acc where AccountID<=@AccountID"
                ElseIf Column = 1 Then
                    sql2 = "Select count(AccountName) from sl_acc where AccountName<=@AccountName"
                End If

                Dim comm2 As New SqlCommand(sql2, conn)

                If Column = 0 Then
                    comm2.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = dt.Rows(0).Item("AccountID")
                ElseIf Column = 1 Then
                    comm2.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = dt.Rows(0).Item("AccountName")
                End If
                comm2.CommandType = CommandType.Text

                conn.Open()
                ' As in recordFind, recount is the first row's position. A page holds consecutive
                ' keys, so adding i gives each later row's position. In the example above, 40 IDs
                ' are at or below 40, so the rows are numbered 40 to 49.
                recount = CInt(comm2.ExecuteScalar())

                Dim comm3 As New SqlCommand("Select count(AccountID) from sl_acc", conn)
                comm3.CommandType = CommandType.Text
                Dim countTot As Integer = CInt(comm3.ExecuteScalar())

                For i = 0 To dt.Rows.Count - 1
                    dt.Rows(i).Item("Row") = recount + i
                    dt.Rows(i).Item("Count") = countTot
                Next
                dt.AcceptChanges()
            End If
        Catch excep As Exception
            Dim excepStr As String = "cuAdminDB - Database Error 11"

            ErrorMsgWrite.WriteMsg(excepStr, excep.Message, False)

            Throw New ServerException(excepStr, excep, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try

        Return dt

    End Function
    ''' <summary>
    ''' Returns the ID and name of every account whose name equals accName under the column's
    ''' collation. An empty table means no account has that name.
    ''' </summary>
    Public Shared Function verifyName(ByVal accName As String, ByVal UserID As Integer, ByVal userS As String) As Data.DataTable

        Dim sql As String = "Select AccountID,AccountName from sl_acc g where AccountName=@AccountName"

        Dim dt As New Data.DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlClient.SqlDataAdapter
        Dim comm As New SqlCommand(sql, conn)

        comm.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = accName
        comm.CommandType = CommandType.Text
        da.SelectCommand = comm

        Try
            da.Fill(dt)

            Return dt

        Catch excep As Exception
            Dim excepStr As String = "cuAdminDB - Database Error 12"
            ErrorMsgWrite.WriteMsg(excepStr, excep.Message, False)
            Throw New ServerException(excepStr, excep, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try


    End Function

    ''' <summary>
    ''' Imports a table of accounts in one transaction. Each row creates an account with
    ''' cu_record_insert. It then adds an invoice address, and a second Rec address, through
    ''' add_insert when that address's type ID is above 0, both tied to the returned ID. Any failure
    ''' rolls back every row imported so far. The row's TypeID and StatusID columns feed
    ''' CustomerTypeID and CustomerStatusID.
    ''' </summary>
    Public Shared Sub importAccounts(ByVal dt As Data.DataTable, ByVal UserID As Integer, ByVal userS As String)

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        conn.Open()

        ' Open and BeginTransaction sit outside the Try, so a failure there is neither logged nor
        ' rolled back.
        Dim trans As SqlTransaction = conn.BeginTransaction()

        Try

            Dim currCust As Integer
            Dim cust As Integer = CInt(My.Settings.customerStartFrom)
            Dim i As Integer
            For i = 0 To dt.Rows.Count - 1

                ' Every command is bound to trans. SqlClient refuses to run a command on this
                ' connection without the open transaction.
                Dim comm As New SqlCommand("cu_record_insert", conn, trans)

                comm.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AccountName")
                comm.Parameters.Add("@CustomerTypeID", SqlDbType.Int, 10).Value = dt.Rows(i).Item("TypeID")
                comm.Parameters.Add("@CurrencyID", SqlDbType.Int, 10).Value = dt.Rows(i).Item("CurrencyID")
                comm.Parameters.Add("@CustomerStatusID", SqlDbType.Int, 10).Value = dt.Rows(i).Item("StatusID")
                comm.Parameters.Add("@RegionID", SqlDbType.Int, 10).Value = dt.Rows(i).Item("RegionID")
                comm.Parameters.Add("@ShipMethodID", SqlDbType.Int, 10).Value = dt.Rows(i).Item("ShipMethodID")
                comm.Parameters.Add("@TaxCodeID", SqlDbType.Int, 10).Value = dt.Rows(i).Item("TaxCodeID")
                comm.Parameters.Add("@CreditLimit", SqlDbType.Decimal, 50).Value = dt.Rows(i).Item("CreditLimit")
                comm.CommandType = CommandType.StoredProcedure
                ' currCust must be read before the address inserts, which use it as their
                ' AccountID.
                currCust = CInt(comm.ExecuteScalar())

                ' A type ID of 0 or less skips the invoice address insert for this row.
                If dt.Rows(i).Item("AddressInvoiceTypeID") > 0 Then

                    Dim comm2 As New SqlCommand("add_insert", conn, trans)

                    ' SourceID is fixed at 3 for both address inserts.
                    comm2.Parameters.Add("@SourceID", SqlDbType.Int, 10).Value = 3
                    comm2.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = currCust
                    comm2.Parameters.Add("@AddressTypeID", SqlDbType.Int, 10).Value = dt.Rows(i).Item("AddressInvoiceTypeID")
                    comm2.Parameters.Add("@AddLine1", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressInvoiceStreet")
                    comm2.Parameters.Add("@AddLine2", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressInvoiceTown")
                    comm2.Parameters.Add("@AddLine3", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressInvoiceState")
                    comm2.Parameters.Add("@AddPostCode", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressInvoiceZip")
                    comm2.Parameters.Add("@AddLine4", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressInvoiceCountry")
                    comm2.Parameters.Add("@TelNo", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressInvoiceTel")
                    comm2.Parameters.Add("@eMail", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressInvoiceEmail")
                    comm2.Parameters.Add("@FaxNo", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressInvoiceFax")
                    comm2.Parameters.Add("@Contact", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressInvoiceContact")

                    comm2.CommandType = CommandType.StoredProcedure
                    comm2.ExecuteNonQuery()
                End If


                ' Same test and insert as the invoice address, reading the AddressRec columns
                ' instead.
                If dt.Rows(i).Item("AddressRecTypeID") > 0 Then

                    Dim comm3 As New SqlCommand("add_insert", conn, trans)
                    comm3.Parameters.Add("@SourceID", SqlDbType.Int, 10).Value = 3
                    comm3.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = currCust
                    comm3.Parameters.Add("@AddressTypeID", SqlDbType.Int, 10).Value = dt.Rows(i).Item("AddressRecTypeID")
                    comm3.Parameters.Add("@AddLine1", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressRecStreet")
                    comm3.Parameters.Add("@AddLine2", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressRecTown")
                    comm3.Parameters.Add("@AddLine3", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressRecState")
                    comm3.Parameters.Add("@AddPostCode", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressRecZip")
                    comm3.Parameters.Add("@AddLine4", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressRecCountry")
                    comm3.Parameters.Add("@TelNo", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressRecTel")
                    comm3.Parameters.Add("@eMail", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressRecEmail")
                    comm3.Parameters.Add("@FaxNo", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressRecFax")
                    comm3.Parameters.Add("@Contact", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("AddressRecContact")

                    comm3.CommandType = CommandType.StoredProcedure
                    comm3.ExecuteNonQuery()

                End If

            Next

            ' Commit runs once, after the last row, so nothing from the import is committed until
            ' the whole table has gone through.
            trans.Commit()

        Catch excep As Exception
            trans.Rollback()
            Dim excepStr As String = "cuAdminDB - Database Error 13"
            ErrorMsgWrite.WriteMsg(excepStr, excep.Message, False)

            Throw New ServerException(excepStr, excep, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try

    End Sub



End Class
