' Wraps SQL Server access for work centres, through the oblelio tables and procedures. It covers
' attribute maintenance, the index and detail record, images, workstation assignment, utilisation
' and waiting-time data, overtime, order lines and raw-material needs. Every method is Shared and
' builds its own SqlConnection from My.Settings.currentDBStr, and every method except attributes
' closes that connection again in a Finally block, so no state is kept between calls. Reads fill a
' DataTable, or a DataSet for attributes, through a SqlDataAdapter; writes call ExecuteNonQuery,
' and insertOpIndex uses ExecuteScalar to get the new ID. Any failure inside a Try is written
' through ErrorMsgWrite.WriteMsg with a numbered message and rethrown as rem_gen.ServerException.
' The ID from insertOpIndex is the OpID that the detail, image, workstation, utilisation and
' overtime methods take.
Imports RemotingInterfaces
Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' The class has no fields, so the only input shared by all calls is the connection string setting,
''' which each call reads when it runs.
''' </summary>
Public Class WorkCentresDB

    ''' <summary>
    ''' Returns a DataSet whose tables come in batch order: two one-row placeholder tables, each
    ''' with ID 0 and the text 'dummy', then the workstation type list sorted by WorkStationType.
    ''' </summary>
    Public Shared Function attributes(ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim comm As SqlCommand
        Dim da As SqlDataAdapter
        Dim ds As DataSet
        Dim conn As SqlConnection
        Dim sql As String
        ' The three SELECT statements run as one text batch, so Fill receives three result sets.
        ' Callers that reach the tables by position depend on this order, and adding or moving a
        ' statement shifts the workstation types out of Tables(2).
        sql = "Select 0 as OOCTypeID,'dummy' as OOCType ; " & _
                 "Select 0 as OperationTypeID,'dummy' as OperationType  ; " & _
                 "Select WorkStationTypeID,WorkStationType from oblelio_ws_type order by WorkStationType;"
        conn = New SqlConnection(My.Settings.currentDBStr)
        ds = New DataSet()
        da = New SqlDataAdapter()
        comm = New SqlCommand(sql, conn)
        comm.CommandType = CommandType.Text
        da.SelectCommand = comm
        Try
            ' Fill names the tables Table, Table1 and Table2. Because the connection is still
            ' closed here, Fill opens it itself and closes it when done, which is why this method
            ' has no Finally block.
            da.Fill(ds)
        Catch ex As Exception
            Dim errstr As String = "InvBaseDB , Database Error 0.5"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            ' The original exception becomes the inner exception, with code 0. The log write comes
            ' first, so the failure is recorded even if a caller later swallows the
            ' ServerException. Callers get this one exception type for failures raised inside the
            ' Try.
            Throw New rem_gen.ServerException(errstr, ex, 0)
        End Try
        Return ds
    End Function
    ''' <summary>
    ''' The attribute row is identified by the type ID together with its name. What happens when no
    ''' row matches is decided by admin_attribute_oblelio_del.
    ''' </summary>
    Public Shared Sub attribDel(ByVal AttributeTypeID As Integer, ByVal Attribute As String, ByVal UserID As Integer, ByVal userS As String)
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim comm As New SqlCommand("admin_attribute_oblelio_del", conn)
        comm.Parameters.Add("@AttributeTypeID", SqlDbType.Int, 10).Value = AttributeTypeID
        ' A name longer than 50 characters is cut to 50 before sending, so two names that differ
        ' only after the 50th character reach the procedure as the same value.
        comm.Parameters.Add("@Attribute", SqlDbType.VarChar, 50).Value = Attribute
        comm.CommandType = CommandType.StoredProcedure
        Try
            conn.Open()
            ' The row count that ExecuteNonQuery returns is not checked here. Only an error raised
            ' by the command leads to the Catch.
            comm.ExecuteNonQuery()
        Catch ex As Exception
            Dim errstr As String = "WRCDB , Database Error 1"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            ' conn is created before the Try and never reassigned, so this check always passes.
            ' Calling Close on a connection that failed to open, or is already closed, does
            ' nothing.
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sends AttributeTypeID and Attribute, the same pair that attribDel sends, together with the
    ''' new Description, Value and Code. Description and Code are cut to 50 characters.
    ''' </summary>
    Public Shared Sub attribUpdate(ByVal AttributeTypeID As Integer, ByVal Attribute As String, ByVal Description As String, ByVal Value As Decimal, ByVal Code As String, ByVal UserID As Integer, ByVal userS As String)
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim comm As New SqlCommand("admin_attribute_oblelio_update", conn)
        comm.Parameters.Add("@AttributeTypeID", SqlDbType.Int, 10).Value = AttributeTypeID
        comm.Parameters.Add("@Attribute", SqlDbType.VarChar, 50).Value = Attribute
        comm.Parameters.Add("@Description", SqlDbType.VarChar, 50).Value = Description
        ' The 50 given as size has no effect on a Decimal parameter, and the same holds for the
        ' size given to Int parameters throughout this class.
        comm.Parameters.Add("@Value", SqlDbType.Decimal, 50).Value = Value
        comm.Parameters.Add("@Code", SqlDbType.VarChar, 50).Value = Code
        comm.CommandType = CommandType.StoredProcedure
        Try
            conn.Open()
            comm.ExecuteNonQuery()
        Catch ex As Exception
            Dim errstr As String = "WRCDB , Database Error 2"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Adds an attribute through admin_attribute_oblelio_insert. Unlike the update, Value arrives
    ''' as a string, and the optional arguments default to type 0, empty codes and a value of "0",
    ''' so a caller can pass just the name and the table.
    ''' </summary>
    Public Shared Sub attribInsert(ByVal UserID As Integer, ByVal userS As String, ByVal NewAttributeName As String, ByVal tableName As String, Optional ByVal attributetypeID As Integer = 0, Optional ByVal attributecode As String = "", Optional ByVal Value As String = "0", Optional ByVal Code As String = "")
        ' SqlClient treats a parameter whose Value is Nothing as not supplied. Turning Nothing
        ' into an empty string keeps @attributecode present in the call.
        If attributecode Is Nothing Then attributecode = ""
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim comm As New SqlCommand("admin_attribute_oblelio_insert", conn)
        comm.Parameters.Add("@attributename", SqlDbType.VarChar, 50).Value = NewAttributeName
        comm.Parameters.Add("@tablename", SqlDbType.VarChar, 50).Value = tableName
        comm.Parameters.Add("@attributetypeID", SqlDbType.Int, 10).Value = attributetypeID
        comm.Parameters.Add("@attributecode", SqlDbType.VarChar, 50).Value = attributecode
        ' The string is converted to a decimal only when the command runs. For example, "12.5" is
        ' sent as 12.5, while text that is not a number makes ExecuteNonQuery throw inside the
        ' Try, so it is logged and wrapped like a database error.
        comm.Parameters.Add("@Value", SqlDbType.Decimal, 50).Value = Value
        comm.Parameters.Add("@Code", SqlDbType.VarChar, 50).Value = Code
        comm.CommandType = CommandType.StoredProcedure
        Try
            conn.Open()
            comm.ExecuteNonQuery()
        Catch ex As Exception
            Dim errstr As String = "WRCDB , Database Error 3"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Returns every work centre row that oblelio_index_load produces. No filter is applied here.
    ''' </summary>
    Public Shared Function loadWorkCentreIndex() As DataTable
        Dim dT As New DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Try
            ' The procedure name is given as plain command text. With the default Text command
            ' type, SQL Server runs a bare procedure name at the start of a batch as an EXEC, so
            ' no parameters can be passed this way.
            Dim da As New SqlDataAdapter("oblelio_index_load", conn)
            ' Fill opens the closed connection and closes it when finished, so in the usual case
            ' the Finally below finds it already closed.
            da.Fill(dT)
        Catch ex As Exception
            Dim errstr As String = "WRCDB, Database Error 4"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
        Return dT
    End Function
    ''' <summary>
    ''' Creates a work centre and returns the ID that oblelio_insert selects as its first column of its
    ''' first row.
    ''' </summary>
    Public Shared Function insertOpIndex(ByVal OpNo As String, ByVal OpName As String, ByVal PlantID As Integer, ByVal OperationTypeID As Integer) As Integer
        Dim newOpID As Integer

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim comm As New SqlCommand("oblelio_insert", conn)
        comm.Parameters.Add("@OperationName", SqlDbType.VarChar, 50).Value = OpName
        comm.Parameters.Add("@PlantID", SqlDbType.Int, 50).Value = PlantID
        comm.Parameters.Add("@OpNo", SqlDbType.VarChar, 50).Value = OpNo
        comm.Parameters.Add("@OperationTypeID", SqlDbType.Int, 10).Value = OperationTypeID
        comm.CommandType = CommandType.StoredProcedure
        Try
            conn.Open()
            ' ExecuteScalar returns the first column of the first row. If the procedure returns no
            ' row, the result is Nothing and CInt turns it into 0. A DBNull value instead makes
            ' CInt throw, and the Catch logs and wraps that.
            newOpID = CInt(comm.ExecuteScalar)
        Catch ex As Exception
            Dim errstr As String = "WRCDB, Database Error 5"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
        Return newOpID
    End Function
    ''' <summary>
    ''' Returns what oblelio_details_load produces for one OpID. An OpID with no match leaves the
    ''' table without rows rather than raising an error.
    ''' </summary>
    Public Shared Function loadOperationDetails(ByVal OpID As Integer) As DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim comm As New SqlCommand("oblelio_details_load", conn)
        comm.Parameters.Add("@OpID", SqlDbType.Int, 10).Value = OpID
        comm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = comm
        Dim dt As New DataTable
        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim errstr As String = "WRCDB, Database Error 6"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Loads image data for one OpID. Compare loadOpIDImageIndex, which also passes a CategoryID.
    ''' </summary>
    Public Shared Function loadOperationImage(ByVal OpID As Integer) As DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim comm As New SqlCommand("oblelio_details_image_load", conn)
        comm.Parameters.Add("@OpID", SqlDbType.Int, 10).Value = OpID
        comm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = comm
        Dim dt As New DataTable
        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim errstr As String = "WRCDB, Database Error 7"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Updates only the cost fields of a detail record. The rates and the unit setup cost travel as
    ''' VarChar strings of up to 50 characters, so their numeric format is whatever the caller
    ''' sends. The two Date arguments go to the matching LastUpdated parameters.
    ''' </summary>
    Public Shared Sub updateOBLELIODetailCostData(ByVal OpID As Integer, ByVal cycletime As Integer, ByVal OpLabourRate As String, ByVal OpLabourRateLastUpdated As Date, ByVal OpExpensesRate As String, ByVal OpExpensesrateLastUpdated As Date, ByVal UnitSetUpCostStd As String)

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim comm As New SqlCommand("oblelio_details_costdetails_update", conn)
        comm.Parameters.Add("@OpID", SqlDbType.Int, 10).Value = OpID
        comm.Parameters.Add("@CycleTimeStd", SqlDbType.Int, 10).Value = cycletime
        comm.Parameters.Add("@OpLabourRate", SqlDbType.VarChar, 50).Value = OpLabourRate
        ' SQL datetime cannot hold DateTime.MinValue, which is the value of an unassigned Date.
        ' Such an argument makes the command fail at execution, and the error is logged and
        ' wrapped.
        comm.Parameters.Add("@OpLabourRateLastUpdated", SqlDbType.DateTime, 50).Value = OpLabourRateLastUpdated
        comm.Parameters.Add("@OpExpensesRate", SqlDbType.VarChar, 50).Value = OpExpensesRate
        comm.Parameters.Add("@OpExpensesRateLastUpdated", SqlDbType.DateTime, 50).Value = OpExpensesrateLastUpdated
        comm.Parameters.Add("@UnitSetUpCostStd", SqlDbType.VarChar, 50).Value = UnitSetUpCostStd
        comm.CommandType = CommandType.StoredProcedure

        Try
            conn.Open()
            comm.ExecuteNonQuery()
        Catch ex As Exception
            Dim errstr As String = "WRCDB, Database Error 8"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If


        End Try
    End Sub
    ''' <summary>
    ''' Writes the full detail record in one call. It covers the same cost fields as
    ''' updateOBLELIODetailCostData plus the index and scheduling fields.
    ''' </summary>
    Public Shared Sub updateOBLELIODetail(ByVal OpID As Integer, ByVal OpNo As String, ByVal OpName As String, ByVal PlantID As Integer, ByVal OpDesc As String, ByVal OperationTypeID As Integer, ByVal cycletime As Integer, ByVal OpLabourRate As String, ByVal OpLabourRateLastUpdated As Date, ByVal OpExpensesRate As String, ByVal OpExpensesrateLastUpdated As Date, ByVal ForwardReleasePeriod As Integer, ByVal InfiniteCapacity As Integer, ByVal UnitSetUpCostStd As String, ByVal ContFeedBatchSched As Integer)

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim comm As New SqlCommand("oblelio_details_update", conn)
        comm.Parameters.Add("@OpID", SqlDbType.Int, 10).Value = OpID
        comm.Parameters.Add("@OpNo", SqlDbType.VarChar, 50).Value = OpNo
        comm.Parameters.Add("@OpName", SqlDbType.VarChar, 50).Value = OpName
        comm.Parameters.Add("@PlantID", SqlDbType.Int, 10).Value = PlantID
        ' The description is cut to 1000 characters before sending, whereas the name and number
        ' fields are cut to 50.
        comm.Parameters.Add("@OperationDesc", SqlDbType.VarChar, 1000).Value = OpDesc
        comm.Parameters.Add("@OperationTypeID", SqlDbType.Int, 10).Value = OperationTypeID
        comm.Parameters.Add("@CycleTimeStd", SqlDbType.Int, 10).Value = cycletime
        comm.Parameters.Add("@OpLabourRate", SqlDbType.VarChar, 50).Value = OpLabourRate
        comm.Parameters.Add("@OpLabourRateLastUpdated", SqlDbType.DateTime, 50).Value = OpLabourRateLastUpdated
        comm.Parameters.Add("@OpExpensesRate", SqlDbType.VarChar, 50).Value = OpExpensesRate
        comm.Parameters.Add("@OpExpensesRateLastUpdated", SqlDbType.DateTime, 50).Value = OpExpensesrateLastUpdated
        comm.Parameters.Add("@ForwardReleasePeriod", SqlDbType.Int, 10).Value = ForwardReleasePeriod
        ' InfiniteCapacity is an Integer sent as Bit. A value of 0 goes as false, and any other
        ' value, such as 1 or -1, goes as true.
        comm.Parameters.Add("@InfiniteCapacity", SqlDbType.Bit, 10).Value = InfiniteCapacity
        comm.Parameters.Add("@UnitSetUpCostStd", SqlDbType.VarChar, 50).Value = UnitSetUpCostStd
        ' The same flag selects the utilisation procedure in loadOBLELIOUtilisationload.
        comm.Parameters.Add("@ContFeedBatchSched", SqlDbType.Int, 10).Value = ContFeedBatchSched
        comm.CommandType = CommandType.StoredProcedure

        Try
            conn.Open()
            comm.ExecuteNonQuery()
        Catch ex As Exception
            Dim errstr As String = "WRCDB, Database Error 9 "
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Removes the record whose ID insertOpIndex returned, through oblelio_index_delete. Anything
    ''' removed along with it is decided by that procedure.
    ''' </summary>
    Public Shared Sub deleteOpNo(ByVal OpID As Integer)

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim comm As New SqlCommand("oblelio_index_delete", conn)
        comm.Parameters.Add("@OpID", SqlDbType.Int, 10).Value = OpID

        comm.CommandType = CommandType.StoredProcedure

        Try
            conn.Open()
            comm.ExecuteNonQuery()

        Catch ex As Exception
            Dim errstr As String = "WRCDB, Database Error 10"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Lists the rows that oblelio_ws_loadAssigned_workstations reports for one OpID. It is a read
    ''' only, with no side effects in this method.
    ''' </summary>
    Public Shared Function loadAssignedWorkStations(ByVal OpID As Integer) As DataTable
        Dim dt As New DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim comm As New SqlCommand("oblelio_ws_loadAssigned_workstations", conn)
        comm.Parameters.Add("@OpID", SqlDbType.Int, 10).Value = OpID
        comm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = comm
        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim errstr As String = "WRCDB  , Database Error  11"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' The AssignDeassign value is passed through unchanged. Its meaning is decided by
    ''' oblelio_ws_assign_deassign_workstation.
    ''' </summary>
    Public Shared Sub AssignDeassignWorkStation(ByVal WorkStationID As Integer, ByVal OpID As Integer, ByVal AssignDeassign As Integer)
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim comm As New SqlCommand("oblelio_ws_assign_deassign_workstation", conn)
        comm.Parameters.Add("@WorkStationID", SqlDbType.Int, 10).Value = WorkStationID
        comm.Parameters.Add("@OpID", SqlDbType.Int, 10).Value = OpID
        comm.Parameters.Add("@AssignDeassign", SqlDbType.Int, 10).Value = AssignDeassign
        comm.CommandType = CommandType.StoredProcedure
        Try
            conn.Open()
            comm.ExecuteNonQuery()
        Catch ex As Exception
            Dim errstr As String = "WRCDB Database error 12"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try


    End Sub
    ''' <summary>
    ''' Returns the image index for one OpID and CategoryID. That same pair, with an ImageID added,
    ''' identifies an image in deleteOpIDImage, insertNewWorkCentreImage and updateImageCaptionText.
    ''' </summary>
    Public Shared Function loadOpIDImageIndex(ByVal OpID As Integer, ByVal CategoryID As Integer) As DataTable
        Dim dt As New DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim comm As New SqlCommand("oblelio_details_Imageindex_load", conn)
        comm.Parameters.Add("@OpID", SqlDbType.Int, 10).Value = OpID
        comm.Parameters.Add("@CategoryID", SqlDbType.Int, 10).Value = CategoryID
        comm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = comm
        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim errstr As String = "WRCDB, Database Error 13"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Returns utilisation rows for one OpID and WorkStationID between fromDate and tillDate. The
    ''' caller supplies the ContFeedBatchSched flag directly, so this method does not read it from
    ''' the stored detail record.
    ''' </summary>
    Public Shared Function loadOBLELIOUtilisationload(ByVal OpID As Integer, ByVal fromDate As Date, ByVal tillDate As Date, ByVal WorkStationID As Integer, ByVal ContFeedBatchSched As Integer) As DataTable
        Dim dt As New DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim comm As New SqlCommand()
        ' A value of 0 uses oblelio_wip_utilisation_load, and a value of 1 uses the scheduled-batch
        ' procedure. Both receive the same four parameters.
        If ContFeedBatchSched = 0 Then
            comm.Connection = conn
            comm.CommandText = "oblelio_wip_utilisation_load"
        ElseIf ContFeedBatchSched = 1 Then
            comm.Connection = conn
            comm.CommandText = "oblelio_wip_scheduledbatch_utilisation_load"
        End If
        ' Parameters are added after the branch, so any parameter added here is sent to both
        ' procedures and must be accepted by each.
        comm.Parameters.Add("@OpID", SqlDbType.Int, 10).Value = OpID
        ' The time of day in fromDate and tillDate is sent as well. Nothing here strips it to
        ' whole days.
        comm.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        comm.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate
        comm.Parameters.Add("@WorkStationID", SqlDbType.Int, 10).Value = WorkStationID

        comm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = comm
        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim errstr As String = "WRCDB, Database Error 14"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Takes the same OpID, date range and WorkStationID as loadOBLELIOUtilisationload, but has no
    ''' flag and always calls oblelio_wip_waitingtime_load.
    ''' </summary>
    Public Shared Function loadOBLELIOWaitingTimeload(ByVal OpID As Integer, ByVal fromDate As Date, ByVal tillDate As Date, ByVal WorkStationID As Integer) As DataTable
        Dim dt As New DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim comm As New SqlCommand("oblelio_wip_waitingtime_load", conn)
        comm.Parameters.Add("@OpID", SqlDbType.Int, 10).Value = OpID
        comm.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        comm.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate
        comm.Parameters.Add("@WorkStationID", SqlDbType.Int, 10).Value = WorkStationID
        comm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = comm
        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim errstr As String = "WRCDB, Database Error 15"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Identifies the image by OpID, ImageID and CategoryID. ImageID is a string, and values longer
    ''' than 50 characters are cut to 50 before sending.
    ''' </summary>
    Public Shared Sub deleteOpIDImage(ByVal OpID As Integer, ByVal ImageID As String, ByVal CategoryID As Integer)

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim comm As New SqlCommand("oblelio_details_Image_delete", conn)
        comm.Parameters.Add("@OpID", SqlDbType.Int, 10).Value = OpID
        comm.Parameters.Add("@ImageID", SqlDbType.VarChar, 50).Value = ImageID
        comm.Parameters.Add("@CategoryID", SqlDbType.Int, 10).Value = CategoryID
        comm.CommandType = CommandType.StoredProcedure

        Try
            conn.Open()
            comm.ExecuteNonQuery()
        Catch ex As Exception
            Dim errstr As String = "WRCDB Database Error 16 "
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Stores one image's bytes under OpID, CategoryID and ImageID. The fileSize argument sets the
    ''' byte size of the Binary parameter.
    ''' </summary>
    Public Shared Sub insertNewWorkCentreImage(ByVal OpID As Integer, ByVal CategoryID As Integer, ByVal ImageID As String, ByVal OpImage() As Byte, ByVal fileSize As Long)

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim comm As New SqlCommand("oblelio_details_image_insert", conn)
        comm.Parameters.Add("@OpID", SqlDbType.Int, 10).Value = OpID
        comm.Parameters.Add("@CategoryID", SqlDbType.Int, 10).Value = CategoryID
        comm.Parameters.Add("@ImageID", SqlDbType.VarChar, 50).Value = ImageID
        ' CInt runs before the Try, so a fileSize above Integer.MaxValue throws OverflowException
        ' straight to the caller with no log entry. Bytes past fileSize are cut: for example, a
        ' 2048-byte array with a fileSize of 1024 sends only its first 1024 bytes.
        comm.Parameters.Add("@OpImage", SqlDbType.Binary, CInt(fileSize)).Value = OpImage
        comm.CommandType = CommandType.StoredProcedure
        Try
            conn.Open()
            comm.ExecuteNonQuery()
        Catch ex As Exception
            Dim errstr As String = "WRCDB Database Error 17"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If

        End Try


    End Sub

    ''' <summary>
    ''' Sets the caption of the image identified by OpID, ImageID and CategoryID, the same key that
    ''' deleteOpIDImage uses.
    ''' </summary>
    Public Shared Sub updateImageCaptionText(ByVal OpID As Integer, ByVal CategoryID As Integer, ByVal ImageID As String, ByVal captiontext As String)

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim comm As New SqlCommand("oblelio_details_caption_update", conn)
        comm.Parameters.Add("@OpID", SqlDbType.Int, 10).Value = OpID
        comm.Parameters.Add("@ImageID", SqlDbType.VarChar, 50).Value = ImageID
        comm.Parameters.Add("@CategoryID", SqlDbType.Int, 10).Value = CategoryID
        ' Captions longer than 2500 characters are cut to 2500 before sending.
        comm.Parameters.Add("@CaptionText", SqlDbType.VarChar, 2500).Value = captiontext
        comm.CommandType = CommandType.StoredProcedure
        Try
            conn.Open()
            comm.ExecuteNonQuery()
        Catch ex As Exception
            Dim errstr As String = "WRCDB Database Error 18 "
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Returns overtime rows for a plant, shift and OpID, with fromDate as the only date argument.
    ''' Any date range beyond that one value is decided by oblelio_overtime_graph_load.
    ''' </summary>
    Public Shared Function OverTimeLoad(ByVal PlantID As Integer, ByVal ShiftName As String, ByVal fromDate As Date, ByVal OpID As Integer) As DataTable
        Dim dt As New DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim comm As New SqlCommand("oblelio_overtime_graph_load", conn)
        comm.Parameters.Add("@PlantID", SqlDbType.Int, 10).Value = PlantID
        comm.Parameters.Add("@ShiftName", SqlDbType.VarChar, 50).Value = ShiftName
        comm.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        comm.Parameters.Add("@OpID", SqlDbType.Int, 10).Value = OpID
        comm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = comm
        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim errstr As String = "WRCDB Database Error 19 "
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Writes one overtime entry keyed by OpID, PlantID, ShiftName, YearID and DayID, together with
    ''' the overtime amount, its ratio and the UserID.
    ''' </summary>
    Public Shared Sub OverTimeInsert(ByVal OpID As Integer, ByVal PlantID As Integer, ByVal ShiftName As String, ByVal yearID As Integer, ByVal dayID As Integer, ByVal OverTime As Integer, ByVal OverTimeRatio As Decimal, ByVal UserID As Integer)
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim comm As New SqlCommand("oblelio_overtime_insert", conn)
        comm.Parameters.Add("@OpID", SqlDbType.Int, 10).Value = OpID
        comm.Parameters.Add("@PlantID", SqlDbType.Int, 10).Value = PlantID
        comm.Parameters.Add("@ShiftName", SqlDbType.VarChar, 50).Value = ShiftName
        comm.Parameters.Add("@YearID", SqlDbType.Int, 10).Value = yearID
        comm.Parameters.Add("@DayID", SqlDbType.Int, 10).Value = dayID
        comm.Parameters.Add("@OverTime", SqlDbType.Int, 10).Value = OverTime
        comm.Parameters.Add("@OverTimeRatio", SqlDbType.Decimal, 10).Value = OverTimeRatio
        comm.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
        comm.CommandType = CommandType.StoredProcedure

        Try
            conn.Open()
            comm.ExecuteNonQuery()
        Catch ex As Exception
            Dim errstr As String = "WRCDB, Database Error 20"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same five key parameters as OverTimeInsert, without the amount, ratio or user. A
    ''' caller must therefore pass the same ShiftName text and YearID and DayID numbers that were
    ''' used on insert.
    ''' </summary>
    Public Shared Sub OverTimeDelete(ByVal OpID As Integer, ByVal PlantID As Integer, ByVal ShiftName As String, ByVal YearID As Integer, ByVal DayID As Integer)


        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim comm As New SqlCommand("oblelio_overtime_delete", conn)
        comm.Parameters.Add("@OpID", SqlDbType.Int, 10).Value = OpID
        comm.Parameters.Add("@PlantID", SqlDbType.Int, 10).Value = PlantID
        comm.Parameters.Add("@ShiftName", SqlDbType.VarChar, 50).Value = ShiftName
        comm.Parameters.Add("@YearID", SqlDbType.Int, 10).Value = YearID
        comm.Parameters.Add("@DayID", SqlDbType.Int, 10).Value = DayID
        comm.CommandType = CommandType.StoredProcedure

        Try
            conn.Open()
            comm.ExecuteNonQuery()
        Catch ex As Exception
            Dim errstr As String = "WRCDB, Database Error 21 "
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' OrderLoaded and ForwardWindow are the only values sent to oblelio_orderlines_load.
    ''' </summary>
    Public Shared Function loadOrderLines(ByVal OrderLoaded As Integer, ByVal ForwardWindow As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim comm As New SqlCommand("oblelio_orderlines_load", conn)
        comm.Parameters.Add("@OrderLoaded", SqlDbType.Int, 50).Value = OrderLoaded
        comm.Parameters.Add("@ForwardWindow", SqlDbType.Int, 50).Value = ForwardWindow
        comm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = comm
        Dim dt As New DataTable
        Try
            ' When the procedure returns no rows, Fill leaves the table empty. An empty result
            ' comes back as a normal return, not as an error.
            da.Fill(dt)
        Catch ex As Exception

            Dim errstr As String = "WRCDB, Database Error 22 "
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try

        Return dt
    End Function
    ''' <summary>
    ''' Loads the raw-material needs for an item and order quantity from oblelio_wip_rawmat_load.
    ''' </summary>
    Public Shared Function loadWorkOrderSubAssembly(ByVal ItemNumber As String, OrderQty As Integer,
                                ByVal UserID As Integer, ByVal UserS As String) As DataTable
        Dim dt As New DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim comm As New SqlCommand("oblelio_wip_rawmat_load", conn)
        ' ItemNumber is cut to 50 characters before sending. OrderQty is sent as an Int alongside
        ' it.
        comm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        comm.Parameters.Add("@OrderQty", SqlDbType.Int, 10).Value = OrderQty
        comm.CommandType = CommandType.StoredProcedure
        da.SelectCommand = comm
        Try
            ' As elsewhere, Fill opens and closes the connection itself, and the Finally below
            ' only closes it again if it is still open.
            da.Fill(dt)
        Catch ex As Exception
            Dim errstr As String = "WorkCentre_WIP_DB  , Database Error 2"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New rem_gen.ServerException(errstr, ex, 0)
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try
        Return dt
    End Function
End Class
