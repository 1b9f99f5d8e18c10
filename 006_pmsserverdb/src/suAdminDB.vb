' Reads and changes accounts held in pl_acc: searching and paging for a browse list, reading and
' updating one account's details, inserting, bulk importing and deleting. Every method is Shared
' and builds its own SqlConnection from the currentDBStr setting, closing it in Finally, so no
' state is shared and calls need no particular order. recordFind and loadIndexSeamless return the
' same account columns plus Row and Count, so a caller can show where a page sits in the full
' list. Any database failure is written through ErrorMsgWrite and rethrown as a ServerException
' carrying a location label that differs per method.
Imports System.Data.SqlClient
Imports rem_gen
Imports landetor


Public Class suAdminDB

    ''' <summary>
    ''' Returns at most six accounts for a search, with two added columns: Row, the position in the
    ''' full key order, and Count, the total number of accounts. Column 1 matches names that start
    ''' with searchString. Column 0 matches IDs whose digits start with it, because LIKE compares
    ''' the ID as text, so "1" finds 1, 10, 123 and so on.
    ''' </summary>
    Public Shared Function recordFind(ByVal Column As Integer, ByVal searchString As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim sqlCmd As SqlCommand
        Dim sqlConn As SqlConnection
        Dim SQLString As String
        Dim sqlDA As SqlDataAdapter
        Dim Dt As DataTable

        Dim condition As String = ""
        ' The "0" test comes before the Column tests, so a search for "0" always lists by ID from
        ' the lowest, whatever Column holds.
        If searchString = "0" Then
            condition = " where g.AccountID  >  0 Order By g.AccountID"
        ElseIf Column = 1 Then
            condition = " where g.AccountName LIKE @searchString + '%' Order By g.AccountName"
        ElseIf Column = 0 Then
            condition = " where g.AccountID LIKE @searchString + '%' Order By g.AccountID"
        End If
        ' The left join keeps accounts with no matching currency row and gives them symbol 'n.a'
        ' and rate 1.0. Prefix 1 shows as Dr; any other value, null included, shows as Cr.
        SQLString = " Select top 6 g.AccountID,g.AccountName,g.SupplierTypeID ,g.SupplierStatusID,g.CurrencyID,g.CreditLimit,g.ShipMethodID ,isnull(c.CurrencySymbol,'n.a') as CurrencySymbol,g.SupplierVatNo as TaxNo,g.RegionID,g.TaxCodeID,isnull(c.ConversionRate,1.0) as ConversionRate,case(g.Prefix) when 1  then 'Dr' else 'Cr' end as Prefix,Bal  from pl_acc g left join cp_cur c on g.CurrencyID = c.CurrencyID" & condition

        Dt = New DataTable()
        sqlConn = New SqlConnection(My.MySettings.Default.currentDBStr)
        sqlDA = New SqlDataAdapter
        sqlCmd = New SqlCommand(SQLString, sqlConn)
        ' A Nothing search string is sent as empty text, so the pattern becomes '%' and a name
        ' search then matches every account.
        sqlCmd.Parameters.Add("@searchString", SqlDbType.VarChar, 50).Value = If(searchString, "")
        sqlCmd.CommandType = CommandType.Text

        sqlDA.SelectCommand = sqlCmd

        Try
            ' Fill opens and closes the connection itself when it finds it closed, which is why
            ' the explicit Open comes only later, before the count queries.
            sqlDA.Fill(Dt)

            ' The columns are added even when nothing is found, so a caller can rely on them on an
            ' empty result.
            Dt.Columns.Add("Row", GetType(Integer))
            Dt.Columns.Add("Count", GetType(Integer))


            If Dt.Rows.Count > 0 Then
                Dim SQLString2 As String
                SQLString2 = ""
                ' The count query uses the same key as the main query's ordering: ID for the "0"
                ' listing and for Column 0, name for Column 1.
                If Column = 0 OrElse searchString = "0" Then
                    SQLString2 = "Select count(AccountID) from pl_acc where AccountID<=@AccountID"
                ElseIf Column = 1 Then
                    SQLString2 = "Select count(AccountName) from pl_acc where AccountName<=@AccountName"

                End If
                Dim sqlCmd2 As New SqlCommand(SQLString2, sqlConn)
                If Column = 0 OrElse searchString = "0" Then
                    sqlCmd2.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = Dt.Rows(0)("AccountID")
                ElseIf Column = 1 Then
                    sqlCmd2.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = Dt.Rows(0)("AccountName")
                End If
                sqlCmd2.CommandType = CommandType.Text

                sqlConn.Open()
                ' RowNumber is the 1-based position of the first returned row in the full key
                ' order. With IDs 3, 7, 9 and 12 and 9 returned first, the count is 3, so the rows
                ' are numbered 3, 4, 5 and so on; an ID digit search can skip IDs, so there each
                ' later row is counted too. With duplicate names the count includes every
                ' equal name, so it points at the last of them.
                Dim RowNumber As Integer = sqlCmd2.ExecuteScalar
                ' TotalNumber ignores the search, so every row's Count is the size of the whole
                ' account list, not the number of matches.
                Dim sqlCmd1 As New SqlCommand("Select count(AccountID) from pl_acc", sqlConn)
                sqlCmd1.CommandType = CommandType.Text
                Dim TotalNumber As Integer = sqlCmd1.ExecuteScalar
                For i = 0 To Dt.Rows.Count - 1
                    ' Example: an ID search for "1" may return 1, 10, 100, with 2 to 9 lying
                    ' between them in ID order. RowNumber + 1 would then be wrong for 10, so each
                    ' later row gets its own count query.
                    If i > 0 AndAlso Column = 0 AndAlso searchString <> "0" Then
                        sqlCmd2.Parameters("@AccountID").Value = Dt.Rows(i)("AccountID")
                        Dt.Rows(i)("Row") = sqlCmd2.ExecuteScalar
                    Else
                        Dt.Rows(i)("Row") = RowNumber + i
                    End If
                    Dt.Rows(i)("Count") = TotalNumber
                Next i

                ' Writing Row and Count leaves the filled rows marked Modified; AcceptChanges
                ' clears that, so the caller receives a table with no pending changes.
                Dt.AcceptChanges()
            End If
        Catch ex As Exception
            Dim errorLocation As String = "suAdminDB - Database Error 1"
            ErrorMsgWrite.WriteMsg(errorLocation, ex.Message, False)
            ' The original exception is passed into the ServerException, so its details travel
            ' with the rethrown error after the message has been logged.
            Throw New ServerException(errorLocation, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then sqlConn.Close()
        End Try

        Return Dt
    End Function


    ''' <summary>
    ''' Fetches the ten accounts just after (Direction 1) or just before (Direction 0) the key in
    ''' valueString, ordered by ID (Column 0) or name (Column 1). A caller can page through the list
    ''' by passing the key of the last or first row it already shows. It adds the same Row and Count
    ''' columns as recordFind.
    ''' </summary>
    Public Shared Function loadIndexSeamless(ByVal Direction As Integer, ByVal Column As Integer, ByVal valueString As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim sqlCmd As SqlCommand
        Dim sqlConn As SqlConnection
        Dim SQLString As String
        Dim sqlDA As SqlDataAdapter
        Dim Dt As DataTable
        Dim condition1 As String = ""
        Dim condition2 As String = ""
        If Direction = 1 Then
            If Column = 1 Then
                condition1 = " where g.AccountName > @valueString Order By g.AccountName"
                condition2 = ") d order by AccountName"
            ElseIf Column = 0 Then
                condition1 = " where g.AccountID > @valueString Order By g.AccountID"
                condition2 = ") d order by AccountID"
            End If
        ElseIf Direction = 0 Then
            If Column = 1 Then
                ' To get the rows nearest below the key, the inner query sorts descending and
                ' keeps the top ten. condition2 then closes the derived table d and sorts it
                ' ascending again. Example: with IDs 1 to 30 and valueString "15", the inner query
                ' yields 14 down to 5, and the caller receives 5 to 14.
                condition1 = " where g.AccountName < @valueString Order By g.AccountName DESC"
                condition2 = ") d order by AccountName"
            ElseIf Column = 0 Then
                condition1 = " where g.AccountID < @valueString Order By g.AccountID DESC"
                condition2 = ") d order by AccountID"
            End If
        End If
        ' Because the TOP 10 query is wrapped in Select *, the order the caller receives is the
        ' one set by condition2, not the inner order.
        SQLString = "Select * from ( Select top 10 g.AccountID,g.AccountName,g.SupplierTypeID ,g.SupplierStatusID,g.CurrencyID,g.CreditLimit,g.ShipMethodID ,isnull(c.CurrencySymbol,'n.a') as CurrencySymbol,g.SupplierVatNo as TaxNo,g.RegionID,g.TaxCodeID,isnull(c.ConversionRate,1.0) as ConversionRate,case(g.Prefix) when 1  then 'Dr' else 'Cr' end as Prefix,Bal  from pl_acc g left join cp_cur c on g.CurrencyID = c.CurrencyID " & condition1 & condition2

        Dt = New DataTable()
        sqlConn = New SqlConnection(My.MySettings.Default.currentDBStr)
        sqlDA = New SqlDataAdapter
        sqlCmd = New SqlCommand(SQLString, sqlConn)
        ' valueString always goes as text. For an ID page, SQL Server converts it to int for the
        ' comparison, so it must then hold a number.
        sqlCmd.Parameters.Add("@valueString", SqlDbType.VarChar, 50).Value = valueString
        sqlCmd.CommandType = CommandType.Text

        sqlDA.SelectCommand = sqlCmd

        Try
            sqlDA.Fill(Dt)
            Dt.Columns.Add("Row", GetType(Integer))
            Dt.Columns.Add("Count", GetType(Integer))

            If Dt.Rows.Count > 0 Then
                Dim SQLString2 As String
                SQLString2 = ""
                If Column = 0 Then
                    SQLString2 = "Select count(AccountID) from pl_acc where AccountID<=@AccountID"

                ElseIf Column = 1 Then
                    SQLString2 = "Select count(AccountName) from pl_acc where AccountName<=@AccountName"
                End If
                Dim sqlCmd2 As New SqlCommand(SQLString2, sqlConn)
                If Column = 0 Then
                    sqlCmd2.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = Dt.Rows(0)("AccountID")
                ElseIf Column = 1 Then
                    sqlCmd2.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = Dt.Rows(0)("AccountName")
                End If
                sqlCmd2.CommandType = CommandType.Text
                sqlConn.Open()
                ' After the outer sort the first row holds the lowest key of the page, and the
                ' page is a run of neighbouring keys. So RowNumber + i numbers it directly.
                ' Example: page 5 to 14 of IDs 1 to 30 gets Row 5 to 14 and Count 30.
                Dim RowNumber As Integer = sqlCmd2.ExecuteScalar
                Dim sqlCmd1 As New SqlCommand("Select count(AccountID) from pl_acc", sqlConn)
                sqlCmd1.CommandType = CommandType.Text
                Dim TotalNumber As Integer = sqlCmd1.ExecuteScalar
                For i = 0 To Dt.Rows.Count - 1
                    Dt.Rows(i)("Row") = RowNumber + i
                    Dt.Rows(i)("Count") = TotalNumber
                Next i

                Dt.AcceptChanges()
            End If
        Catch ex As Exception
            Dim errorLocation As String = "suAdminDB - Database Error 1a"
            ErrorMsgWrite.WriteMsg(errorLocation, ex.Message, False)
            Throw New ServerException(errorLocation, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then sqlConn.Close()
        End Try
        Return Dt
    End Function


    ''' <summary>
    ''' Runs pl_attributes and returns each result set it produces as a table of the DataSet, in
    ''' order. The command text is the bare procedure name with the default Text type; SQL Server
    ''' executes a procedure named as the first statement of a batch.
    ''' </summary>
    Public Shared Function loadAttributes(ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim myDataAdapter As SqlDataAdapter
        Dim ds As New DataSet

        Dim sqlConn As New SqlConnection(My.MySettings.Default.currentDBStr)

        myDataAdapter = New SqlDataAdapter("pl_attributes", sqlConn)

        Try
            myDataAdapter.Fill(ds)
        Catch ex As Exception
            Dim errorLocation As String = "suAdminDB , Database Error 2 "
            ErrorMsgWrite.WriteMsg(errorLocation, ex.Message, False)
            Throw New ServerException(errorLocation, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then sqlConn.Close()
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Sends the edited fields of one account to pl_details_update. CreditLimit is passed on as the
    ''' text it arrives as, and no currency parameter is sent.
    ''' </summary>
    Public Shared Sub updateAttributes(ByVal AccountID As Integer, ByVal AccountName As String, ByVal SupplierStatusID As Integer, ByVal SupplierTypeID As Integer, ByVal Creditlimit As String, ByVal ShipMethodID As Integer, ByVal SupplierVatNo As String, ByVal TaxCodeID As Integer, ByVal RegionID As Integer, ByVal UserID As Integer, ByVal userS As String)
        Dim sqlCmd As SqlCommand
        Dim sqlConn As SqlConnection
        sqlConn = New SqlConnection(My.MySettings.Default.currentDBStr)
        sqlCmd = New SqlCommand("pl_details_update", sqlConn)
        sqlCmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        sqlCmd.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = AccountName
        sqlCmd.Parameters.Add("@SupplierStatusID", SqlDbType.Int, 10).Value = SupplierStatusID
        sqlCmd.Parameters.Add("@SupplierTypeID", SqlDbType.Int, 10).Value = SupplierTypeID
        sqlCmd.Parameters.Add("@CreditLimit", SqlDbType.VarChar, 50).Value = Creditlimit
        sqlCmd.Parameters.Add("@ShipMethodID", SqlDbType.Int, 10).Value = ShipMethodID
        sqlCmd.Parameters.Add("@SupplierVatNo", SqlDbType.VarChar, 50).Value = SupplierVatNo
        sqlCmd.Parameters.Add("@TaxCodeID", SqlDbType.Int, 10).Value = TaxCodeID
        sqlCmd.Parameters.Add("@RegionID", SqlDbType.Int, 10).Value = RegionID
        sqlCmd.CommandType = CommandType.StoredProcedure

        Try
            ' Open sits inside Try, so a connection failure is logged and wrapped like a failure
            ' of the procedure itself.
            sqlConn.Open()
            sqlCmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim errorLocation As String = "suAdminDB , Database Error 3 "
            ErrorMsgWrite.WriteMsg(errorLocation, ex.Message, False)
            Throw New ServerException(errorLocation, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then sqlConn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs pl_check_primary for one item number and returns the procedure's first result set as it
    ''' comes; what its rows mean is left to the procedure and the caller.
    ''' </summary>
    Public Shared Function checkPrimarySupplier(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim sqlConn As New SqlConnection(My.MySettings.Default.currentDBStr)
        Dim sqlCmd As SqlCommand
        Dim sqlDA As New SqlDataAdapter
        sqlCmd = New SqlCommand("pl_check_primary", sqlConn)

        sqlCmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        sqlCmd.CommandType = CommandType.StoredProcedure
        sqlDA.SelectCommand = sqlCmd
        Dim DT As New DataTable
        Try
            sqlDA.Fill(DT)
        Catch ex As Exception
            Dim errorLocation As String = "suAdminDB , Database Error 4 "
            ErrorMsgWrite.WriteMsg(errorLocation, ex.Message, False)
            Throw New ServerException(errorLocation, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then sqlConn.Close()
        End Try

        Return DT
    End Function

    ''' <summary>
    ''' Creates one account through pl_record_insert inside a transaction. It returns the first
    ''' column of the first row the procedure sends back, taken as the new AccountID. The credit
    ''' limit is always sent as 0, whatever the account's other fields are.
    ''' </summary>
    Public Shared Function insertRecord(ByVal NewAccountName As String, ByVal SupplierTypeID As Integer, ByVal CurrencyID As Integer, ByVal ShipMethodID As Integer, ByVal SupplierStatusID As Integer, ByVal TaxCodeID As Integer, ByVal RegionID As Integer, ByVal UserID As Integer, ByVal userS As String) As Integer
        Dim AccountID As Integer
        Dim sqlConn As New SqlConnection(My.MySettings.Default.currentDBStr)
        Dim sqlCmd As SqlCommand
        ' Open and BeginTransaction run before Try, so a failure here reaches the caller as the
        ' raw exception, neither logged nor wrapped, and with nothing to roll back.
        sqlConn.Open()
        Dim objTrans As SqlTransaction = sqlConn.BeginTransaction()
        Try
            sqlCmd = New SqlCommand("pl_record_insert", sqlConn, objTrans)

            sqlCmd.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = NewAccountName
            sqlCmd.Parameters.Add("@SupplierTypeID", SqlDbType.Int, 10).Value = SupplierTypeID
            sqlCmd.Parameters.Add("@CurrencyID", SqlDbType.Int, 10).Value = CurrencyID
            sqlCmd.Parameters.Add("@ShipMethodID", SqlDbType.Int, 10).Value = ShipMethodID
            sqlCmd.Parameters.Add("@SupplierStatusID", SqlDbType.Int, 10).Value = SupplierStatusID
            sqlCmd.Parameters.Add("@TaxCodeID", SqlDbType.Decimal, 50).Value = TaxCodeID
            sqlCmd.Parameters.Add("@RegionID", SqlDbType.Decimal, 50).Value = RegionID
            sqlCmd.Parameters.Add("@CreditLimit", SqlDbType.Decimal, 50).Value = 0

            sqlCmd.CommandType = CommandType.StoredProcedure
            ' If the procedure returns no rows, ExecuteScalar gives Nothing, which VB converts to
            ' 0 here, so the method would return 0.
            AccountID = sqlCmd.ExecuteScalar
            objTrans.Commit()
        Catch ex As Exception
            ' Commit is the last step inside Try, so any earlier failure still finds the
            ' transaction open and the insert is undone.
            objTrans.Rollback()
            Dim errorLocation As String = "suAdminDB , Database Error 5 "
            ErrorMsgWrite.WriteMsg(errorLocation, ex.Message, False)
            Throw New ServerException(errorLocation, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then sqlConn.Close()
        End Try

        Return AccountID
    End Function

    Public Shared Sub deleteRecord(ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String)
        Dim sqlCmd As SqlCommand
        Dim sqlConn As SqlConnection
        sqlConn = New SqlConnection(My.MySettings.Default.currentDBStr)
        ' Child rows are deleted first: the postings, then the supplier's addresses (SourceID 2),
        ' then the account itself. The batch runs in one transaction, so a failing delete undoes them all.
        sqlCmd = New SqlCommand("Delete pl_trn where AccountID = @AccountID " & _
                                "Delete add_adr where AccountID = @AccountID and SourceID=2 " & _
                                "Delete pl_acc where AccountID = @AccountID", sqlConn)

        sqlCmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID

        sqlCmd.CommandType = CommandType.Text

        Try
            sqlConn.Open()
            ' The transaction can only begin once the connection is open. It is set on the command
            ' before execution because SqlClient refuses to run a command without one while the
            ' connection has a pending local transaction.
            sqlCmd.Transaction = sqlConn.BeginTransaction()
            sqlCmd.ExecuteNonQuery()
            sqlCmd.Transaction.Commit()

        Catch ex As Exception
            ' Transaction is still Nothing when Open failed. Its Connection becomes Nothing once
            ' the transaction has ended, so Rollback is only tried on a live transaction, and the
            ' error rethrown is the original one.
            If sqlCmd.Transaction IsNot Nothing AndAlso sqlCmd.Transaction.Connection IsNot Nothing Then sqlCmd.Transaction.Rollback()
            Dim errorLocation As String = "suAdminDB , Database Error 6 "
            ErrorMsgWrite.WriteMsg(errorLocation, ex.Message, False)
            Throw New ServerException(errorLocation, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then sqlConn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns every account whose name equals accName under the column's collation. An empty table
    ''' means no account has that name, and more than one row means it is already shared.
    ''' </summary>
    Public Shared Function verifyName(ByVal accName As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim sqlCmd As SqlCommand
        Dim sqlConn As SqlConnection
        Dim SQLString As String
        Dim sqlDA As SqlDataAdapter
        Dim Dt As DataTable
        SQLString = " Select AccountName,AccountID from pl_acc g where AccountName=@AccountName"

        Dt = New DataTable()
        sqlConn = New SqlConnection(My.MySettings.Default.currentDBStr)
        sqlDA = New SqlDataAdapter
        sqlCmd = New SqlCommand(SQLString, sqlConn)
        sqlCmd.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = accName
        sqlCmd.CommandType = CommandType.Text

        sqlDA.SelectCommand = sqlCmd

        Try
            sqlDA.Fill(Dt)
        Catch ex As Exception
            Dim errorLocation As String = "suAdminDB - Database Error 7"
            ErrorMsgWrite.WriteMsg(errorLocation, ex.Message, False)
            Throw New ServerException(errorLocation, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then sqlConn.Close()
        End Try

        Return Dt

    End Function

    ''' <summary>
    ''' Creates one account per row of dt, each optionally with a sales address, in a single
    ''' transaction: either the whole table goes in or none of it. dt must carry every column read
    ''' below, under these names. An empty table commits an empty transaction.
    ''' </summary>
    Public Shared Sub importAccounts(ByVal dt As DataTable, ByVal UserID As Integer, ByVal userS As String)
        Dim sqlCmd As SqlCommand
        Dim sqlcmdinsert As SqlCommand
        Dim sqlConn As New SqlConnection(My.MySettings.Default.currentDBStr)

        sqlConn.Open()
        Dim AccountID As Integer
        Dim objTrans As SqlTransaction = sqlConn.BeginTransaction()
        Try
            For i = 0 To dt.Rows.Count - 1
                sqlCmd = New SqlCommand("pl_record_insert", sqlConn, objTrans)

                sqlCmd.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = dt.Rows(i)("AccountName")
                sqlCmd.Parameters.Add("@SupplierTypeID", SqlDbType.Int, 10).Value = dt.Rows(i)("TypeID")
                sqlCmd.Parameters.Add("@CurrencyID", SqlDbType.Int, 10).Value = dt.Rows(i)("CurrencyID")
                sqlCmd.Parameters.Add("@SupplierStatusID", SqlDbType.Int, 10).Value = dt.Rows(i)("StatusID")
                sqlCmd.Parameters.Add("@RegionID", SqlDbType.Int, 10).Value = dt.Rows(i)("RegionID")
                sqlCmd.Parameters.Add("@ShipMethodID", SqlDbType.Int, 10).Value = dt.Rows(i)("ShipMethodID")
                sqlCmd.Parameters.Add("@TaxCodeID", SqlDbType.Int, 10).Value = dt.Rows(i)("TaxCodeID")
                sqlCmd.Parameters.Add("@CreditLimit", SqlDbType.Decimal, 50).Value = dt.Rows(i)("CreditLimit")
                sqlCmd.CommandType = CommandType.StoredProcedure
                ' The ID returned for the new account links the address inserted next to it.
                AccountID = sqlCmd.ExecuteScalar

                ' A sales address is written only when its type ID is above zero. It uses SourceID
                ' 2, the same value deleteRecord filters on when it removes an account's
                ' addresses.
                If dt.Rows(i)("AddressSalesTypeID") > 0 Then
                    sqlcmdinsert = New SqlCommand("add_insert", sqlConn, objTrans)
                    sqlcmdinsert.Parameters.Add("@SourceID", SqlDbType.Int, 10).Value = 2
                    sqlcmdinsert.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
                    sqlcmdinsert.Parameters.Add("@AddressTypeID", SqlDbType.Int, 10).Value = dt.Rows(i)("AddressSalesTypeID")
                    sqlcmdinsert.Parameters.Add("@AddLine1", SqlDbType.VarChar, 50).Value = dt.Rows(i)("AddressSalesStreet")
                    sqlcmdinsert.Parameters.Add("@AddLine2", SqlDbType.VarChar, 50).Value = dt.Rows(i)("AddressSalesTown")
                    sqlcmdinsert.Parameters.Add("@AddLine3", SqlDbType.VarChar, 50).Value = dt.Rows(i)("AddressSalesState")
                    sqlcmdinsert.Parameters.Add("@AddPostCode", SqlDbType.VarChar, 50).Value = dt.Rows(i)("AddressSalesZip")
                    sqlcmdinsert.Parameters.Add("@AddLine4", SqlDbType.VarChar, 50).Value = dt.Rows(i)("AddressSalesCountry")
                    sqlcmdinsert.Parameters.Add("@TelNo", SqlDbType.VarChar, 50).Value = dt.Rows(i)("AddressSalesTel")
                    sqlcmdinsert.Parameters.Add("@eMail", SqlDbType.VarChar, 50).Value = dt.Rows(i)("AddressSalesEmail")
                    sqlcmdinsert.Parameters.Add("@FaxNo", SqlDbType.VarChar, 50).Value = dt.Rows(i)("AddressSalesFax")
                    sqlcmdinsert.Parameters.Add("@Contact", SqlDbType.VarChar, 50).Value = dt.Rows(i)("AddressSalesContact")
                    sqlcmdinsert.CommandType = CommandType.StoredProcedure
                    sqlcmdinsert.ExecuteNonQuery()
                End If

            Next
            objTrans.Commit()
        Catch ex As Exception
            ' Rollback undoes the accounts and addresses already inserted for earlier rows, not
            ' just the failing one.
            objTrans.Rollback()
            Dim errorLocation As String = "suAdminDB - Database Error 8"
            ErrorMsgWrite.WriteMsg(errorLocation, ex.Message, False)
            Throw New ServerException(errorLocation, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then sqlConn.Close()

        End Try
    End Sub

    ''' <summary>
    ''' Reads one account's details together with its currency and tax code, from pl_acc when ledger
    ''' is "pl" or sl_acc when it is "sl". Both branches use inner joins, so an account whose
    ''' CurrencyID or TaxCodeID has no match returns no row, unlike the left join in recordFind. A
    ''' missing tax code, rate, Accum or TaxShipping value comes back as '' or 0.
    ''' </summary>
    Public Shared Function getAttributes(ByVal AccountID As Integer, ByVal ledger As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        ' get attributes
        Dim sqlCmd As SqlCommand
        Dim sqlDA As SqlDataAdapter
        Dim DT As New DataTable

        Dim sqlConn As New SqlConnection(My.MySettings.Default.currentDBStr)
        Dim SQLString As String = ""
        If ledger = "pl" Then
            SQLString = "Select g.AccountName,g.SupplierTypeID ,g.SupplierStatusID ," & _
                        "g.CreditLimit,c.CurrencyID ,g.ShipMethodID,c.ConversionRate,c.CurrencySymbol," & _
                        "isnull(g.SupplierVatNo,'') as SupplierVatNo,g.TaxCodeID,RegionID," & _
                        "isnull(tx.TaxCode,'') as TaxCode,isnull(tx.TaxRate,0) as TaxRate," & _
                        "isnull(tx.Accum,0) as Accum,isnull(tx.TaxShipping,0) as TaxShipping" & _
                        " from pl_acc g " & _
                        " join cp_cur c on g.CurrencyID = c.CurrencyID " & _
                        " join gl_tx tx on g.TaxCodeID =tx.TaxCodeID " & _
                " where g.AccountID=@AccountID"
        ElseIf ledger = "sl" Then
            ' The sl branch returns CustomerTypeID, CustomerStatusID and TaxNo where the pl branch
            ' returns SupplierTypeID, SupplierStatusID and SupplierVatNo, so callers must read the
            ' column names that match the ledger they asked for.
            SQLString = "Select g.AccountName,g.CustomerTypeID ,g.CustomerStatusID ," & _
                        "g.CreditLimit,c.CurrencyID ,g.ShipMethodID,c.ConversionRate,c.CurrencySymbol," & _
                        "isnull(g.CustVatNo,'') as TaxNo,g.TaxCodeID,RegionID," & _
                        "isnull(tx.TaxCode,'') as TaxCode,isnull(tx.TaxRate,0) as TaxRate," & _
                        "isnull(tx.Accum,0) as Accum,isnull(tx.TaxShipping,0) as TaxShipping" & _
                        " from sl_acc g " & _
                        " join cp_cur c on g.CurrencyID = c.CurrencyID " & _
                        " join gl_tx tx on g.TaxCodeID =tx.TaxCodeID " & _
            " where g.AccountID=@AccountID"
        End If

        sqlDA = New SqlDataAdapter
        sqlCmd = New SqlCommand(SQLString, sqlConn)

        ' The same @AccountID parameter serves both branches, since each query filters on
        ' g.AccountID.
        sqlCmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID


        sqlCmd.CommandType = CommandType.Text

        sqlDA.SelectCommand = sqlCmd

        Try
            sqlDA.Fill(DT)
        Catch ex As Exception
            Dim errorLocation As String = "suAdminDB , Database Error 9 "
            ErrorMsgWrite.WriteMsg(errorLocation, ex.Message, False)
            Throw New ServerException(errorLocation, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then sqlConn.Close()
        End Try

        Return DT
    End Function


End Class
