' Reads and changes the store locations held for inventory items, each call opening its own
' connection from My.Settings.currentDBStr, running one stored procedure or SQL batch, and closing
' it again. The read methods return DataTables, and getLocationIndex routes a request either to a
' text search or to stepping from a given location. insertLocation adds several locations in one
' transaction and can also recalculate the item's average value, while the other writes change or
' delete a single location. Failures are logged with a numbered message and rethrown as
' ServerException, and no state is kept between calls.
Imports System.Data
Imports System.Data.SqlClient
Imports rem_gen

Public Class StorDB
    ''' <summary>
    ''' Passes the item and location to inv_loc_verifyLocation and returns whatever rows it yields;
    ''' this method adds no check of its own on the result.
    ''' </summary>
    Public Shared Function verifyLocation(ByVal ItemNumber As String, ByVal Location As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        'check for a valid location against the item being selected
        Dim dtLocations As New System.Data.DataTable
        Dim dbConn As New System.Data.SqlClient.SqlConnection(My.Settings.currentDBStr)
        Try

            Dim command As SqlCommand
            Dim da As New SqlDataAdapter
            command = New SqlCommand("inv_loc_verifyLocation", dbConn)

            command.Parameters.Add("@Location", SqlDbType.VarChar, 50).Value = Location
            command.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber

            command.CommandType = CommandType.StoredProcedure
            da.SelectCommand = command
            ' Fill opens the still-closed connection itself and closes it when done, so no
            ' explicit Open is needed here.
            da.Fill(dtLocations)

        Catch ex As Exception
            ' Each method uses its own error number (1 to 8), so the logged text shows which call
            ' failed.
            Dim msg As String = "StorDB , Database Error 1"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            ' dbConn is created before the Try, so this test always passes; Close on an already
            ' closed connection does nothing.
            If Not dbConn Is Nothing Then
                dbConn.Close()

            End If
        End Try
        Return dtLocations

    End Function

    ''' <summary>
    ''' Runs inv_locindex_str with the search text and findWhat; how findWhat narrows the search is
    ''' decided by the procedure.
    ''' </summary>
    Public Shared Function strLocation(ByVal ItemNumber As String, ByVal SearchString As String, ByVal findWhat As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim dtLocations As New System.Data.DataTable
        Dim dbConn As New System.Data.SqlClient.SqlConnection(My.Settings.currentDBStr)
        Try

            Dim command As SqlCommand
            Dim da As New SqlDataAdapter
            command = New SqlCommand("inv_locindex_str", dbConn)
            command.Parameters.Add("@SearchString", SqlDbType.VarChar, 50).Value = SearchString
            command.Parameters.Add("@findWhat", SqlDbType.VarChar, 50).Value = findWhat
            command.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber

            command.CommandType = CommandType.StoredProcedure
            da.SelectCommand = command
            da.Fill(dtLocations)

        Catch ex As Exception
            Dim msg As String = "StorDB , Database Error 2"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not dbConn Is Nothing Then
                dbConn.Close()

            End If
        End Try
        Return dtLocations

    End Function

    ''' <summary>
    ''' Asks inv_loc_index_next for the location next to Location in the given Direction; the
    ''' meaning of each Direction value lies in the procedure.
    ''' </summary>
    Public Shared Function indexSeamless(ByVal ItemNumber As String, ByVal Location As String, ByVal Direction As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim dtLocations As New System.Data.DataTable
        Dim dbConn As New System.Data.SqlClient.SqlConnection(My.Settings.currentDBStr)
        Try

            Dim command As SqlCommand
            Dim da As New SqlDataAdapter
            command = New SqlCommand("inv_loc_index_next", dbConn)
            command.Parameters.Add("@StoreLocation", SqlDbType.VarChar, 50).Value = Location
            command.Parameters.Add("@Direction", SqlDbType.Int, 10).Value = Direction
            command.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber

            command.CommandType = CommandType.StoredProcedure
            da.SelectCommand = command
            da.Fill(dtLocations)

        Catch ex As Exception
            Dim msg As String = "StorDB , Database Error 3"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not dbConn Is Nothing Then
                dbConn.Close()

            End If
        End Try
        Return dtLocations

    End Function

    ''' <summary>
    ''' With Search true, StartValue is the search text and Direction is ignored; with Search false,
    ''' StartValue is the starting location and findWhat is ignored.
    ''' </summary>
    Public Shared Function getLocationIndex(ByVal ItemNumber As String, ByVal Search As Boolean, ByVal StartValue As String, ByVal Direction As Integer, ByVal findWhat As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim dtLocations As DataTable
        If Search Then
            ' Copy hands back a separate table holding the same rows and schema.
            dtLocations = strLocation(ItemNumber, StartValue, findWhat, UserID, userS).Copy
            Return dtLocations
        Else
            dtLocations = indexSeamless(ItemNumber, StartValue, Direction, UserID, userS).Copy
            Return dtLocations
        End If
    End Function

    ''' <summary>
    ''' Every row of dtNewLocations becomes a new inv_sf location inside one transaction, so one
    ''' failing row rolls back all of them; an empty table commits with nothing written.
    ''' </summary>
    Public Shared Sub insertLocation(ByVal dtNewLocations As DataTable, ByVal invBuffer As Integer, ByVal UserID As Integer, ByVal userS As String)
        ' Per row: when OpeningValue > 0, the item's AvgVal is reweighted, e.g. 10 in stock at
        ' 2.00 plus CreditQty 5 at 4.00 gives (20 + 20) / 15 = 2.6667. The stock sum runs before
        ' the insert so the new row is not counted twice. If stock and CreditQty are both 0, the
        ' sum is set to 1, which keeps the divisor nonzero and leaves AvgVal unchanged. A positive
        ' CreditQty is also logged as an 'Credit' movement.
        Dim sql As String = " Declare @sumStock as integer,@AvgInvPrice decimal(19,4),@totalPrice decimal(19,4)" & vbTab &
            "If (@OpeningValue>0) Begin  Set @sumStock=isnull((Select sum(LocStock) from inv_sf where ItemNumber=@ItemNumber),0)" &
            " If (@sumStock =0 and @CreditQty=0) Begin Set @sumStock=1 End " &
            " Set @AvgInvPrice=isnull((Select AvgVal from  inv_in where ItemNumber =@ItemNumber),0)" &
            " Set @totalPrice=isnull((@AvgInvPrice*@sumStock),0)+isnull((@CreditQty*convert(decimal(19,4),@OpeningValue)),0)" &
            " set @AvgInvPrice=@totalPrice/(@sumStock+@CreditQty) " &
            " update inv_in set AvgVal= @AvgInvPrice where ItemNumber=@ItemNumber End" &
            " insert inv_sf(ItemNumber, StoreID, Location, DateRaised, LocationTypeID, invBuffer,LocStock,LastUpdated)" &
            " Values(@ItemNumber,@StoreID,@Location,getdate(),@LocationTypeID,@InvBuffer,@CreditQty,getdate())" &
            " If (@CreditQty>0) Begin Insert inv_sa_sf_mov(ItemNumber, LogType, Qty, StoreID, StoreLocation, TransactionTypeID, LocationTypeID, DateLogged, UserID, Reference)" &
            " Values(@ItemNumber,'Credit',@CreditQty,@StoreID,@Location,1,@LocationTypeID,getdate(),@UserID,'Opening credit') End"
        Dim dbConn As New System.Data.SqlClient.SqlConnection(My.Settings.currentDBStr)
        ' Open and BeginTransaction sit outside the Try, so a failure here reaches the caller as
        ' the original exception, without the log entry.
        dbConn.Open()

        Dim myTrans As SqlTransaction = dbConn.BeginTransaction
        Try
            ' AcceptChanges sets every row to Unchanged and drops rows already marked deleted.
            dtNewLocations.AcceptChanges()

            ' Assigning a column, even to its own value, marks the row Modified, so Update sends
            ' every row through UpdateCommand, which holds the insert batch.
            For I = 0 To dtNewLocations.Rows.Count - 1
                dtNewLocations.Rows(I)("ItemNumber") = dtNewLocations.Rows(I)("ItemNumber")
            Next

            Dim da As New SqlDataAdapter
            Dim command As New SqlCommand(sql, dbConn, myTrans)

            ' Parameters given a source column take their value from that column of each row as
            ' Update processes it.
            command.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50, "ItemNumber")
            command.Parameters.Add("@StoreID", SqlDbType.Int, 10, "StoreID")
            command.Parameters.Add("@Location", SqlDbType.VarChar, 50, "Location")
            command.Parameters.Add("@LocationTypeID", SqlDbType.Int, 10, "LocationTypeID")
            command.Parameters.Add("@InvBuffer", SqlDbType.Int, 10).Value = invBuffer
            command.Parameters.Add("@CreditQty", SqlDbType.Int, 50, "CreditQty")
            ' The table's UnitValue column supplies @OpeningValue.
            command.Parameters.Add("@OpeningValue", SqlDbType.Decimal, 50, "UnitValue")
            ' InvBuffer and UserID are the same for every row.
            command.Parameters.Add("@UserID", SqlDbType.Int, 50).Value = UserID
            command.CommandType = CommandType.Text

            da.UpdateCommand = command
            da.Update(dtNewLocations)
            myTrans.Commit()

        Catch ex As Exception
            ' Undoes all rows written so far in this call.
            myTrans.Rollback()
            Dim msg As String = "StorDB , Database Error 4"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not dbConn Is Nothing Then
                dbConn.Close()

            End If
        End Try
    End Sub

    ''' <summary>
    ''' Removes the item's location through inv_stores_loc_index_delete, which receives only the
    ''' location and item number.
    ''' </summary>
    Public Shared Sub deleteLocation(ByVal ItemNumber As String, ByVal ItemLocation As String, ByVal UserID As Integer, ByVal userS As String)
        Dim dbConn As New SqlConnection(My.Settings.currentDBStr)
        Dim command As New SqlCommand("inv_stores_loc_index_delete", dbConn)
        command.Parameters.Add("@StoreLocation", SqlDbType.VarChar, 50).Value = ItemLocation
        command.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber

        command.CommandType = CommandType.StoredProcedure
        Try
            dbConn.Open()
            command.ExecuteNonQuery()

        Catch ex As Exception
            Dim msg As String = "StorDB , Database Error 5"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not dbConn Is Nothing Then
                dbConn.Close()

            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the rows produced by inv_no_locations; no parameters are sent.
    ''' </summary>
    Public Shared Function NoLocations(ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim dbConn As New SqlConnection(My.Settings.currentDBStr)
        ' CommandType stays Text, and SQL Server runs a batch consisting only of a procedure name
        ' as a call to that procedure.
        Dim dad As New SqlDataAdapter("inv_no_locations", dbConn)
        Dim dt As New DataTable
        Try
            dad.Fill(dt)

        Catch ex As Exception
            Dim msg As String = "StorDB , Database Error 6"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not dbConn Is Nothing Then
                dbConn.Close()

            End If
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Sets LotReference on every inv_sf row matching both item and location; if none match,
    ''' nothing changes and no error is raised.
    ''' </summary>
    Public Shared Sub ReferenceUpdate(ByVal ItemNumber As String, ByVal Location As String, ByVal Reference As String, ByVal UserID As Integer, ByVal userS As String)
        Dim dbConn As New SqlConnection(My.Settings.currentDBStr)
        ' Unlike ReOrderUpdate, this update leaves LastUpdated unchanged.
        Dim command As New SqlCommand("update inv_sf Set LotReference=@Reference where  Location=@StoreLocation and ItemNumber=@ItemNumber", dbConn)
        command.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        command.Parameters.Add("@StoreLocation", SqlDbType.VarChar, 50).Value = Location
        command.Parameters.Add("@Reference", SqlDbType.VarChar, 100).Value = Reference

        command.CommandType = CommandType.Text
        Try
            dbConn.Open()
            command.ExecuteNonQuery()

        Catch ex As Exception
            Dim msg As String = "StorDB , Database Error 7"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not dbConn Is Nothing Then
                dbConn.Close()

            End If
        End Try
    End Sub

    ''' <summary>
    ''' Stores the reorder level and quantity for the matching item and location rows and stamps
    ''' LastUpdated with the server time.
    ''' </summary>
    Public Shared Sub ReOrderUpdate(ByVal ItemNumber As String, ByVal Location As String, ByVal ReOrderLevel As Integer, ByVal ReOrderQty As Integer, ByVal UserID As Integer, ByVal userS As String)
        Dim dbConn As New SqlConnection(My.Settings.currentDBStr)
        ' If no row matches, the update changes nothing, and since the affected-row count is not
        ' read, the caller is not told.
        Dim command As New SqlCommand("Update inv_sf Set ReOrderLevel=@ReOrderLevel, ReOrderQty=@ReOrderQty,LastUpdated=getdate() where  Location=@StoreLocation and ItemNumber=@ItemNumber", dbConn)
        command.Parameters.Add("@StoreLocation", SqlDbType.VarChar, 50).Value = Location
        command.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        command.Parameters.Add("@ReOrderLevel", SqlDbType.Int, 50).Value = ReOrderLevel
        command.Parameters.Add("@ReOrderQty", SqlDbType.Int, 50).Value = ReOrderQty
        command.CommandType = CommandType.Text
        Try
            dbConn.Open()
            command.ExecuteNonQuery()

        Catch ex As Exception
            Dim msg As String = "StorDB , Database Error 8"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not dbConn Is Nothing Then
                dbConn.Close()

            End If
        End Try
    End Sub

End Class
