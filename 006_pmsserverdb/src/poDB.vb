' Data access for releasing purchase orders: shared methods read candidate order lines, delete a
' released line and write order details back to pro_cur, each opening and closing its own
' connection from My.Settings.currentDBStr. OrderLineUpdate is the batch path, pushing every row
' of a caller's DataTable through po_orderline_update in one transaction, while updatePrintedOrder
' and deleteOrderLine change a single JobNo without one. Errors are logged through WriteMsg under
' the label 'ReleasePurchaseOrdersDB , Database Error n' and rethrown as ServerException.
Imports System.Data.SqlClient
Imports rem_gen

Public Class poDB


    ''' <summary>
    ''' Returns the lines for one account, filtered by the OrderLoaded flag passed to
    ''' po_orderlines_load.
    ''' </summary>
    Public Shared Function loadOrderLines(ByVal AccountID As Integer, ByVal OrderLoaded As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim Conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlClient.SqlDataAdapter
        Dim CMD As New SqlCommand("po_orderlines_load", Conn)

        CMD.Parameters.Add("@AccountID", Data.SqlDbType.Int, 10).Value = AccountID
        CMD.Parameters.Add("@OrderLoaded", Data.SqlDbType.Int, 10).Value = OrderLoaded
        CMD.CommandType = CommandType.StoredProcedure
        da.SelectCommand = CMD

        Dim dt As New DataTable

        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim msg As String = "ReleasePurchaseOrdersDB , Database Error 1 "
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
    ''' Removes a released line through po_released_line_delete by JobNo alone; UserID is not passed
    ''' to the procedure.
    ''' </summary>
    Public Shared Sub deleteOrderLine(ByVal JobNo As String, ByVal UserID As Integer, ByVal userS As String)
        Dim Conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim CMD As New SqlCommand("po_released_line_delete", Conn)


        CMD.Parameters.Add("@JobNo", SqlDbType.VarChar, 50).Value = JobNo
        CMD.CommandType = CommandType.StoredProcedure


        Try
            Conn.Open()
            CMD.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "ReleasePurchaseOrdersDB , Database Error 2 "
            Call WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
            End If
        End Try


    End Sub
    ''' <summary>
    ''' Writes every row of dt through po_orderline_update in one transaction. Per-row values come
    ''' from the table's PurchaseOrder, OrderQty, UnitPrice and ContractNo columns, which must
    ''' exist; AckDate is fixed to 'Wait Supplier', and ship method, account, status and reference
    ''' are the same for all rows.
    ''' </summary>
    Public Shared Sub OrderLineUpdate(ByVal dt As DataTable, ByVal ShipMethodID As Integer, ByVal AccountID As Integer, ByVal Reference As String, ByVal StatusID As Integer, ByVal UserID As Integer, ByVal userS As String)
        ' AcceptChanges marks every row Unchanged, and the loop then writes each row's first
        ' column back onto itself, which sets the row to Modified. As a result, da.Update sends an
        ' update for each row whatever its earlier state; an empty table runs the loop zero times
        ' and Update sends nothing.
        dt.AcceptChanges()

        Dim i As Integer = 0
        Dim count As Integer = dt.Rows.Count - 1
        For i = 0 To count Step 1
            dt.Rows(i).Item(0) = dt.Rows(i).Item(0)
        Next
        Dim Conn As SqlConnection = New SqlConnection(My.Settings.currentDBStr)

        Conn.Open()
        Dim trn As SqlTransaction
        trn = Conn.BeginTransaction()
        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim CMD As SqlCommand = New SqlCommand("po_orderline_update", Conn, trn)
        ' Parameters given a source column name are refilled from each row in turn; the others
        ' keep the single value set here.
        CMD.Parameters.Add("@JobNo", SqlDbType.VarChar, 50, "PurchaseOrder")
        CMD.Parameters.Add("@OrderQty", SqlDbType.Int, 50, "OrderQty")
        CMD.Parameters.Add("@AckDate", SqlDbType.VarChar, 50).Value = "Wait Supplier"
        CMD.Parameters.Add("@ShipMethodID", SqlDbType.Int, 10).Value = ShipMethodID
        CMD.Parameters.Add("@UnitPricePurch", SqlDbType.Decimal, 50, "UnitPrice")
        CMD.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        CMD.Parameters.Add("@StatusID", SqlDbType.Int, 50).Value = StatusID
        CMD.Parameters.Add("@PurchaseContractNo", SqlDbType.VarChar, 50, "ContractNo")
        CMD.Parameters.Add("@PurchaseReference", SqlDbType.VarChar, 50).Value = Reference
        CMD.CommandType = CommandType.StoredProcedure
        da.UpdateCommand = CMD

        Try
            ' Update runs the UpdateCommand once per modified row; a failure on any row rolls back
            ' every row written before it.
            da.Update(dt)

            trn.Commit()
        Catch ex As Exception
            trn.Rollback()
            Dim msg As String = "ReleasePurchaseOrdersDB , Database Error 3 "
            Call WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Overwrites source, status, AckDate, contract number and quantity for one JobNo with inline
    ''' SQL and no transaction. Conn.Open sits outside the Try, so a connection failure is neither
    ''' logged nor wrapped in ServerException.
    ''' </summary>
    Public Shared Sub updatePrintedOrder(ByVal JobNo As String, ByVal OrderQty As Integer, ByVal SourceID As Integer, ByVal StatusID As Integer, ByVal AckDate As String, ByVal ContractNo As String, ByVal UserID As Integer, ByVal userS As String)
        Dim Conn As New SqlClient.SqlConnection(My.Settings.currentDBStr)

        Conn.Open()

        Dim CMD As New SqlCommand("Update pro_cur set Source=@SourceID,StatusID=@StatusID,AckDate=@AckDate,PurchaseContractNo=@ContractNo,OrderQty=@OrderQty where JobNo=@JobNo", Conn)

        CMD.Parameters.Add("@JobNo", SqlDbType.VarChar, 50).Value = JobNo
        CMD.Parameters.Add("@OrderQty", SqlDbType.Int, 50).Value = OrderQty
        CMD.Parameters.Add("@AckDate", SqlDbType.VarChar, 50).Value = AckDate
        CMD.Parameters.Add("@SourceID", SqlDbType.Int, 50).Value = SourceID
        CMD.Parameters.Add("@StatusID", SqlDbType.Int, 50).Value = StatusID
        CMD.Parameters.Add("@ContractNo", SqlDbType.VarChar, 50).Value = ContractNo
        CMD.CommandType = CommandType.Text

        Try
            CMD.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "ReleasePurchaseOrdersDB , Database Error 4 "
            Call WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Conn IsNot Nothing Then
                Conn.Close()
            End If
        End Try

    End Sub

End Class
