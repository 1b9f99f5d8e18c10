' Shared database helpers for work orders, quotations, prepaid sales, consignment issues, the
' contact log and sales reports, each opening its own SqlConnection from My.Settings.currentDBStr
' and closing it in a Finally block. Readers fill a DataTable or DataSet through a SqlDataAdapter,
' which opens and closes the connection itself. Writers open the connection explicitly and, where
' several rows or statements belong together, run them in one SqlTransaction that is committed
' only after every step succeeds. The batch writers take a caller's DataTable, mark every row as
' modified and let SqlDataAdapter.Update call a stored procedure once per row. Caught failures are
' rethrown as a ServerException whose "oeDB , Database Error n" text identifies the method, and
' most are logged first through ErrorMsgWrite.WriteMsg.
Imports System.Data.SqlClient
Imports rem_gen

''' <summary>
''' Holds only Shared methods and no fields, so callers never create an instance and no state is
''' kept between calls beyond the connection string setting.
''' </summary>
Public Class oeDB

    ''' <summary>
    ''' Loads whatever oe_attributes_load returns into a new DataSet, where each result set becomes
    ''' its own table (Table, Table1 and so on, in order). No parameters are sent, so the result
    ''' depends on the procedure alone.
    ''' </summary>
    Public Shared Function oeAttributes(ByVal UserID As Integer, ByVal userS As String) As DataSet

        Dim oeAttributesDA As SqlDataAdapter
        Dim oeAttributesDS As New DataSet
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)

        ' This constructor leaves the command as plain text holding only the procedure name, which
        ' SQL Server runs as a procedure call because it is the first statement of the batch.
        oeAttributesDA = New SqlDataAdapter("oe_attributes_load", mySQLConnection)

        Try
            ' Fill opens the closed connection and closes it again when it finishes, so no
            ' explicit Open is needed; the Close in Finally then has nothing left to do unless
            ' Fill stopped part-way.
            oeAttributesDA.Fill(oeAttributesDS)
        Catch ex As System.Exception
            Dim errorStr As String = "oeDB , Database Error 1 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            ' The third ServerException argument is 0 here, as in most methods; only InsertWO and
            ' consIssue pass the caller's UserID.
            Throw New ServerException(errorStr, ex, 0)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

        Return oeAttributesDS

    End Function

    ''' <summary>
    ''' Asks oe_jobno for a work order number for the account and returns the first column of the
    ''' first row as text. A DBNull value becomes an empty string through ToString, while no row at
    ''' all makes ExecuteScalar return Nothing, so the ToString call throws and the caller receives
    ''' Database Error 2.
    ''' </summary>
    Public Shared Function GetWorkOrder(ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As String

        Dim myWOID As SqlCommand
        Dim WorkOrder As String
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)

        myWOID = New SqlCommand("oe_jobno", mySQLConnection)
        ' The size argument is ignored by SqlParameter for fixed-size types such as Int, here and
        ' in the other methods; only the value and type matter.
        myWOID.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID

        myWOID.CommandType = CommandType.StoredProcedure

        Try
            ' ExecuteScalar, unlike Fill, needs an already open connection; opening inside the Try
            ' means a failed Open is logged and wrapped like any other error.
            mySQLConnection.Open()
            WorkOrder = myWOID.ExecuteScalar.ToString

        Catch ex As System.Exception
            Dim errorStr As String = "oeDB , Database Error 2 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

        Return WorkOrder

    End Function

    ''' <summary>
    ''' Runs oe_contract_check for one account and item number and returns every row it yields; the
    ''' table may be empty, and callers decide what its row count or contents mean.
    ''' </summary>
    Public Shared Function ContractTest(ByVal AccountID As Integer, ByVal ItemNo As String, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim myContractID As SqlCommand
        Dim myDataAdapter As New SqlDataAdapter
        Dim ContractDT As DataTable
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)

        myContractID = New SqlCommand("oe_contract_check", mySQLConnection)
        myContractID.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        myContractID.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo

        myContractID.CommandType = CommandType.StoredProcedure
        ' The adapter was created without a command, so the SelectCommand must be assigned before
        ' Fill or Fill throws.
        myDataAdapter.SelectCommand = myContractID
        ContractDT = New DataTable
        Try
            myDataAdapter.Fill(ContractDT)
        Catch ex As System.Exception
            Dim errorStr As String = "oeDB , Database Error 3 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

        Return ContractDT
    End Function

    Public Shared Sub InsertWO(ByVal dtRecords As DataTable, ByVal AccountID As Integer, _
                               ByVal AddressID As Integer, ByVal ShipMethodID As Integer, ByVal CustomerOrderRef As String, _
                               ByVal SalesOrderRef As String, ByVal datereq As Date, ByVal UserID As Integer, ByVal userS As String)


        ' AcceptChanges turns Added rows into Unchanged and removes rows marked Deleted, so
        ' deleted rows are never sent and every remaining row starts from the same state.
        dtRecords.AcceptChanges()
        For Item As Integer = 0 To dtRecords.Rows.Count - 1
            ' Assigning the column to itself still sets RowState to Modified. Update only runs
            ' UpdateCommand for Modified rows, and the adapter has no InsertCommand, so without
            ' this loop every row would either be skipped or make Update throw for lack of an
            ' insert command.
            dtRecords.Rows(Item).Item("ItemNumber") = dtRecords.Rows(Item).Item("ItemNumber")
        Next

        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)

        ' Open and BeginTransaction sit before the Try, so a failure here reaches the caller as
        ' the raw exception, unlogged, with no transaction to roll back.
        mySQLConnection.Open()
        Dim mySQLTransaction As SqlTransaction = mySQLConnection.BeginTransaction()

        Try
            Dim myDataAdapter As New SqlDataAdapter
            Dim InsertWO As SqlCommand

            ' SqlClient rejects a command on a connection with a pending local transaction unless
            ' the command is enlisted in it, so the transaction is passed here.
            InsertWO = New SqlCommand("oe_insert_work_order", mySQLConnection, mySQLTransaction)
            InsertWO.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID
            InsertWO.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
            ' Parameters given a source column name take their value from that column of the
            ' current row each time Update calls the procedure; parameters given a Value keep it
            ' for every row.
            InsertWO.Parameters.Add("@ItemDiscount", SqlDbType.Decimal, 50, "ItemDiscount")
            InsertWO.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50, "ItemNumber")
            InsertWO.Parameters.Add("@ItemOrderTypeID", SqlDbType.Int, 10, "OrderTypeID")
            InsertWO.Parameters.Add("@ContractNo", SqlDbType.VarChar, 50, "ContractNo")
            InsertWO.Parameters.Add("@OrderQty", SqlDbType.Int, 10, "OrderQty")
            InsertWO.Parameters.Add("@UnitPrice", SqlDbType.Decimal, 50, "UnitPrice")
            InsertWO.Parameters.Add("@DateReq", SqlDbType.DateTime).Value = datereq
            ' @WorkOrderID reads the column named WorkOrder, so dtRecords needs that column name
            ' rather than WorkOrderID.
            InsertWO.Parameters.Add("@WorkOrderID", SqlDbType.VarChar, 50, "WorkOrder")
            InsertWO.Parameters.Add("@ShipMethodID", SqlDbType.Int, 10).Value = ShipMethodID
            InsertWO.Parameters.Add("@AddressID", SqlDbType.Int, 10).Value = AddressID
            InsertWO.Parameters.Add("@Notes", SqlDbType.VarChar, 250, "Notes")
            InsertWO.Parameters.Add("@CustOrderRef", SqlDbType.VarChar, 50).Value = CustomerOrderRef
            InsertWO.Parameters.Add("@SalesOrderRef", SqlDbType.VarChar, 50).Value = SalesOrderRef
            InsertWO.Parameters.Add("@PP", SqlDbType.Int, 10).Value = 0

            InsertWO.CommandType = CommandType.StoredProcedure
            myDataAdapter.UpdateCommand = InsertWO
            ' Update calls the procedure once per Modified row, in row order, and accepts each row
            ' after its call. If the procedure reports zero affected rows for a line, the adapter
            ' raises a concurrency exception, which lands in the Catch and rolls back every line
            ' written so far.
            myDataAdapter.Update(dtRecords)
            mySQLTransaction.Commit()

        Catch ex As System.Exception
            ' Rollback undoes all lines already sent in this call, although the rows Update
            ' accepted stay Unchanged in the caller's table; a repeated call still sends them
            ' because the method re-marks every row on entry.
            mySQLTransaction.Rollback()
            Dim errorStr As String = "oeDB , Database Error 4 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            ' The caller's UserID is passed to ServerException here, unlike most other methods.
            Throw New ServerException(errorStr, ex, UserID)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Runs oe_get_quo_ids and converts its scalar to Integer. CInt of Nothing is 0, so a procedure
    ''' that returns no row yields 0 instead of an error, while a DBNull value cannot be converted
    ''' and ends as Database Error 5.
    ''' </summary>
    Public Shared Function createQuoNo(ByVal UserID As Integer, ByVal userS As String) As Integer
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)
        Dim QuoID As Integer

        Try

            mySQLConnection.Open()

            Dim createQuotationID As SqlCommand
            createQuotationID = New SqlCommand("oe_get_quo_ids", mySQLConnection)
            createQuotationID.CommandType = CommandType.StoredProcedure
            QuoID = CInt(createQuotationID.ExecuteScalar)

        Catch ex As System.Exception

            Dim errorStr As String = "oeDB , Database Error 5 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

        Return QuoID

    End Function

    ''' <summary>
    ''' Saves a quotation's lines and then its header in one transaction, with the header's
    ''' TotalValue computed here from the lines rather than taken from the caller.
    ''' </summary>
    Public Shared Sub insertQuotation(ByVal dtRecords As DataTable, ByVal AccountID As Integer, ByVal ShipMethodID As Integer, ByVal AddressID As Integer, ByVal QuotationID As Integer, ByVal QuotationName As String, ByVal StatusID As Integer, ByVal UserID As Integer, ByVal userS As String)

        ' As in InsertWO, Added rows become Unchanged and Deleted rows disappear so the loop below
        ' can mark every remaining row Modified.
        dtRecords.AcceptChanges()

        Dim TotalValue As Decimal, Item As Integer

        For Item = 0 To dtRecords.Rows.Count - 1
            ' Self-assignment marks the row Modified so Update will send it through the
            ' UpdateCommand.
            dtRecords.Rows(Item).Item("ItemNumber") = dtRecords.Rows(Item).Item("ItemNumber")
            ' Each line adds price × quantity × (1 − discount/100): UnitPrice 10, OrderQty 3 and
            ' ItemDiscount 5 add 10 × 3 × 0.95 = 28.5. The cells are read as Object and the
            ' discount factor is a Double, so the product is worked out late-bound in floating
            ' point before it lands in the Decimal total. A DBNull in any of the three cells
            ' throws here, before any connection exists, and is not wrapped in ServerException.
            TotalValue = TotalValue + dtRecords.Rows(Item).Item("UnitPrice") * dtRecords.Rows(Item).Item("OrderQty") * (1.0 - dtRecords.Rows(Item).Item("ItemDiscount") / 100.0)
        Next

        Dim myDataAdapter As New SqlDataAdapter
        Dim insertQuotationitems, insertQuotation As SqlCommand
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)

        mySQLConnection.Open()
        Dim mySQLTransaction As SqlTransaction = mySQLConnection.BeginTransaction()

        ' Lines are stored with the fixed QuotationID and SourceID 1; insertQuotationNC stores its
        ' lines with SourceID 2, and load_quote_items takes a SourceID to pick which set to read.
        insertQuotationitems = New SqlCommand("oe_quotation_itemsinsert", mySQLConnection, mySQLTransaction)
        insertQuotationitems.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50, "ItemNumber")
        insertQuotationitems.Parameters.Add("@UnitPrice", SqlDbType.Decimal, 50, "UnitPrice")
        insertQuotationitems.Parameters.Add("@OrderQty", SqlDbType.Int, 50, "OrderQty")
        insertQuotationitems.Parameters.Add("@QuotationID", SqlDbType.Int, 50).Value = QuotationID
        insertQuotationitems.Parameters.Add("@SourceID", SqlDbType.Int, 50).Value = 1
        insertQuotationitems.Parameters.Add("@OrderTypeID", SqlDbType.Int, 50, "OrderTypeID")
        insertQuotationitems.Parameters.Add("@ItemDiscount", SqlDbType.Decimal, 50, "ItemDiscount")

        insertQuotationitems.CommandType = CommandType.StoredProcedure
        myDataAdapter.UpdateCommand = insertQuotationitems
        Try
            ' Each Modified row becomes one procedure call; none of them is visible to others
            ' until the header below also succeeds and the transaction commits.
            myDataAdapter.Update(dtRecords)

        Catch ex As System.Exception
            ' This Try has no Finally, so the rollback and Close happen here; unlike most handlers
            ' it writes no log entry, and the method ends before the header command is built.
            mySQLTransaction.Rollback()
            Dim errorStr As String = "oeDB , Database Error 5A "
            mySQLConnection.Close()
            Throw New ServerException(errorStr, ex, 0)
        End Try

        ' The header runs on the same connection and transaction as the lines, so both are
        ' committed or undone together.
        insertQuotation = New SqlCommand("oe_insert_quotation", mySQLConnection, mySQLTransaction)
        insertQuotation.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID
        insertQuotation.Parameters.Add("@QuotationID", SqlDbType.Int, 10).Value = QuotationID
        insertQuotation.Parameters.Add("@ShipMethodID", SqlDbType.Int, 10).Value = ShipMethodID
        insertQuotation.Parameters.Add("@AddressID", SqlDbType.Int, 10).Value = AddressID
        insertQuotation.Parameters.Add("@QuotationName", SqlDbType.VarChar, 50).Value = QuotationName
        insertQuotation.Parameters.Add("@StatusID", SqlDbType.Int, 10).Value = StatusID
        ' TotalValue is the sum computed in the loop; for the one-line example above it is 28.5.
        insertQuotation.Parameters.Add("@TotalValue", SqlDbType.Decimal, 50).Value = TotalValue
        insertQuotation.CommandType = CommandType.StoredProcedure

        Try
            insertQuotation.ExecuteNonQuery()
            ' Commit here is the only point where the lines and the header become permanent.
            mySQLTransaction.Commit()
        Catch ex As System.Exception
            mySQLTransaction.Rollback()
            Dim errorStr As String = "oeDB , Database Error 6 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)

        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Quotation writer that takes the customer's name, contact and address as separate values
    ''' instead of an account ID. Lines carry no per-line discount or order type, and a single
    ''' discount percentage is applied to the whole total before the header row is written.
    ''' </summary>
    Public Shared Sub insertQuotationNC(ByVal dtRecords As DataTable, ByVal QuotationID As Integer, ByVal CustomerName As String, _
                                        ByVal Discount As String, ByVal ShipMethodID As Integer, ByVal eMail As String, ByVal TelNo As String, _
                                        ByVal Contact As String, ByVal AddLine1 As String, ByVal AddLine2 As String, ByVal AddLine3 As String, _
                                        ByVal AddPostCode As String, ByVal AddCountry As String, ByVal UserID As Integer, ByVal userS As String)

        ' Same preparation as insertQuotation so every row reaches Update as Modified.
        dtRecords.AcceptChanges()

        Dim TotalValue As Decimal, Item As Integer

        For Item = 0 To dtRecords.Rows.Count - 1

            dtRecords.Rows(Item).Item("ItemNumber") = dtRecords.Rows(Item).Item("ItemNumber")
            ' Gross total without any line discount: UnitPrice 20 with OrderQty 10 adds 200.
            TotalValue = TotalValue + dtRecords.Rows(Item).Item("UnitPrice") * dtRecords.Rows(Item).Item("OrderQty")

        Next

        ' Discount arrives as text and is converted with CDec; with Discount "10" a total of 200
        ' becomes 200 − (10 × 200)/100 = 180. Non-numeric text throws here, before the connection
        ' opens, and reaches the caller without a ServerException.
        TotalValue = TotalValue - (CDec(Discount) * TotalValue) / 100.0

        Dim myDataAdapter As New SqlDataAdapter
        Dim insertQuotationitems As SqlCommand
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)

        mySQLConnection.Open()
        Dim mySQLTransaction As SqlTransaction = mySQLConnection.BeginTransaction()

        insertQuotationitems = New SqlCommand("oe_quotation_itemsinsert", mySQLConnection, mySQLTransaction)
        insertQuotationitems.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50, "ItemNumber")
        insertQuotationitems.Parameters.Add("@UnitPrice", SqlDbType.Decimal, 50, "UnitPrice")
        insertQuotationitems.Parameters.Add("@OrderQty", SqlDbType.Int, 50, "OrderQty")
        insertQuotationitems.Parameters.Add("@QuotationID", SqlDbType.Int, 50).Value = QuotationID
        ' SourceID 2 marks these lines apart from those written by insertQuotation, and
        ' OrderTypeID and ItemDiscount are fixed at 0 whatever the rows' columns hold.
        insertQuotationitems.Parameters.Add("@SourceID", SqlDbType.Int, 50).Value = 2
        insertQuotationitems.Parameters.Add("@OrderTypeID", SqlDbType.Int, 50).Value = 0
        insertQuotationitems.Parameters.Add("@ItemDiscount", SqlDbType.Decimal, 50).Value = 0


        insertQuotationitems.CommandType = CommandType.StoredProcedure
        myDataAdapter.UpdateCommand = insertQuotationitems
        Try
            myDataAdapter.Update(dtRecords)

        Catch ex As System.Exception
            ' Same handling as error 5A: rollback and Close here, no log entry, and the header is
            ' never written.
            mySQLTransaction.Rollback()
            Dim errorStr As String = "oeDB , Database Error 7a "
            mySQLConnection.Close()
            Throw New ServerException(errorStr, ex, 0)
        End Try

        Dim insertQuotationNCCommand As SqlCommand
        insertQuotationNCCommand = New SqlCommand("oe_quotation_nc_insert", mySQLConnection, mySQLTransaction)
        insertQuotationNCCommand.Parameters.Add("@QuotationID", SqlDbType.Int, 50).Value = QuotationID
        insertQuotationNCCommand.Parameters.Add("@CustomerName", SqlDbType.VarChar, 50).Value = CustomerName
        ' Discount is stored as the caller's original text, while TotalValue already has it
        ' applied.
        insertQuotationNCCommand.Parameters.Add("@Discount", SqlDbType.VarChar, 50).Value = Discount
        insertQuotationNCCommand.Parameters.Add("@TotalValue", SqlDbType.Decimal, 50).Value = TotalValue
        insertQuotationNCCommand.Parameters.Add("@ShipMethodID", SqlDbType.Int, 50).Value = ShipMethodID
        insertQuotationNCCommand.Parameters.Add("@email", SqlDbType.VarChar, 50).Value = eMail
        insertQuotationNCCommand.Parameters.Add("@TelNo", SqlDbType.VarChar, 50).Value = TelNo
        insertQuotationNCCommand.Parameters.Add("@Contact", SqlDbType.VarChar, 50).Value = Contact
        insertQuotationNCCommand.Parameters.Add("@AddLine1", SqlDbType.VarChar, 50).Value = AddLine1
        insertQuotationNCCommand.Parameters.Add("@AddLine2", SqlDbType.VarChar, 50).Value = AddLine2
        insertQuotationNCCommand.Parameters.Add("@AddLine3", SqlDbType.VarChar, 50).Value = AddLine3
        insertQuotationNCCommand.Parameters.Add("@AddPostCode", SqlDbType.VarChar, 50).Value = AddPostCode
        insertQuotationNCCommand.Parameters.Add("@AddCountry", SqlDbType.VarChar, 50).Value = AddCountry

        insertQuotationNCCommand.CommandType = CommandType.StoredProcedure

        Try
            insertQuotationNCCommand.ExecuteNonQuery()
            ' Lines and customer header become permanent together at this commit.
            mySQLTransaction.Commit()
        Catch ex As System.Exception
            mySQLTransaction.Rollback()
            Dim errorStr As String = "oeDB , Database Error 7 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns the lines of one quotation from oe_quotation_itemsload; SourceID should match the
    ''' value stored with the lines, 1 for insertQuotation and 2 for insertQuotationNC.
    ''' </summary>
    Public Shared Function load_quote_items(ByVal QuotationID As Integer, ByVal SourceID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim load_quote_itemsCommand As SqlCommand
        Dim load_quote_itemsDA As SqlDataAdapter
        Dim load_quote_itemsDT As New DataTable
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)

        load_quote_itemsDA = New SqlDataAdapter

        load_quote_itemsCommand = New SqlCommand("oe_quotation_itemsload", mySQLConnection)
        load_quote_itemsCommand.Parameters.Add("@QuotationID", SqlDbType.Int, 50).Value = QuotationID
        load_quote_itemsCommand.Parameters.Add("@SourceID", SqlDbType.Int, 50).Value = SourceID
        load_quote_itemsCommand.CommandType = CommandType.StoredProcedure
        load_quote_itemsDA.SelectCommand = load_quote_itemsCommand

        Try
            load_quote_itemsDA.Fill(load_quote_itemsDT)
        Catch ex As System.Exception

            Dim errorStr As String = "oeDB , Database Error 8 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)

        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

        Return load_quote_itemsDT

    End Function

    ''' <summary>
    ''' Lists quotations through oe_quotation_index_load for a date range, filter, SourceID and
    ''' account; all selection and the returned columns are decided by the procedure, which receives
    ''' every value unchanged.
    ''' </summary>
    Public Shared Function load_quote_index(ByVal fromDate As Date, ByVal tillDate As Date, ByVal filterID As Integer, ByVal SourceID As Integer, ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim load_quote_indexCommand As SqlCommand
        Dim load_quote_indexDA As SqlDataAdapter
        Dim load_quote_indexDT As New DataTable
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)

        load_quote_indexDA = New SqlDataAdapter

        load_quote_indexCommand = New SqlCommand("oe_quotation_index_load", mySQLConnection)
        load_quote_indexCommand.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        load_quote_indexCommand.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate
        load_quote_indexCommand.Parameters.Add("@filterID", SqlDbType.Int, 50).Value = filterID
        load_quote_indexCommand.Parameters.Add("@SourceID", SqlDbType.Int, 50).Value = SourceID
        load_quote_indexCommand.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        load_quote_indexCommand.CommandType = CommandType.StoredProcedure
        load_quote_indexDA.SelectCommand = load_quote_indexCommand


        Try
            load_quote_indexDA.Fill(load_quote_indexDT)
        Catch ex As System.Exception

            Dim errorStr As String = "oeDB , Database Error 9 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)

        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

        Return load_quote_indexDT

    End Function

    ''' <summary>
    ''' Sends a quotation's name, status and Delete flag to oe_quotation_update in one call; with no
    ''' transaction here, whether its effect is all-or-nothing depends on the procedure.
    ''' </summary>
    Public Shared Sub updateQuoteName(ByVal QuotationID As Integer, ByVal QuotationName As String, ByVal StatusID As Integer, ByVal Delete As Integer, ByVal UserID As Integer, ByVal userS As String)

        Dim update_QuoteName As SqlCommand
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)

        update_QuoteName = New SqlCommand("oe_quotation_update", mySQLConnection)
        update_QuoteName.Parameters.Add("@QuotationID", SqlDbType.Int, 10).Value = QuotationID
        update_QuoteName.Parameters.Add("@QuotationName", SqlDbType.VarChar, 50).Value = QuotationName
        update_QuoteName.Parameters.Add("@StatusID", SqlDbType.Int, 10).Value = StatusID
        update_QuoteName.Parameters.Add("@Delete", SqlDbType.Int, 50).Value = Delete
        update_QuoteName.CommandType = CommandType.StoredProcedure

        Try
            ' Open is inside the Try so a connection failure is logged and wrapped as Database
            ' Error 10.
            mySQLConnection.Open()
            update_QuoteName.ExecuteNonQuery()

        Catch ex As System.Exception

            Dim errorStr As String = "oeDB , Database Error 10 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)

        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Chooses the procedure from rpttype: "all" runs oe_acknowledged_orders_load and "count" runs
    ''' oe_acknowledged_orders_load_ct, both with the account ID. The comparison is an exact string
    ''' match.
    ''' </summary>
    Public Shared Function loadAcknowledgedOrders(ByVal AccountID As Integer, ByVal rpttype As String, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim loadAcknowledgedOrdersCommand As SqlCommand
        Dim loadAcknowledgedOrdersDA As SqlDataAdapter
        Dim loadAcknowledgedOrdersDT As DataTable
        Dim mySQLConnection As SqlConnection
        Dim storedProcedureStr As String = ""

        ' Any other rpttype leaves the command text empty, so Fill throws
        ' InvalidOperationException and the caller receives Database Error 11.
        If rpttype = "all" Then
            storedProcedureStr = "oe_acknowledged_orders_load"
        ElseIf rpttype = "count" Then
            storedProcedureStr = "oe_acknowledged_orders_load_ct"
        End If

        loadAcknowledgedOrdersDT = New DataTable
        mySQLConnection = New SqlConnection(My.Settings.currentDBStr)

        loadAcknowledgedOrdersDA = New SqlDataAdapter
        loadAcknowledgedOrdersCommand = New SqlCommand(storedProcedureStr, mySQLConnection)
        loadAcknowledgedOrdersCommand.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        loadAcknowledgedOrdersCommand.CommandType = CommandType.StoredProcedure
        loadAcknowledgedOrdersDA.SelectCommand = loadAcknowledgedOrdersCommand

        Try

            loadAcknowledgedOrdersDA.Fill(loadAcknowledgedOrdersDT)
        Catch ex As System.Exception

            Dim errorStr As String = "oeDB , Database Error 11 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)

        Finally

            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

        Return loadAcknowledgedOrdersDT

    End Function

    ''' <summary>
    ''' Sends a new required date and order quantity for one work order to oe_ackOrders_update,
    ''' inside a transaction that covers only this one call and is rolled back if it fails.
    ''' </summary>
    Public Shared Sub updateAcknowledgedOrders(ByVal WorkOrderID As String, ByVal RequiredDate As DateTime, ByVal OrderQty As Integer, ByVal Units As Integer, ByVal UserID As Integer, ByVal userS As String)

        Dim updateAcknowledgedOrdersCommand As SqlCommand
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)
        ' The connection and transaction are opened before the Try, so a failure here is not
        ' logged or wrapped.
        mySQLConnection.Open()
        Dim myTransaction As SqlTransaction = mySQLConnection.BeginTransaction

        updateAcknowledgedOrdersCommand = New SqlCommand("oe_ackOrders_update", mySQLConnection, myTransaction)
        updateAcknowledgedOrdersCommand.Parameters.Add("@WorkOrderID", SqlDbType.VarChar, 50).Value = WorkOrderID
        updateAcknowledgedOrdersCommand.Parameters.Add("@RequiredDate", SqlDbType.DateTime, 50).Value = RequiredDate
        updateAcknowledgedOrdersCommand.Parameters.Add("@OrderQty", SqlDbType.Int, 50).Value = OrderQty
        updateAcknowledgedOrdersCommand.CommandType = CommandType.StoredProcedure

        Try

            updateAcknowledgedOrdersCommand.ExecuteNonQuery()
            myTransaction.Commit()
        Catch ex As System.Exception
            myTransaction.Rollback()
            Dim errorStr As String = "oeDB , Database Error 12 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)

        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Removes one work order by its string ID through oe_ackOrders_delete. The row count from
    ''' ExecuteNonQuery is not checked, so an ID that matches nothing completes without error from
    ''' this code.
    ''' </summary>
    Public Shared Sub deleteAcknowledgedOrder(ByVal WorkOrderID As String, ByVal UserID As Integer, ByVal userS As String)
        Dim deleteackOrderCommand As SqlCommand
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)

        deleteackOrderCommand = New SqlCommand("oe_ackOrders_delete", mySQLConnection)
        deleteackOrderCommand.Parameters.Add("@WorkOrderID", SqlDbType.VarChar, 50).Value = WorkOrderID

        deleteackOrderCommand.CommandType = CommandType.StoredProcedure

        Try

            mySQLConnection.Open()

            deleteackOrderCommand.ExecuteNonQuery()

        Catch ex As System.Exception

            Dim errorStr As String = "oeDB , Database Error 13 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)

        Finally

            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Sends status, last-contacted time and the Delete flag for one quotation to
    ''' oe_quotation_nc_update, the procedure family used by insertQuotationNC, in a single
    ''' non-transactional call.
    ''' </summary>
    Public Shared Sub updateQuoteStatusNC(ByVal QuotationID As Integer, ByVal StatusID As Integer, ByVal LastContacted As DateTime, ByVal Delete As Integer, ByVal UserID As Integer, ByVal userS As String)

        Dim update_quoteStatusNCCommand As SqlCommand
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)

        update_quoteStatusNCCommand = New SqlCommand("oe_quotation_nc_update", mySQLConnection)
        update_quoteStatusNCCommand.Parameters.Add("@QuotationID", SqlDbType.Int, 50).Value = QuotationID
        update_quoteStatusNCCommand.Parameters.Add("@StatusID", SqlDbType.Int, 50).Value = StatusID
        update_quoteStatusNCCommand.Parameters.Add("@LastContacted", SqlDbType.DateTime, 50).Value = LastContacted
        update_quoteStatusNCCommand.Parameters.Add("@Delete", SqlDbType.Int, 50).Value = Delete

        update_quoteStatusNCCommand.CommandType = CommandType.StoredProcedure

        Try
            mySQLConnection.Open()
            update_quoteStatusNCCommand.ExecuteNonQuery()
        Catch ex As System.Exception


            Dim errorStr As String = "oeDB , Database Error 14 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)

        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try


    End Sub

    Public Shared Sub prePaidSales(ByVal dtRecords As DataTable, ByVal dtTrn As DataTable, ByVal AccountID As Integer, _
                               ByVal AddressID As Integer, ByVal ShipMethodID As Integer, ByVal CustomerOrderRef As String, _
                               ByVal SalesOrderRef As String, ByVal datereq As Date, ByVal UserID As Integer, ByVal userS As String)


        dtRecords.AcceptChanges()
        dtTrn.AcceptChanges()
        For Item As Integer = 0 To dtRecords.Rows.Count - 1
            ' Assigning the first column to itself marks the row Modified whatever that column is
            ' called, so Update will send every row.
            dtRecords.Rows(Item).Item(0) = dtRecords.Rows(Item).Item(0)
        Next
        For Item As Integer = 0 To dtTrn.Rows.Count - 1
            ' The payment rows need the same marking, otherwise their adapter would send nothing.
            dtTrn.Rows(Item).Item(0) = dtTrn.Rows(Item).Item(0)
        Next

        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)

        ' As in InsertWO, Open and BeginTransaction failures escape unlogged because they precede
        ' the Try.
        mySQLConnection.Open()
        Dim mySQLTransaction As SqlTransaction = mySQLConnection.BeginTransaction()

        Try
            Dim myDataAdapter As New SqlDataAdapter
            Dim InsertWO As SqlCommand

            InsertWO = New SqlCommand("oe_insert_work_order", mySQLConnection, mySQLTransaction)
            InsertWO.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID
            InsertWO.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
            InsertWO.Parameters.Add("@ItemDiscount", SqlDbType.Decimal, 50, "ItemDiscount")
            InsertWO.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50, "ItemNumber")
            InsertWO.Parameters.Add("@ItemOrderTypeID", SqlDbType.Int, 10, "OrderTypeID")
            InsertWO.Parameters.Add("@ContractNo", SqlDbType.VarChar, 50, "ContractNo")
            InsertWO.Parameters.Add("@OrderQty", SqlDbType.Int, 10, "OrderQty")
            InsertWO.Parameters.Add("@UnitPrice", SqlDbType.Decimal, 50, "UnitPrice")
            InsertWO.Parameters.Add("@DateReq", SqlDbType.DateTime, 50).Value = datereq
            InsertWO.Parameters.Add("@WorkOrderID", SqlDbType.VarChar, 50, "WorkOrder")
            InsertWO.Parameters.Add("@ShipMethodID", SqlDbType.Int, 10).Value = ShipMethodID
            InsertWO.Parameters.Add("@AddressID", SqlDbType.Int, 10).Value = AddressID
            InsertWO.Parameters.Add("@Notes", SqlDbType.VarChar, 250, "Notes")
            InsertWO.Parameters.Add("@CustOrderRef", SqlDbType.VarChar, 50).Value = CustomerOrderRef
            InsertWO.Parameters.Add("@SalesOrderRef", SqlDbType.VarChar, 50).Value = SalesOrderRef
            InsertWO.Parameters.Add("@PP", SqlDbType.Int, 10).Value = 1

            InsertWO.CommandType = CommandType.StoredProcedure
            myDataAdapter.UpdateCommand = InsertWO
            ' Lines are written first; if any payment row fails afterwards, the rollback removes
            ' these lines as well.
            myDataAdapter.Update(dtRecords)


            Dim InsertTrn As SqlCommand
            Dim myDataAdapter2 As New SqlDataAdapter
            InsertTrn = New SqlCommand("oe_insert_pos_trn", mySQLConnection, mySQLTransaction)
            ' @SalesRef is the same for every payment row, while pay method, card and cheque
            ' fields, amounts and currency come from each row's columns.
            InsertTrn.Parameters.Add("@SalesRef", SqlDbType.VarChar, 50).Value = SalesOrderRef
            InsertTrn.Parameters.Add("@PayMethod", SqlDbType.VarChar, 50, "PayMethod")
            InsertTrn.Parameters.Add("@CCType", SqlDbType.VarChar, 50, "CCType")
            InsertTrn.Parameters.Add("@CCNO", SqlDbType.VarChar, 50, "CCNO")
            InsertTrn.Parameters.Add("@CName", SqlDbType.VarChar, 50, "CName")
            InsertTrn.Parameters.Add("@ValidFrom", SqlDbType.VarChar, 50, "ValidFrom")
            InsertTrn.Parameters.Add("@ValidTo", SqlDbType.VarChar, 50, "ValidTo")
            InsertTrn.Parameters.Add("@AuthNo", SqlDbType.VarChar, 50, "AuthNo")
            InsertTrn.Parameters.Add("@TotalValue", SqlDbType.Decimal, 50, "TotalValue")
            InsertTrn.Parameters.Add("@Paid", SqlDbType.Decimal, 50, "Paid")
            InsertTrn.Parameters.Add("@CHQNo", SqlDbType.VarChar, 50, "CHQNo")
            InsertTrn.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
            InsertTrn.Parameters.Add("@UserID", SqlDbType.Int, 50).Value = UserID
            InsertTrn.Parameters.Add("@CurrencyID", SqlDbType.Int, 10, "CurrencyID")
            ' Every payment row is stored with StatusID 20, whatever the table holds.
            InsertTrn.Parameters.Add("@StatusID", SqlDbType.Int, 10).Value = 20
            InsertTrn.CommandType = CommandType.StoredProcedure

            myDataAdapter2.UpdateCommand = InsertTrn
            ' A second adapter on the same connection and transaction sends each Modified payment
            ' row through oe_insert_pos_trn.
            myDataAdapter2.Update(dtTrn)

            ' Only this commit makes the lines and payments permanent together.
            mySQLTransaction.Commit()

        Catch ex As System.Exception
            mySQLTransaction.Rollback()
            Dim errorStr As String = "oeDB , Database Error 15 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Fills a DataSet rather than a DataTable, so each result set of oe_rpt_pos_trn_load arrives
    ''' as its own table, named Table, Table1 and so on in order.
    ''' </summary>
    Public Shared Function loadPrePaidTrnReport(ByVal fromDate As Date, ByVal tillDate As Date, ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet

        Dim PPCommand As SqlCommand
        Dim PPDA As SqlDataAdapter
        Dim PPDS As New DataSet
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)

        PPDA = New SqlDataAdapter

        PPCommand = New SqlCommand("oe_rpt_pos_trn_load", mySQLConnection)
        PPCommand.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        PPCommand.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate
        PPCommand.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        PPCommand.CommandType = CommandType.StoredProcedure
        PPDA.SelectCommand = PPCommand

        Try
            PPDA.Fill(PPDS)
        Catch ex As System.Exception

            Dim errorStr As String = "oeDB , Database Error 16 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)

        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

        Return PPDS

    End Function

    ''' <summary>
    ''' Issues consumed stock: for each row with a positive Used quantity it debits inventory
    ''' through inv_dc and then inserts a shipped line into ar_oe_lns. All rows run in one
    ''' transaction, so stock debits and sales lines are kept or undone together. Rows with Used of
    ''' zero or less are skipped entirely.
    ''' </summary>
    Public Shared Sub consIssue(ByVal dt As DataTable, ByVal SalesOrderRef As String, ByVal ShippingRefNo As String, ByVal AccountID As Integer, ByVal shipMethodID As Integer, ByVal tranTypeID As Integer, ByVal OrderTypeID As Integer, ByVal AddressID As Integer, ByVal UserID As Integer, ByVal userS As String)

        ' Batch run once per issued row. It reads the item's type, average value and build/buy
        ' flag from inv_in and the account's currency rate from sl_acc joined to cp_cur, then
        ' inserts the line. UnitPrice is divided by the rate (1.0 when no rate is found): 12 at
        ' rate 1.2 stores 10, and loadConsHistory multiplies back to 12. The average value goes to
        ' CostBuild when BuildBuy is 0 and to CostBuy when it is 1; an item missing from inv_in
        ' gives 0 for both and a NULL ItemTypeID.
        Dim myStrG As String = " Declare @ItemTypeID int, @AvgVal decimal (19,4),@BuildBuy int,@CurrencyID int,@ConversionRate decimal(19,4) " & _
                               " Select @ItemTypeID=ItemTypeID,@AvgVal=AvgVal,@BuildBuy=BuildBuy from inv_in where ItemNumber=@ItemNumber " & _
                               " Select @CurrencyID=c.CurrencyID, @ConversionRate=c.ConversionRate from sl_acc sl join cp_cur c on sl.CurrencyID=c.CurrencyID where sl.AccountID=@AccountID " & _
                               " Insert ar_oe_lns(SalesOrderRef, AccountID, UserID, ItemDiscount, ItemNumber, ItemOrderTypeID, ContractNo, OrderQty, UnitPrice, DateReq, " & _
                               "WorkOrderID, WorkOrderStatusID, ShipMethodID, AddressID, Notes, WorkOrderRaised, ShippingRefNo, DateShipped, CustOrderRef, " & _
                               "ShipmentCharges, WorkOrderAckDate, InvoiceNo, ConversionRate, ItemTypeID, StockLocationReference, CostBuild, " & _
                               "CostBuy, PP) " & _
                               " Values(@SalesOrderRef,@AccountID,@UserID,@ItemDiscount,@ItemNumber,@ItemOrderTypeID,@ContractNo,@Qty,@UnitPrice/isnull(@ConversionRate,1.0),getdate(),@WorkOrderID," & _
                               " 5 " & _
                               ",@ShipMethodID,@AddressID,'',getdate(),@ShippingRefNo,getdate(),@Reference,@ShipmentCharges,getdate(),'Not_Invoiced'" & _
                               ",isnull(@ConversionRate,1.0),@ItemTypeID,@LotReference,case(@BuildBuy) when 0 then @AvgVal else 0 end," & _
                               "case(@BuildBuy) when 1 then @AvgVal else 0 end,0) "

        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)
        ' The connection and transaction open before the Try, so failures here are not logged or
        ' wrapped.
        mySQLConnection.Open()
        Dim mySQLTransaction As SqlTransaction = mySQLConnection.BeginTransaction()

        Try
            Dim i As Integer

            For i = 0 To dt.Rows.Count - 1
                ' The comparison is late-bound on the cell's Object value; a row whose Used is not
                ' positive produces neither a debit nor a line.
                If dt.Rows(i).Item("Used") > 0 Then
                    ' A fresh command per row keeps each row's parameter values separate; it is
                    ' enlisted in the transaction so the debit and the insert that follows share
                    ' its outcome.
                    Dim myCmd As New SqlCommand("inv_dc", mySQLConnection, mySQLTransaction)
                    myCmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("ItemNumber")
                    ' The procedure gets LogType "Debit" with the Used quantity and the row's
                    ' Location; @Reference carries the row's WorkOrderID, the same value the
                    ' inserted line stores as WorkOrderID.
                    myCmd.Parameters.Add("@LogType", SqlDbType.VarChar, 50).Value = "Debit"
                    myCmd.Parameters.Add("@Qty", SqlDbType.Int, 10).Value = dt.Rows(i).Item("Used")
                    myCmd.Parameters.Add("@Location", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("Location")
                    myCmd.Parameters.Add("@TransactionTypeID", SqlDbType.Int, 10).Value = tranTypeID
                    myCmd.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
                    myCmd.Parameters.Add("@Reference", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("WorkOrderID")
                    myCmd.Parameters.Add("@SetOpeningValue", SqlDbType.Int, 10).Value = 0
                    myCmd.Parameters.Add("@OpeningValue", SqlDbType.Decimal, 50).Value = 0
                    myCmd.CommandType = CommandType.StoredProcedure
                    myCmd.ExecuteNonQuery()

                    ' Plain-text command holding the batch above, parameterized and enlisted in
                    ' the same transaction.
                    Dim myCmd2 As New SqlCommand(myStrG, mySQLConnection, mySQLTransaction)

                    myCmd2.Parameters.Add("@SalesOrderRef", SqlDbType.VarChar, 50).Value = SalesOrderRef
                    myCmd2.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
                    myCmd2.Parameters.Add("@UserID", SqlDbType.Int, 50).Value = UserID
                    myCmd2.Parameters.Add("@ItemDiscount", SqlDbType.Decimal, 50).Value = dt.Rows(i).Item("ItemDiscount")
                    myCmd2.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("ItemNumber")
                    myCmd2.Parameters.Add("@ItemOrderTypeID", SqlDbType.Int, 50).Value = OrderTypeID
                    myCmd2.Parameters.Add("@ContractNo", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("ContractNo")
                    ' @Qty is the Used quantity, so the sales line records only what was issued,
                    ' matching the inventory debit.
                    myCmd2.Parameters.Add("@Qty", SqlDbType.Int, 50).Value = dt.Rows(i).Item("Used")
                    myCmd2.Parameters.Add("@UnitPrice", SqlDbType.Decimal, 50).Value = dt.Rows(i).Item("UnitPrice")
                    myCmd2.Parameters.Add("@WorkOrderID", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("WorkOrderID")
                    myCmd2.Parameters.Add("@ShipMethodID", SqlDbType.Int, 50).Value = shipMethodID
                    myCmd2.Parameters.Add("@AddressID", SqlDbType.Int, 50).Value = AddressID
                    myCmd2.Parameters.Add("@ShippingRefNo", SqlDbType.VarChar, 50).Value = ShippingRefNo
                    ' @Reference receives SalesOrderRef and is stored in the CustOrderRef column,
                    ' which loadConsHistory returns as Ref.
                    myCmd2.Parameters.Add("@Reference", SqlDbType.VarChar, 50).Value = SalesOrderRef
                    ' 0# is a Double literal; the parameter converts it to a Decimal zero for
                    ' ShipmentCharges.
                    myCmd2.Parameters.Add("@ShipmentCharges", SqlDbType.Decimal, 50).Value = 0#
                    myCmd2.Parameters.Add("@LotReference", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("LotReference")
                    myCmd2.CommandType = CommandType.Text
                    myCmd2.ExecuteNonQuery()
                End If
            Next

            ' Commit runs once after every row, so a failure on any row leaves no debit and no
            ' line from this call.
            mySQLTransaction.Commit()

        Catch ex As Exception
            ' Rollback reverses the debits and inserts of every row processed before the failure.
            mySQLTransaction.Rollback()
            Dim errorStr As String = "oeDB , Database Error 17 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, UserID)

        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Lists the ar_oe_lns lines of an account and order type shipped within the range, ordered by
    ''' WorkOrderID. The left join keeps lines whose item has no inv_in row, shown with description
    ''' 'n.a.'. UnitPrice is multiplied by the stored ConversionRate to undo the division done by
    ''' consIssue and cast to decimal(19,4).
    ''' </summary>
    Public Shared Function loadConsHistory(ByVal fromDate As Date, ByVal tillDate As Date, ByVal AccountID As Integer, ByVal OrderTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim myCmd As SqlCommand
        Dim myAdp As SqlDataAdapter
        Dim DT As New DataTable
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)

        myAdp = New SqlDataAdapter
        ' BETWEEN includes both ends; because consIssue writes DateShipped with getdate(), which
        ' carries the time of day, a tillDate at midnight excludes lines shipped later that same
        ' day.
        Dim myStr As String = " Select w.DateShipped as Date,w.WorkOrderID as OrderRef,w.CustOrderRef as Ref,w.ItemNumber,isnull(inv.ItemDesc,'n.a.') as Description," & _
                              "w.ContractNo,w.OrderQty as Qty,convert(decimal(19,4),w.UnitPrice*w.ConversionRate) as UnitPrice,w.StockLocationReference as LotReference,w.InvoiceNo " & _
                              " from ar_oe_lns w  " & _
                              " left join inv_in inv On w.ItemNumber=inv.ItemNumber " & _
                              " where w.DateShipped between @fromDate and @tillDate and w.AccountID=@AccountID and w.ItemOrderTypeID=@OrderTypeID " & _
                              " order by w.WorkOrderID "

        ' Values go in as typed parameters rather than being joined into the SQL text.
        myCmd = New SqlCommand(myStr, mySQLConnection)

        myCmd.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        myCmd.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate
        myCmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        myCmd.Parameters.Add("@OrderTypeID", SqlDbType.Int, 50).Value = OrderTypeID
        myCmd.CommandType = CommandType.Text
        myAdp.SelectCommand = myCmd
        Try
            myAdp.Fill(DT)
        Catch ex As System.Exception
            Dim errorStr As String = "oeDB , Database Error 18 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

        Return DT
    End Function
    ''' <summary>
    ''' Returns the cu_crm entries of an account raised within the range, newest first; the left
    ''' join keeps entries whose UserID has no us_users row, with UserName as an empty string.
    ''' </summary>
    Public Shared Function loadContactLog(ByVal fromDate As Date, ByVal tillDate As Date, ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim myCmd As SqlCommand
        Dim myAdp As SqlDataAdapter
        Dim DT As New DataTable
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)

        myAdp = New SqlDataAdapter
        ' As in loadConsHistory, BETWEEN is inclusive at both ends and DateRaised is written with
        ' getdate(), so the time of day decides whether entries on tillDate's own day are
        ' included.
        Dim myStr As String = " Select cu.TransactionID,cu.DateRaised, cu.Description,cu.Contact," & _
                              "isnull(us.UserName,'') as UserName " & _
                              " from cu_crm cu " & _
                              " left join us_users us on cu.UserID=us.UserID " & _
                              " where cu.DateRaised between @fromDate and @tillDate and cu.AccountID=@AccountID order by cu.DateRaised DESC"

        myCmd = New SqlCommand(myStr, mySQLConnection)

        myCmd.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        myCmd.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate
        myCmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        myCmd.CommandType = CommandType.Text
        myAdp.SelectCommand = myCmd
        Try
            myAdp.Fill(DT)
        Catch ex As System.Exception
            Dim errorStr As String = "oeDB , Database Error 19 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

        Return DT
    End Function
    ''' <summary>
    ''' Applies one change to the contact log chosen by DelUpdateIns: 1 deletes the entry with
    ''' TransactionID, 2 resets its DateRaised to now without changing Description or Contact, 3
    ''' inserts a new entry. The statement is run through Fill; with no result set, Fill still
    ''' executes it and DT stays empty.
    ''' </summary>
    Public Shared Sub ContactLogUpdate(ByVal TransactionID As Integer, ByVal DelUpdateIns As Integer, ByVal AccountID As Integer, ByVal Description As String, ByVal Contact As String, ByVal UserID As Integer, ByVal userS As String)
        Dim myCmd As SqlCommand
        Dim myAdp As SqlDataAdapter
        Dim DT As New DataTable
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)
        Dim myStr As String
        ' 1 delete 2 update 3 insert

        myAdp = New SqlDataAdapter
        ' Any other DelUpdateIns keeps this placeholder, which is not valid SQL, so the server
        ' rejects it and the caller receives Database Error 20.
        myStr = " @"
        If DelUpdateIns = 1 Then
            myStr = " Delete cu_crm where TransactionID=@TransactionID "
        ElseIf DelUpdateIns = 2 Then
            myStr = " Update cu_crm set DateRaised =getdate() where TransactionID=@TransactionID "
        ElseIf DelUpdateIns = 3 Then
            ' The new TransactionID is one more than the current maximum, or 1 on an empty table:
            ' with a maximum of 41 the new entry gets 42. DateRaised is set by the server.
            myStr = " Declare @ID int  " & _
                    " set @ID=isnull((Select max(TransactionID) from cu_crm),0) " & _
                    " insert cu_crm(TransactionID,AccountID,Description,Contact,UserID,DateRaised) " & _
                    " values(@ID+1,@AccountID,@Description,@Contact,@UserID,getdate())"
        End If


        myCmd = New SqlCommand(myStr, mySQLConnection)

        ' All five parameters are always added; each statement uses only some, and the server
        ' accepts declared parameters that the text never references.
        myCmd.Parameters.Add("@TransactionID", SqlDbType.Int, 50).Value = TransactionID
        myCmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        myCmd.Parameters.Add("@Description", SqlDbType.VarChar, 250).Value = Description
        myCmd.Parameters.Add("@Contact", SqlDbType.VarChar, 50).Value = Contact
        myCmd.Parameters.Add("@UserID", SqlDbType.Int, 50).Value = UserID
        myCmd.CommandType = CommandType.Text
        ' Fill needs a SelectCommand, so the change statement is assigned there even though it
        ' returns no rows.
        myAdp.SelectCommand = myCmd
        Try
            myAdp.Fill(DT)
        Catch ex As System.Exception
            Dim errorStr As String = "oeDB , Database Error 20 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try


    End Sub
    ''' <summary>
    ''' Picks one of six report procedures from what and days: "sales", "quo" or "quo_nc" selects
    ''' the family, and a negative days selects its _mth variant. For example what "quo" with days
    ''' -1 runs rpt_period_quo_mth, and with days 7 runs rpt_period_quo. days only steers this
    ''' choice and is not sent to the procedure.
    ''' </summary>
    Public Shared Function loadSalesTrends(ByVal fromDate As Date, ByVal tillDate As Date, ByVal AccountID As Integer, ByVal days As Integer, ByVal what As String, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim loadCommand As SqlCommand
        Dim loadDA As SqlDataAdapter
        Dim loadDT As DataTable
        Dim mySQLConnection As SqlConnection
        Dim storedProcedureStr As String = ""

        ' An unknown what leaves the procedure name empty, so Fill throws and the caller receives
        ' Database Error 21.
        If what = "sales" Then
            storedProcedureStr = "rpt_period_srec_load_values"
            If days < 0 Then
                storedProcedureStr = "rpt_period_srec_load_values_mth"
            End If
        ElseIf what = "quo" Then
            storedProcedureStr = "rpt_period_quo"
            If days < 0 Then
                storedProcedureStr = "rpt_period_quo_mth"
            End If
        ElseIf what = "quo_nc" Then
            storedProcedureStr = "rpt_period_quo_nc"
            If days < 0 Then
                storedProcedureStr = "rpt_period_quo_nc_mth"
            End If
        End If

        loadDT = New DataTable
        mySQLConnection = New SqlConnection(My.Settings.currentDBStr)

        loadDA = New SqlDataAdapter
        loadCommand = New SqlCommand(storedProcedureStr, mySQLConnection)
        loadCommand.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        loadCommand.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate
        ' Every variant receives the same three parameters, so all six procedures must accept
        ' fromDate, tillDate and AccountID.
        loadCommand.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        loadCommand.CommandType = CommandType.StoredProcedure
        loadDA.SelectCommand = loadCommand

        Try

            loadDA.Fill(loadDT)

        Catch ex As System.Exception

            Dim errorStr As String = "oeDB , Database Error 21 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, 0)

        Finally

            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try

        Return loadDT

    End Function
End Class
