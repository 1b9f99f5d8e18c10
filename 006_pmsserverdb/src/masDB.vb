Imports System.Data.SqlClient
Imports rem_gen
''' <summary>
''' The production plan (forecast) of stock items and the stock commitments it is planned against.
''' Each call builds its own connection from My.Settings.currentDBStr. On a database error the
''' message is written through ErrorMsgWrite and a ServerException "masDB , Database Error n" is
''' thrown.
''' </summary>
Public Class masDB

    ''' <summary>
    ''' The planned lines required between fromDate and tillDate.
    ''' </summary>
    Public Shared Function forecast(ByVal fromDate As Date, ByVal tillDate As Date, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim dt As New DataTable
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)
        ' The date range is the only filter sent. UserID is not passed to the procedure and only
        ' travels with a ServerException.
        Dim myCmd As New SqlCommand("mas_forecast_load", mySQLConnection)
        ' Both dates are passed as given. The code does not check that fromDate is not after
        ' tillDate.
        myCmd.Parameters.Add("@fromDate", SqlDbType.DateTime).Value = fromDate
        myCmd.Parameters.Add("@tillDate", SqlDbType.DateTime).Value = tillDate
        myCmd.CommandType = CommandType.StoredProcedure
        Try
            ' Fill opens the closed connection itself and closes it again when done, which is why
            ' there is no Open here. The Close in Finally then finds it already closed.
            Dim da As New SqlDataAdapter(myCmd)
            ' If no lines fall in the range, the table comes back empty rather than Nothing. Its
            ' columns are whatever the result set returns.
            da.Fill(dt)
        Catch ex As Exception
            Dim errorStr As String = "masDB , Database Error 1 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, UserID)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try
        ' Reached only when Fill succeeded, since the Catch always rethrows.
        Return dt
    End Function

    ''' <summary>
    ''' One mas_forecast_insert per row of dt (StockOrder, ItemNumber, OrderQty, DateReq), in one
    ''' transaction.
    ''' </summary>
    Public Shared Sub insert(ByVal dt As DataTable, ByVal UserID As Integer, ByVal userS As String)
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)
        Dim mySQLTransaction As SqlTransaction = Nothing
        Try
            mySQLConnection.Open()
            ' One transaction covers all rows, so a failure on any row rolls back the lines
            ' already inserted in this call. An empty table commits an empty transaction.
            mySQLTransaction = mySQLConnection.BeginTransaction()
            For i As Integer = 0 To dt.Rows.Count - 1
                ' The command must carry the open transaction, or SqlClient refuses to run it on
                ' this connection.
                Dim myCmd As New SqlCommand("mas_forecast_insert", mySQLConnection, mySQLTransaction)
                myCmd.Parameters.Add("@StockOrder", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("StockOrder")
                myCmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = dt.Rows(i).Item("ItemNumber")
                myCmd.Parameters.Add("@OrderQty", SqlDbType.Int, 10).Value = dt.Rows(i).Item("OrderQty")
                ' DateReq and the other cells are read by name. A missing column throws and rolls
                ' back the batch, and a DBNull cell is sent as SQL NULL.
                myCmd.Parameters.Add("@DateReq", SqlDbType.DateTime).Value = dt.Rows(i).Item("DateReq")
                myCmd.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
                myCmd.CommandType = CommandType.StoredProcedure
                myCmd.ExecuteNonQuery()
            Next
            ' The batch becomes permanent only here, after every row succeeded.
            mySQLTransaction.Commit()
        Catch ex As Exception
            ' The guard matters when Open failed, because no transaction exists yet at that point.
            If mySQLTransaction IsNot Nothing Then mySQLTransaction.Rollback()
            Dim errorStr As String = "masDB , Database Error 2 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, UserID)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' One mas_forecast_update per row of dt (ForeCastID, OrderQty, DateReq), in one transaction.
    ''' </summary>
    Public Shared Sub update(ByVal dt As DataTable, ByVal UserID As Integer, ByVal userS As String)
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)
        Dim mySQLTransaction As SqlTransaction = Nothing
        Try
            mySQLConnection.Open()
            mySQLTransaction = mySQLConnection.BeginTransaction()
            ' Rows are matched by ForeCastID. Only OrderQty and DateReq are sent, so StockOrder
            ' and ItemNumber of an existing line cannot be changed through this method.
            For i As Integer = 0 To dt.Rows.Count - 1
                Dim myCmd As New SqlCommand("mas_forecast_update", mySQLConnection, mySQLTransaction)
                myCmd.Parameters.Add("@ForeCastID", SqlDbType.Int, 10).Value = dt.Rows(i).Item("ForeCastID")
                myCmd.Parameters.Add("@OrderQty", SqlDbType.Int, 10).Value = dt.Rows(i).Item("OrderQty")
                myCmd.Parameters.Add("@DateReq", SqlDbType.DateTime).Value = dt.Rows(i).Item("DateReq")
                myCmd.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
                myCmd.CommandType = CommandType.StoredProcedure
                myCmd.ExecuteNonQuery()
            Next
            mySQLTransaction.Commit()
        Catch ex As Exception
            ' A failure on any row undoes the updates already made in this call. For example, if
            ' row 2 of 3 fails, row 1 keeps its old quantity and date.
            If mySQLTransaction IsNot Nothing Then mySQLTransaction.Rollback()
            Dim errorStr As String = "masDB , Database Error 3 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, UserID)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Removes one plan line by its ForeCastID with no transaction. UserID is not sent to the
    ''' procedure and only travels with a ServerException.
    ''' </summary>
    Public Shared Sub delete(ByVal ForeCastID As Integer, ByVal UserID As Integer, ByVal userS As String)
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)
        Dim myCmd As New SqlCommand("mas_forecast_delete", mySQLConnection)
        myCmd.Parameters.Add("@ForeCastID", SqlDbType.Int, 10).Value = ForeCastID
        myCmd.CommandType = CommandType.StoredProcedure
        Try
            ' A failed Open lands in the same Catch, so it is reported as Error 4 like a failed
            ' delete.
            mySQLConnection.Open()
            myCmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim errorStr As String = "masDB , Database Error 4 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, UserID)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Two tables: the item's plan by Month for the year YearID, then one row whose first column is
    ''' the item's available stock.
    ''' </summary>
    Public Shared Function forecastItem(ByVal YearID As Integer, ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim ds As New DataSet
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)
        Dim myCmd As New SqlCommand("mas_forecast_item_load", mySQLConnection)
        myCmd.Parameters.Add("@YearID", SqlDbType.Int, 10).Value = YearID
        myCmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        myCmd.CommandType = CommandType.StoredProcedure
        Try
            ' The adapter opens and closes the connection itself, as in forecast.
            Dim da As New SqlDataAdapter(myCmd)
            ' Filling a DataSet gives one DataTable per result set, named Table and Table1 by
            ' default. Callers therefore find the plan in Tables(0) and the stock row in
            ' Tables(1).
            da.Fill(ds)
        Catch ex As Exception
            Dim errorStr As String = "masDB , Database Error 5 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            Throw New ServerException(errorStr, ex, UserID)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try
        ' Reached only after a successful Fill. On failure the Catch rethrows and no partial
        ' DataSet is returned.
        Return ds
    End Function

    ''' <summary>
    ''' Stock held against what is committed to open orders, per item.
    ''' </summary>
    Public Shared Function commitmentsStock(ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim dt As New DataTable
        Dim mySQLConnection As New SqlConnection(My.Settings.currentDBStr)
        ' No parameters are sent, so the result always covers every item the procedure returns,
        ' and UserID only travels with a ServerException.
        Dim myCmd As New SqlCommand("mas_commitments_stock_load", mySQLConnection)
        myCmd.CommandType = CommandType.StoredProcedure
        Try
            Dim da As New SqlDataAdapter(myCmd)
            ' Returns an empty table when there is nothing to report.
            da.Fill(dt)
        Catch ex As Exception
            Dim errorStr As String = "masDB , Database Error 6 "
            ErrorMsgWrite.WriteMsg(errorStr, ex.Message, False)
            ' Error numbers 1 to 6 follow the order of the methods in this class, so the logged
            ' number identifies the method that failed.
            Throw New ServerException(errorStr, ex, UserID)
        Finally
            If Not mySQLConnection Is Nothing Then
                mySQLConnection.Close()
            End If
        End Try
        Return dt
    End Function

End Class
