Imports System.Data.SqlClient
Imports rem_gen
''' <summary>
''' Stock transactions: debits, credits, transfers between locations and branches, stock-take
''' overwrites and allocations to work orders. Each call builds its own connection from
''' My.Settings.currentDBStr; a table of lines runs in one transaction. On a database error the
''' message is written through ErrorMsgWrite and a ServerException "InvTrnDB , Database Error n" is
''' thrown.
''' </summary>
Public Class InvTrnDB

    ''' <summary>
    ''' One inv_dc per row of dt (ItemNumber, Qty, Location, SetOpeningValue, UnitValue), all with the
    ''' same LogType, transaction type and reference.
    ''' </summary>
    Public Shared Sub StockTrnDatatable(ByVal dt As DataTable, ByVal LogType As String, ByVal TransactionTypeID As Integer, ByVal Reference As String, ByVal UserID As Integer, ByVal userS As String)
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)
        ' Starts as Nothing so the Catch can tell whether BeginTransaction was reached. If Open
        ' fails there is no transaction to roll back, and the guard keeps the rollback from being
        ' called on Nothing.
        Dim mySQLTransaction As SqlTransaction = Nothing
        Try
            mySQLConnection.Open()
            ' One transaction covers every row, so either all rows of dt are applied or none are.
            ' With an empty table the loop does nothing and an empty transaction is committed.
            mySQLTransaction = mySQLConnection.BeginTransaction()
            For i As Integer = 0 To dt.Rows.Count - 1
                ' Each row gets a fresh command that must carry mySQLTransaction. SqlClient
                ' refuses to run a command without it on a connection that has a pending local
                ' transaction. Parameters are bound to the stored procedure by name, so each name
                ' must match the procedure's own.
                Dim myCmd As New SqlCommand("inv_dc", mySQLConnection, mySQLTransaction)
                ' Columns are read by name. A missing column or a value that will not convert
                ' throws, and the whole batch is rolled back. A DBNull cell is passed on as SQL
                ' NULL.
                myCmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("ItemNumber")
                myCmd.Parameters.Add("@LogType", SqlDbType.VarChar, 50).Value = LogType
                myCmd.Parameters.Add("@Qty", SqlDbType.Int, 10).Value = dt.Rows(i).Item("Qty")
                myCmd.Parameters.Add("@Location", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("Location")
                myCmd.Parameters.Add("@TransactionTypeID", SqlDbType.Int, 10).Value = TransactionTypeID
                myCmd.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
                myCmd.Parameters.Add("@Reference", SqlDbType.VarChar, 50).Value = Reference
                myCmd.Parameters.Add("@SetOpeningValue", SqlDbType.Int, 10).Value = dt.Rows(i).Item("SetOpeningValue")
                ' The row's UnitValue column travels as @OpeningValue, paired with the same row's
                ' SetOpeningValue. This is the same pair that Sins sends for a single call.
                myCmd.Parameters.Add("@OpeningValue", SqlDbType.Decimal, 50).Value = dt.Rows(i).Item("UnitValue")
                myCmd.CommandType = CommandType.StoredProcedure
                myCmd.ExecuteNonQuery()
            Next
            ' Reached only after every row succeeded. Commit is the one point where the batch
            ' becomes permanent.
            mySQLTransaction.Commit()
        Catch ex As Exception
            ' Rollback undoes the rows already sent in this batch. For example, if row 3 of 5
            ' fails, rows 1 and 2 are not kept either.
            If mySQLTransaction IsNot Nothing Then mySQLTransaction.Rollback()
            Dim errorStr As String = "InvTrnDB , Database Error 1 "
            ' The message is written before the throw, so it is logged whatever the caller does
            ' with the exception. The original exception goes along as the inner exception, with
            ' UserID.
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, UserID)
        Finally
            ' Runs on success and failure alike. Closing returns the connection to the SqlClient
            ' pool.
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' One inv_dept_transfer per row of dt (ItemNumber, Qty, Location, UnitCost, LotReference): the
    ''' stock moves out of Location to the branch BranchID and is logged for the transfer report.
    ''' </summary>
    Public Shared Sub DeptTransfers(ByVal dt As DataTable, ByVal LogType As String, ByVal TransactionTypeID As Integer, ByVal Reference As String, ByVal BranchID As Integer, ByVal UserID As Integer, ByVal userS As String)
        ' Same batch pattern as StockTrnDatatable: one connection, one transaction and one
        ' stored-procedure call per row, all or nothing. Only the procedure, the columns read and
        ' the error number 2 differ.
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)
        Dim mySQLTransaction As SqlTransaction = Nothing
        Try
            mySQLConnection.Open()
            mySQLTransaction = mySQLConnection.BeginTransaction()
            For i As Integer = 0 To dt.Rows.Count - 1
                Dim myCmd As New SqlCommand("inv_dept_transfer", mySQLConnection, mySQLTransaction)
                myCmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("ItemNumber")
                myCmd.Parameters.Add("@LogType", SqlDbType.VarChar, 50).Value = LogType
                myCmd.Parameters.Add("@Qty", SqlDbType.Int, 10).Value = dt.Rows(i).Item("Qty")
                myCmd.Parameters.Add("@Location", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("Location")
                ' The row's UnitCost column is sent as @UnitValue. LotReference is read per row,
                ' while BranchID, Reference and TransactionTypeID are the same for every row, so
                ' one batch always targets a single branch.
                myCmd.Parameters.Add("@UnitValue", SqlDbType.Decimal, 50).Value = dt.Rows(i).Item("UnitCost")
                myCmd.Parameters.Add("@LotReference", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("LotReference")
                myCmd.Parameters.Add("@TransactionTypeID", SqlDbType.Int, 10).Value = TransactionTypeID
                myCmd.Parameters.Add("@Reference", SqlDbType.VarChar, 50).Value = Reference
                myCmd.Parameters.Add("@BranchID", SqlDbType.Int, 10).Value = BranchID
                myCmd.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
                myCmd.CommandType = CommandType.StoredProcedure
                myCmd.ExecuteNonQuery()
            Next
            mySQLTransaction.Commit()
        Catch ex As Exception
            If mySQLTransaction IsNot Nothing Then mySQLTransaction.Rollback()
            Dim errorStr As String = "InvTrnDB , Database Error 2 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, UserID)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Stock take: the stock of the item at Location becomes qty.
    ''' </summary>
    Public Shared Sub overwriteItemStock(ByVal ItemNumber As String, ByVal qty As Integer, ByVal location As String, ByVal TransactionTypeID As Integer, ByVal UserID As Integer, ByVal userS As String)
        ' A single call with no explicit transaction. The command is built before Try and the
        ' connection is opened inside it, so a failed Open is reported as Error 3 just like a
        ' failed procedure call.
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)
        Dim myCmd As New SqlCommand("inv_stock_overwrite", mySQLConnection)
        myCmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        ' qty is the new level, not a change, since the stock becomes qty. For example, a count of
        ' 10 against a held 12 is sent as 10, not as -2.
        myCmd.Parameters.Add("@Qty", SqlDbType.Int, 10).Value = qty
        myCmd.Parameters.Add("@Location", SqlDbType.VarChar, 50).Value = location
        myCmd.Parameters.Add("@TransactionTypeID", SqlDbType.Int, 10).Value = TransactionTypeID
        myCmd.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
        myCmd.CommandType = CommandType.StoredProcedure
        Try
            mySQLConnection.Open()
            myCmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim errorStr As String = "InvTrnDB , Database Error 3 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, UserID)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' One debit or credit (dc) of the item at StoreLocation; SetOpeningValue 1 sets the item's
    ''' value to OpeningValue.
    ''' </summary>
    Public Shared Sub Sins(ByVal ItemNo As String, ByVal dc As String, ByVal Qty As Integer, ByVal StoreLocation As String, ByVal TransactionTypeID As Integer, ByVal UserS As String, ByVal Reference As String, ByVal SetOpeningValue As Integer, ByVal OpeningValue As String, ByVal UserID As Integer)
        ' The single-row form of StockTrnDatatable. It uses the same procedure inv_dc and the same
        ' parameters, but dc supplies @LogType per call and no transaction is opened.
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)
        Dim myCmd As New SqlCommand("inv_dc", mySQLConnection)
        myCmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo
        myCmd.Parameters.Add("@LogType", SqlDbType.VarChar, 50).Value = dc
        myCmd.Parameters.Add("@Qty", SqlDbType.Int, 10).Value = Qty
        myCmd.Parameters.Add("@Location", SqlDbType.VarChar, 50).Value = StoreLocation
        myCmd.Parameters.Add("@TransactionTypeID", SqlDbType.Int, 10).Value = TransactionTypeID
        myCmd.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
        myCmd.Parameters.Add("@Reference", SqlDbType.VarChar, 50).Value = Reference
        myCmd.Parameters.Add("@SetOpeningValue", SqlDbType.Int, 10).Value = SetOpeningValue
        ' OpeningValue arrives as a String but the parameter is Decimal. SqlClient converts it
        ' when the command runs, so text that is not a number fails inside ExecuteNonQuery and is
        ' reported as Error 4.
        myCmd.Parameters.Add("@OpeningValue", SqlDbType.Decimal, 50).Value = OpeningValue
        myCmd.CommandType = CommandType.StoredProcedure
        Try
            mySQLConnection.Open()
            myCmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim errorStr As String = "InvTrnDB , Database Error 4 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, UserID)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Allocates Qty of the item at StoreLocation to the work order WorkOrder.
    ''' </summary>
    Public Shared Sub SAins(ByVal WorkOrder As String, ByVal ItemNumber As String, ByVal Qty As Integer, ByVal StoreID As Integer, ByVal StoreLocation As String, ByVal ParentItem As String, ByVal TransactionTypeID As Integer, ByVal UserID As Integer, ByVal BuildBuy As Integer, ByVal userS As String)
        ' One allocation per call with no transaction. A failed Open or a failed procedure both
        ' come back as Error 5.
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)
        Dim myCmd As New SqlCommand("inv_sa_insert", mySQLConnection)
        ' The work order is sent as @JobNo and the quantity below as @Qtya. These names must stay
        ' as the procedure declares them, even though they differ from the argument names.
        myCmd.Parameters.Add("@JobNo", SqlDbType.VarChar, 50).Value = WorkOrder
        myCmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        myCmd.Parameters.Add("@Qtya", SqlDbType.Int, 10).Value = Qty
        ' Both StoreID and StoreLocation go to the procedure unchanged. The code does not check
        ' that the two agree.
        myCmd.Parameters.Add("@StoreID", SqlDbType.Int, 10).Value = StoreID
        myCmd.Parameters.Add("@StoreLocation", SqlDbType.VarChar, 50).Value = StoreLocation
        myCmd.Parameters.Add("@ParentItem", SqlDbType.VarChar, 50).Value = ParentItem
        myCmd.Parameters.Add("@TransactionTypeID", SqlDbType.Int, 10).Value = TransactionTypeID
        myCmd.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
        myCmd.Parameters.Add("@BuildBuy", SqlDbType.Int, 10).Value = BuildBuy
        myCmd.CommandType = CommandType.StoredProcedure
        Try
            mySQLConnection.Open()
            myCmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim errorStr As String = "InvTrnDB , Database Error 5 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, UserID)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Moves Qty of the item from FromLocation to ToLocation, each end with its buffer flag.
    ''' </summary>
    Public Shared Sub S_dctr(ByVal ItemNo As String, ByVal Qty As Integer, ByVal FromLocation As String, ByVal ToLocation As String, ByVal TransactionTypeID As Integer, ByVal UserS As String, ByVal Reference As String, ByVal InvBufferFrom As Integer, ByVal InvBufferTo As Integer, ByVal UserID As Integer)
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)
        ' Both ends of the move travel in one call, so the client opens no transaction of its own.
        ' Any taking from FromLocation and adding to ToLocation as one unit is left to
        ' inv_dc_transfer.
        Dim myCmd As New SqlCommand("inv_dc_transfer", mySQLConnection)
        myCmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo
        myCmd.Parameters.Add("@Qty", SqlDbType.Int, 10).Value = Qty
        myCmd.Parameters.Add("@FromLocation", SqlDbType.VarChar, 50).Value = FromLocation
        myCmd.Parameters.Add("@ToLocation", SqlDbType.VarChar, 50).Value = ToLocation
        myCmd.Parameters.Add("@TransactionTypeID", SqlDbType.Int, 10).Value = TransactionTypeID
        myCmd.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
        myCmd.Parameters.Add("@Reference", SqlDbType.VarChar, 50).Value = Reference
        ' InvBufferFrom goes with FromLocation and InvBufferTo with ToLocation. Each is passed
        ' exactly as given.
        myCmd.Parameters.Add("@InvBufferFrom", SqlDbType.Int, 10).Value = InvBufferFrom
        myCmd.Parameters.Add("@InvBufferTo", SqlDbType.Int, 10).Value = InvBufferTo
        myCmd.CommandType = CommandType.StoredProcedure
        Try
            mySQLConnection.Open()
            myCmd.ExecuteNonQuery()
        Catch ex As Exception
            ' Error numbers 1 to 6 follow the order of the methods in this class, so the number in
            ' the log identifies the method that failed.
            Dim errorStr As String = "InvTrnDB , Database Error 6 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, UserID)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try
    End Sub

End Class
