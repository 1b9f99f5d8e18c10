' Data-access routines for production planning, run against work-order tables such as pro_cur and
' oe_lns. Each shared method opens its own SqlConnection from My.Settings.currentDBStr, runs one
' stored procedure or inline SQL batch, and closes the connection in Finally. Reads fill a DataSet
' or DataTable through a SqlDataAdapter. Writes call ExecuteNonQuery, most of them inside a
' SqlTransaction that commits on success and rolls back on any exception. Each failure is passed
' to WriteMsg with a numbered 'PlnUpdatesDB , Database Error n' label and rethrown as a
' ServerException wrapping the original, so the number points to the failing method; no state is
' kept between calls.
Imports System.Data.SqlClient
Imports rem_gen

Public Class PlnUpdatesDB

    ''' <summary>
    ''' Returns every result set of pln_wo_index_load as tables of one DataSet; the procedure gets
    ''' no parameters, so UserID and userS do not narrow the result.
    ''' </summary>
    Public Shared Function loadCurrentWOIndex(ByVal UserID As Integer, ByVal userS As String) As DataSet

        Dim Conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlClient.SqlDataAdapter
        Dim CMD As New SqlCommand("pln_wo_index_load", Conn)
        CMD.CommandType = CommandType.StoredProcedure
        da.SelectCommand = CMD

        Dim ds As New DataSet

        Try
            ' Fill opens the closed connection itself and closes it again when done, so no
            ' explicit Open is needed; the Close in Finally does nothing if the connection is
            ' already closed.
            da.Fill(ds)
        Catch ex As Exception
            Dim msg As String = "PlnUpdatesDB , Database Error 1 "
            Call WriteMsg(msg, ex.Message, False)
            ' The caller sees only ServerException, with the database exception kept as its inner
            ' exception and the numbered label as its message.
            Throw New ServerException(msg, ex, 0)
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
            End If
        End Try

        Return ds
    End Function

    Public Shared Function loadARwoIndex(ByVal fromDate As Date, ByVal tillDate As Date, ByVal UserID As Integer, ByVal userS As String) As DataSet

        Dim Conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlClient.SqlDataAdapter
        Dim CMD As New SqlCommand("pln_wo_arindex_load", Conn)
        ' The size argument is ignored for DateTime parameters; the date range itself is applied
        ' inside pln_wo_arindex_load.
        CMD.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        CMD.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate
        CMD.CommandType = CommandType.StoredProcedure
        da.SelectCommand = CMD

        Dim ds As New DataSet

        Try
            da.Fill(ds)
        Catch ex As Exception
            Dim msg As String = "PlnUpdatesDB , Database Error 2 "
            Call WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
            End If
        End Try

        Return ds
    End Function
    ''' <summary>
    ''' Returns one table of status rows for a work order; a WorkOrderID with no rows gives an empty
    ''' table rather than an error, since Fill raises nothing for zero rows.
    ''' </summary>
    Public Shared Function loadCurrentWOStatus(ByVal WorkOrderID As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim dt As New Data.DataTable

        Dim Conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)

        Dim da As New SqlClient.SqlDataAdapter
        Dim CMD As New SqlCommand("pln_workorderstatus_load", Conn)
        CMD.Parameters.Add("@WorkOrderID", SqlDbType.VarChar, 50).Value = WorkOrderID
        CMD.CommandType = CommandType.StoredProcedure
        da.SelectCommand = CMD


        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim msg As String = "PlnUpdatesDB , Database Error 3 "
            Call WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
            End If
        End Try


        Return dt


    End Function
    ''' <summary>
    ''' Availability is looked up by ItemNumber alone through pln_stockorder_availability, so the
    ''' rows are not limited to any one job.
    ''' </summary>
    Public Shared Function loadStockOrderAllocations(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim dt As New Data.DataTable

        Dim Conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)

        Dim da As New SqlClient.SqlDataAdapter
        Dim CMD As New SqlCommand("pln_stockorder_availability", Conn)
        CMD.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        CMD.CommandType = CommandType.StoredProcedure
        da.SelectCommand = CMD


        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim msg As String = "PlnUpdatesDB , Database Error 4 "
            Call WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
            End If
        End Try


        Return dt


    End Function
    ''' <summary>
    ''' Marks a job as reserved against a stock order in one inline batch: pro_cur gets
    ''' StockOrderX=1, OrderLoaded=1, StatusID=27 and the stock-order reference, and when the job's
    ''' SaleItem is 1 the matching oe_lns line gets the same status and text. For StockOrder 'SO12'
    ''' both AckDate columns become 'Reserved: SO12'.
    ''' </summary>
    Public Shared Sub StockOrderAllocationsupdate(ByVal JobNo As String, ByVal StockOrder As String, ByVal UserID As Integer, ByVal userS As String)
        ' If JobNo matches no pro_cur row, @SaleItem stays NULL, the IF test is false and nothing
        ' changes, with no error raised. The two UPDATEs run without an explicit transaction, so
        ' an error in the second leaves the first committed.
        Dim Cmdtxt = "Update pro_cur set StockOrderX=1,AckDate='Reserved: '+@StockOrder,PurchaseReference=@StockOrder,OrderLoaded=1,StatusID=27 where JobNo=@JobNo " & _
         " Declare @SaleItem int " & _
         " Set @SaleItem=(Select SaleItem from pro_cur where JobNo=@JobNo) " & _
         " If (@SaleItem=1)Begin " & _
         " Update oe_lns set WorkOrderAckDate='Reserved: ' +@StockOrder,WorkOrderStatusID=27 where WorkOrderID=@JobNo " & _
         " End"

        Dim Conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim CMD As New SqlCommand(Cmdtxt, Conn)


        CMD.Parameters.Add("@JobNo", SqlDbType.VarChar, 50).Value = JobNo
        CMD.Parameters.Add("@StockOrder", SqlDbType.VarChar, 50).Value = StockOrder
        CMD.CommandType = CommandType.Text

        Try
            Conn.Open()
            CMD.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "PlnUpdatesDB , Database Error 5 "
            Call WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Deletes a work-order line through pln_wo_line_delete inside a transaction, passing the
    ''' caller's UserID along with the JobNo.
    ''' </summary>
    Public Shared Sub deleteWOLine(ByVal JobNo As String, ByVal UserID As Integer, ByVal userS As String)

        Dim Conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim CMD As SqlCommand

        '#### BEGIN TRANSACTION
        Conn.Open()
        Dim trn As SqlTransaction
        ' The connection is opened and the transaction begun before the Try, so a failure at
        ' either point reaches the caller as the raw exception, not logged and not wrapped in
        ' ServerException.
        trn = Conn.BeginTransaction()

        CMD = New SqlCommand("pln_wo_line_delete", Conn, trn)
        CMD.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
        CMD.Parameters.Add("@JobNo", SqlDbType.VarChar, 50).Value = JobNo
        CMD.CommandType = CommandType.StoredProcedure

        Try
            CMD.ExecuteNonQuery()


            trn.Commit()

        Catch ex As Exception
            ' Rollback comes before logging, so the transaction is undone even if WriteMsg itself
            ' throws.
            trn.Rollback()

            Dim msg As String = "PlnUpdatesDB , Database Error 6 "
            Call WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets a line's required date through pln_line_datereq_update in a transaction; toplevel is
    ''' passed through unchanged as an int, and both WorkOrderID and JobNo go to the procedure.
    ''' </summary>
    Public Shared Sub updateLineDateReq(ByVal WorkOrderID As String, ByVal JobNo As String, ByVal NewDate As Date, ByVal toplevel As Integer, ByVal UserID As Integer, ByVal userS As String)

        Dim wipCon = New SqlClient.SqlConnection(My.Settings.currentDBStr)
        wipCon.Open()
        Dim trn As SqlTransaction
        trn = wipCon.BeginTransaction()
        Try
            Dim CMD As SqlCommand
            CMD = New SqlCommand("pln_line_datereq_update", wipCon, trn)

            CMD.Parameters.Add("@WorkOrderID", SqlDbType.VarChar, 50).Value = WorkOrderID
            CMD.Parameters.Add("@JobNo", SqlDbType.VarChar, 50).Value = JobNo
            CMD.Parameters.Add("@DateReq", SqlDbType.DateTime, 50).Value = NewDate
            CMD.Parameters.Add("@toplevel", SqlDbType.Int, 10).Value = toplevel
            CMD.CommandType = CommandType.StoredProcedure
            CMD.ExecuteNonQuery()

            trn.Commit()
        Catch ex As Exception
            trn.Rollback()
            Dim msg As String = "PlnUpdatesDB , Database Error 7 "
            Call WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If wipCon IsNot Nothing Then
                wipCon.Close()
            End If
        End Try


    End Sub
    ''' <summary>
    ''' Writes NewDate as the line's acknowledgement date through pln_line_ackdate_update; the
    ''' single call is still wrapped in a transaction that commits only after ExecuteNonQuery
    ''' returns.
    ''' </summary>
    Public Shared Sub updateLineAckDate(ByVal JobNo As String, ByVal NewDate As Date, ByVal UserID As Integer, ByVal userS As String)


        Dim wipCon = New SqlClient.SqlConnection(My.Settings.currentDBStr)
        wipCon.Open()

        Dim trn As SqlTransaction
        trn = wipCon.BeginTransaction()
        Try
            Dim CMD As SqlCommand
            CMD = New SqlCommand("pln_line_ackdate_update", wipCon, trn)
            CMD.Parameters.Add("@JobNo", SqlDbType.VarChar, 50).Value = JobNo
            CMD.Parameters.Add("@AckDate", SqlDbType.DateTime, 50).Value = NewDate
            CMD.CommandType = CommandType.StoredProcedure
            CMD.ExecuteNonQuery()

            trn.Commit()
        Catch ex As Exception
            trn.Rollback()
            Dim msg As String = "PlnUpdatesDB , Database Error 8 "
            Call WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If wipCon IsNot Nothing Then
                wipCon.Close()
            End If
        End Try


    End Sub
    ''' <summary>
    ''' Sets the given StatusID on a job through pln_line_status_update; no range check is made
    ''' here, so any integer reaches the procedure.
    ''' </summary>
    Public Shared Sub updatelineStatusUpdate(ByVal JobNo As String, ByVal StatusID As Integer, ByVal UserID As Integer, ByVal userS As String)


        Dim wipCon = New SqlClient.SqlConnection(My.Settings.currentDBStr)
        wipCon.Open()

        Dim trn As SqlTransaction
        trn = wipCon.BeginTransaction()
        Try
            Dim CMD As SqlCommand
            CMD = New SqlCommand("pln_line_status_update", wipCon, trn)
            CMD.Parameters.Add("@JobNo", SqlDbType.VarChar, 50).Value = JobNo
            CMD.Parameters.Add("@StatusID", SqlDbType.Int, 10).Value = StatusID
            CMD.CommandType = CommandType.StoredProcedure
            CMD.ExecuteNonQuery()

            trn.Commit()
        Catch ex As Exception
            trn.Rollback()
            Dim msg As String = "PlnUpdatesDB , Database Error 9 "
            Call WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If wipCon IsNot Nothing Then
                wipCon.Close()
            End If
        End Try


    End Sub
    ''' <summary>
    ''' Records the final completion of a WIP operation and, when rejects are reported, logs them.
    ''' Both commands share one transaction, so the completion and the reject log commit or roll
    ''' back together.
    ''' </summary>
    Public Shared Sub updateWipCompleteFinalUpdate(ByVal JobNo As String, ByVal ItemNumber As String, ByVal Qtycomplete As Integer, ByVal StoreLocation As String, ByVal TransactionTypeID As Integer, ByVal rjQty As Integer, ByVal rjTypeID As Integer, ByVal UserID As Integer, ByVal UserS As String)


        Dim Conn = New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Conn.Open()

        Dim trn As SqlTransaction
        trn = Conn.BeginTransaction()
        Dim CMD As SqlCommand
        Try
            CMD = New SqlCommand("oblelio_wip_opcomplete_finalupdate", Conn, trn)
            CMD.Parameters.Add("@JobNo", SqlDbType.VarChar, 50).Value = JobNo
            CMD.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
            CMD.Parameters.Add("@QR", SqlDbType.Int, 10).Value = Qtycomplete
            CMD.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
            CMD.Parameters.Add("@TransactionTypeID", SqlDbType.Int, 10).Value = TransactionTypeID

            CMD.Parameters.Add("@StoreLocation", SqlDbType.VarChar, 50).Value = StoreLocation
            ' rjQty goes to the completion procedure in every case, while rjTypeID is used only
            ' for the reject log below.
            CMD.Parameters.Add("@rjQty", SqlDbType.Int, 50).Value = rjQty

            CMD.CommandType = CommandType.StoredProcedure
            CMD.ExecuteNonQuery()

            'add to inv_rj and inv_rj_types if necessary - to integrate with purchase invoice handling

            If rjTypeID > 0 And rjQty > 0 Then

                ' The log row is written only when both rjTypeID and rjQty are positive: rjQty 3
                ' with rjTypeID 0 still reaches the completion procedure as @rjQty=3 but adds no
                ' inv_rj_log_insert row.
                Dim rj_CMD As New SqlCommand("inv_rj_log_insert", Conn, trn)
                rj_CMD.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
                rj_CMD.Parameters.Add("@TypeID", SqlDbType.Int, 50).Value = rjTypeID
                rj_CMD.Parameters.Add("@Qty", SqlDbType.Int, 50).Value = rjQty
                rj_CMD.Parameters.Add("@JobNo", SqlDbType.VarChar, 50).Value = JobNo
                rj_CMD.CommandType = CommandType.StoredProcedure
                rj_CMD.ExecuteNonQuery()


            End If
            trn.Commit()

        Catch ex As Exception
            trn.Rollback()
            Dim msg As String = "PlnUpdatesDB , Database Error 10 "
            Call WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
            End If
        End Try


    End Sub
    ''' <summary>
    ''' Adds an assembly work order under an existing WorkOrderID, with a job number built from a
    ''' fresh value from oeDB.GetWorkOrder: WorkOrderID 'W100' and a returned '57' give 'W100-57NB'.
    ''' </summary>
    Public Shared Sub AddtoAssemblyOrder(ByVal AccountID As Integer, ByVal WorkOrderID As String, ByVal ItemNumber As String, ByVal OrderQty As Integer, ByVal ParentItem As String, ByVal UserID As Integer, ByVal UserS As String)

        Dim NewJobNo As String
        ' GetWorkOrder runs before this method's connection and transaction exist, so whatever it
        ' does is not undone by the rollback below, and an error from it propagates without this
        ' method's numbered logging.
        NewJobNo = oeDB.GetWorkOrder(AccountID, UserID, UserS)
        NewJobNo = WorkOrderID & "-" & NewJobNo & "NB"

        Dim Conn = New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Conn.Open()
        Dim trn = Conn.BeginTransaction()
        Try
            Dim CMD As New SqlClient.SqlCommand("pln_add_assywo", Conn, trn)
            CMD.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
            CMD.Parameters.Add("@OrderQty", SqlDbType.Int, 10).Value = OrderQty
            CMD.Parameters.Add("@WorkOrderID", SqlDbType.VarChar, 50).Value = WorkOrderID
            CMD.Parameters.Add("@JobNo", SqlDbType.VarChar, 50).Value = NewJobNo
            CMD.Parameters.Add("@ParentItem", SqlDbType.VarChar, 50).Value = ParentItem
            CMD.CommandType = CommandType.StoredProcedure
            CMD.ExecuteNonQuery()
            trn.Commit()
        Catch ex As Exception

            trn.Rollback()
            Dim msg As String = "PlnUpdatesDB , Database Error 11 "
            Call WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)

        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Passes a work order, job, item and UseQty to pln_sa_function; all the work happens in the
    ''' procedure, and this wrapper adds only commit-or-rollback and the numbered error.
    ''' </summary>
    Public Shared Sub saFunction(ByVal WorkOrderID As String, ByVal JobNo As String, ByVal ItemNumber As String, ByVal UseQty As Integer, ByVal UserID As Integer, ByVal UserS As String)

        Dim Conn = New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Conn.Open()

        'BEGIN TRANSACTION
        Dim transaction As SqlTransaction
        transaction = Conn.BeginTransaction()
        Try

            Dim CMD As SqlCommand
            CMD = New SqlCommand("pln_sa_function", Conn, transaction)
            CMD.Parameters.Add("@WorkOrderID", SqlDbType.VarChar, 50).Value = WorkOrderID
            CMD.Parameters.Add("@JobNo", SqlDbType.VarChar, 50).Value = JobNo
            CMD.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
            CMD.Parameters.Add("@UseQty", SqlDbType.Int, 50).Value = UseQty
            CMD.CommandType = CommandType.StoredProcedure
            CMD.ExecuteNonQuery()

            transaction.Commit()

        Catch ex As Exception


            transaction.Rollback()
            Dim msg As String = "PlnUpdatesDB , Database Error 12 "
            Call WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Resets a job to an unplanned state while setting its BuildBuy value: Source 0, StatusID 1,
    ''' OrderLoaded 0, StockOrderX 0 and an empty AckDate, the reverse of the reservation flags
    ''' StockOrderAllocationsupdate writes. No transaction is used.
    ''' </summary>
    Public Shared Sub JobNoUpdateBuildBuy(ByVal JobNo As String, ByVal BuildBuy As Integer, ByVal UserID As Integer, ByVal UserS As String)
        Dim Conn As New SqlConnection(My.Settings.currentDBStr)

        Try
            ' Only the row whose JobNo matches is touched; an unknown JobNo updates zero rows and
            ' raises nothing.
            Dim cmd As New SqlCommand("Update pro_cur Set Source=0, BuildBuy=@BuildBuy,StatusID=1,OrderLoaded=0,StockOrderX=0,AckDate='' where JobNo =@JobNo", Conn)
            cmd.Parameters.Add("@JobNo", SqlDbType.VarChar, 50).Value = JobNo
            cmd.Parameters.Add("BuildBuy", SqlDbType.VarChar, 50).Value = BuildBuy
            cmd.CommandType = CommandType.Text
            Conn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "PlnUpdatesDB , Database Error 13 "
            Call WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the raw-material rows for an item from oblelio_wip_rawmat_load, with OrderQty passed
    ''' to the procedure unchanged.
    ''' </summary>
    Public Shared Function loadWorkOrderSubAssembly(ByVal ItemNumber As String, ByVal OrderQty As Integer, ByVal UserID As Integer, ByVal UserS As String) As DataTable
        Dim dt As New DataTable

        Dim Conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)

        Dim da As New SqlClient.SqlDataAdapter
        Dim CMD As New SqlCommand("oblelio_wip_rawmat_load", Conn)

        CMD.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        CMD.Parameters.Add("@OrderQty", SqlDbType.Int, 10).Value = OrderQty
        CMD.CommandType = CommandType.StoredProcedure
        da.SelectCommand = CMD


        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim msg As String = "PlnUpdatesDB , Database Error 14 "
            Call WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
            End If
        End Try


        Return dt
    End Function

    Public Shared Function loadJobNoDetails(ByVal JobNo As String, ByVal UserID As Integer, ByVal UserS As String) As DataTable
        Dim cmdText As String
        ' Left joins keep the job when its BuildBuy or StatusID has no match, with those text
        ' columns coming back NULL. The inner join on inv_in drops the job entirely when its
        ' ItemNumber has no inv_in row, giving an empty table. Source is converted to Varchar(50)
        ' so it returns as text, and PurchaseReference comes back under the name StockOrder.
        cmdText = "Select m.OrderQty,m.PurchaseReference as StockOrder,m.DateReq,p.Status,m.DateRaised," & _
        "m.AckDate,b.BuildBuy,convert(Varchar(50),m.Source) as Source,m.SaleItem,m.StatusID,m.StockOrderX,ReSetCostsOnOrderComp" & _
        " From pro_cur m " & _
        " left join inv_bb b on m.BuildBuy = b.BuildBuyID " & _
        " left join pro_st p on m.StatusID=p.StatusID " & _
        " join inv_in inv on m.ItemNumber=inv.ItemNumber " & _
        " Where m.JobNo=@JobNo"

        Dim dt As New DataTable
        Dim Conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SQLDataAdapter
        Dim cmd As New SqlCommand(cmdText, Conn)
        cmd.Parameters.Add("@JobNo", SqlDbType.VarChar, 50).Value = JobNo
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim msg As String = "PlnUpdatesDB , Database Error 15 "
            Call WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
            End If
        End Try

        Return dt
    End Function

End Class
