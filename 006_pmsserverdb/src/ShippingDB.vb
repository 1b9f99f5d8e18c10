' Reads and updates shipping data for the server. Each shared method opens its own connection from
' My.Settings.currentDBStr and closes it in a Finally block, so calls share no connection or
' state. Loads fill a new DataTable through a SqlDataAdapter, and the other calls open the
' connection themselves. Errors raised inside each Try are logged through ErrorMsgWrite.WriteMsg
' and rethrown as a ServerException that wraps the original, with a numbered message. Only
' shipLines groups its writes in a transaction.
Imports System.Data.SqlClient
Imports rem_gen
Imports System.Data


Public Class ShippingDB

    ''' <summary>
    ''' Returns the rows that shipping_load gives for one sales order. ShowAllOrders is passed
    ''' through unchanged, and UserID only tags the ServerException raised on failure.
    ''' </summary>
    Public Shared Function loadShipping(ByVal SalesOrderRef As String, ByVal ShowAllOrders As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable


        Dim dt As New DataTable

        Dim cnnection As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim sqlDA As New SqlClient.SqlDataAdapter
        Dim sqlComm As New SqlClient.SqlCommand("shipping_load", cnnection)

        sqlComm.Parameters.Add("@SalesOrderRef", SqlDbType.VarChar, 50).Value = SalesOrderRef
        sqlComm.Parameters.Add("@ShowAllOrders", SqlDbType.Int, 50).Value = ShowAllOrders

        sqlComm.CommandType = CommandType.StoredProcedure
        sqlDA.SelectCommand = sqlComm

        Try
            ' Fill opens the closed connection itself and returns it to the closed state
            ' afterwards, so no explicit Open is needed here.
            sqlDA.Fill(dt)
            Return dt
        Catch ex As Exception
            Dim mess As String = "ShippingDB , Database Error 1 "
            Call ErrorMsgWrite.WriteMsg(mess, ex.Message, False)
            ' throw server exception
            Throw New ServerException(mess, ex, UserID)
        Finally
            If cnnection IsNot Nothing Then
                cnnection.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Loads sales orders for an account from shipping_salesorders_load. ForwardWindow arrives as a
    ''' choice index and is converted to a number before it is sent.
    ''' </summary>
    Public Shared Function SalesOrders(ByVal AccountID As Integer, ByVal ForwardWindow As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable


        ' Maps the index to a number: 0 gives 2, 1 gives 7, 2 gives 30 and 3 gives 365, so
        ' ForwardWindow = 2 sends @ForwardWindow = 30. Any other index leaves ForwardWindowE at
        ' its default of 0, and 0 is sent.
        Dim ForwardWindowE As Integer
        If ForwardWindow = 0 Then
            ForwardWindowE = 2
        ElseIf ForwardWindow = 1 Then
            ForwardWindowE = 7
        ElseIf ForwardWindow = 2 Then
            ForwardWindowE = 30
        ElseIf ForwardWindow = 3 Then
            ForwardWindowE = 365
        End If
        Dim dt As New DataTable
        Dim cnnection As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim sqlDA As New SqlClient.SqlDataAdapter
        Dim sqlComm As New SqlClient.SqlCommand("shipping_salesorders_load", cnnection)

        sqlComm.Parameters.Add("@AccountID", SqlDbType.VarChar, 50).Value = AccountID
        sqlComm.Parameters.Add("@ForwardWindow", SqlDbType.Int, 10).Value = ForwardWindowE

        sqlComm.CommandType = CommandType.StoredProcedure
        sqlDA.SelectCommand = sqlComm

        Try
            sqlDA.Fill(dt)
            Return dt
        Catch ex As Exception
            Dim mess As String = "ShippingDB , Database Error 2 "
            Call ErrorMsgWrite.WriteMsg(mess, ex.Message, False)
            ' throw server exception
            Throw New ServerException(mess, ex, UserID)
        Finally
            If cnnection IsNot Nothing Then
                cnnection.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Runs shipping_ref_raise for the account and returns the first column of the first row it
    ''' yields, converted to a string.
    ''' </summary>
    Public Shared Function getShippingRefNo(ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As String

        Dim cnnection As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim selectCmd As New SqlClient.SqlCommand("shipping_ref_raise", cnnection)

        selectCmd.Parameters.Add("@AccountID", SqlDbType.VarChar, 50).Value = AccountID
        selectCmd.CommandType = CommandType.StoredProcedure

        Try
            cnnection.Open()
            ' A database NULL comes back as DBNull, and its ToString gives an empty string rather
            ' than an error.
            Return selectCmd.ExecuteScalar.ToString

        Catch ex As Exception
            Dim mess As String = "ShippingDB , Database Error 3"
            Call ErrorMsgWrite.WriteMsg(mess, ex.Message, False)
            ' throw server exception
            Throw New ServerException(mess, ex, 0)

        Finally
            If cnnection IsNot Nothing Then
                cnnection.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Ships every row of dtShippingOp in one transaction, with one shipping_update call per row.
    ''' Each call takes the row's WorkOrderID, StockQty, Location and ItemNumber columns, plus
    ''' values shared by all rows. An empty table commits a transaction that made no calls.
    ''' </summary>
    Public Shared Sub shipLines(ByVal dtShippingOp As DataTable, ByVal TransactionTypeID As Integer, ByVal ShipmentCharges As String, ByVal ShippingRefNo As String, ByVal AccountID As Integer, ByVal ShipMethodID As Integer, ByVal UserID As Integer, ByVal userS As String)

        Dim rowsAffected As Integer
        Dim i As Integer

        dtShippingOp.AcceptChanges()
        Dim cnnection As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        ' Open and BeginTransaction run before the Try, so a failure in either reaches the caller
        ' without being logged or wrapped.
        cnnection.Open()
        Dim sqlTran As SqlTransaction = cnnection.BeginTransaction()
        Try
            For i = 0 To dtShippingOp.Rows.Count - 1
                ' Each command is created with sqlTran because a connection with an open
                ' transaction rejects commands that are not enlisted in it.
                Dim selectCmd As New SqlClient.SqlCommand("shipping_update", cnnection, sqlTran)

                selectCmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
                selectCmd.Parameters.Add("@WorkOrderID", SqlDbType.VarChar, 50).Value = dtShippingOp.Rows(i).Item("WorkOrderID")
                selectCmd.Parameters.Add("@ShippingRefNo", SqlDbType.VarChar, 50).Value = ShippingRefNo
                selectCmd.Parameters.Add("@ShipMethodID", SqlDbType.Int, 10).Value = ShipMethodID
                selectCmd.Parameters.Add("@ShipQty", SqlDbType.Int, 10).Value = dtShippingOp.Rows(i).Item("StockQty")
                selectCmd.Parameters.Add("@ShipmentCharges", SqlDbType.VarChar, 50).Value = ShipmentCharges
                selectCmd.Parameters.Add("@Location", SqlDbType.VarChar, 50).Value = dtShippingOp.Rows(i).Item("Location")
                selectCmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = dtShippingOp.Rows(i).Item("ItemNumber")
                selectCmd.Parameters.Add("@TransactionTypeID", SqlDbType.Int, 50).Value = TransactionTypeID
                selectCmd.Parameters.Add("@UserID", SqlDbType.Int, 50).Value = UserID
                selectCmd.CommandType = CommandType.StoredProcedure

                rowsAffected = selectCmd.ExecuteNonQuery()
                ' ExecuteNonQuery returns -1 when no affected-row count is reported. That case is
                ' treated as missing ship lines and thrown inside the Try, so the Catch rolls back
                ' and rewraps it as Error 4.
                If rowsAffected = -1 Then
                    Throw New ServerException("ShippingDB , Database Error 4  - Ship lines do not exist")
                End If
            Next
            sqlTran.Commit()
        Catch ex As Exception
            ' The rollback undoes every shipping_update call made so far, so a failure on row 3 of
            ' 5 leaves rows 1 and 2 unshipped as well.
            sqlTran.Rollback()
            Dim mess As String = "ShippingDB , Database Error 4 "
            Call ErrorMsgWrite.WriteMsg(mess, ex.Message, False)
            ' throw server exception
            Throw New ServerException(mess, ex, 0)
        Finally
            If cnnection IsNot Nothing Then
                cnnection.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Sets ShipMethodID on every oe_lns line of the sales order. A reference that matches no lines
    ''' updates nothing and raises no error.
    ''' </summary>
    Public Shared Sub updateShipMethodID(ByVal SalesOrderRef As String, ByVal ShipMethodID As Integer, ByVal UserID As Integer, ByVal userS As String)

        Dim cnnection As New SqlClient.SqlConnection(My.Settings.currentDBStr)

        Dim sqlComm As New SqlClient.SqlCommand("update oe_lns set ShipMethodID=@ShipMethodID where SalesOrderRef=@SalesOrderRef", cnnection)
        sqlComm.Parameters.Add("@SalesOrderRef", SqlDbType.VarChar, 50).Value = SalesOrderRef
        sqlComm.Parameters.Add("@ShipMethodID", SqlDbType.Int, 40).Value = ShipMethodID

        sqlComm.CommandType = CommandType.Text

        Try
            cnnection.Open()
            sqlComm.ExecuteNonQuery()

        Catch ex As Exception
            Dim mess As String = "ShippingDB , Database Error 5"
            Call ErrorMsgWrite.WriteMsg(mess, ex.Message, False)
            ' throw server exception
            Throw New ServerException(mess, ex, 0)

        Finally
            If cnnection IsNot Nothing Then
                cnnection.Close()
            End If
        End Try

    End Sub

    Public Shared Function vPick(ByVal JobNo As String, ByVal ItemNumber As String, ByVal Qty As Integer, ByVal UserID As Integer, ByVal userS As String) As Integer

        Dim cnnection As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        ' The isnull turns a missing row or a NULL Qtya into 0, so CInt always receives a number.
        ' If more than one row matches, the scalar subquery fails, and that surfaces as Error 6.
        Dim selectCmd As New SqlClient.SqlCommand("Declare @Qtya int set @Qtya=isnull((Select Qtya from inv_sa where JobNo=@JobNo and ItemNumber=@ItemNumber),0) Select @Qtya", cnnection)
        selectCmd.Parameters.Add("@JobNo", SqlDbType.VarChar, 50).Value = JobNo
        selectCmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber

        selectCmd.CommandType = CommandType.Text
        Try
            cnnection.Open()
            Return CInt(selectCmd.ExecuteScalar())
        Catch ex As Exception
            Dim mess As String = "ShippingDB , Database Error 6"
            Call ErrorMsgWrite.WriteMsg(mess, ex.Message, False)
            ' throw server exception
            Throw New ServerException(mess, ex, 0)
        Finally
            If cnnection IsNot Nothing Then
                cnnection.Close()
            End If
        End Try

    End Function
End Class
