' Reads and changes plant records in the server database: the attribute set, the full plant index,
' one plant's detail and related tables, plus insert, update and delete. Each shared method opens
' its own SqlConnection from My.Settings.currentDBStr, runs one stored procedure or inline query,
' and closes the connection in Finally, so calls share no state and need no set order. Any failure
' is written through ErrorMsgWrite.WriteMsg and rethrown as a ServerException that wraps the
' original exception with a numbered message. The integer returned by insertNewPlant is the
' PlantID that the update, delete and detail-loading methods take as their key.
Imports rem_gen
Imports System.Data.SqlClient

Public Class PlantSetUpDB

    ''' <summary>
    ''' Returns a DataSet rather than a DataTable, so each result set the command yields becomes its
    ''' own table in ds.
    ''' </summary>
    Public Shared Function loadPlantAttributes(ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim con As SqlConnection
        Dim da As SqlDataAdapter
        Dim ds As DataSet
        Dim sql As String = "plant_attributes_load"

        con = New SqlConnection(My.Settings.currentDBStr)
        ' Built from a command string and connection, the adapter creates its own SelectCommand;
        ' no CommandType is set here.
        da = New SqlDataAdapter(sql, con)
        ds = New DataSet()

        Try
            ' Fill opens the closed connection itself and closes it again, so no explicit Open is
            ' needed before it.
            da.Fill(ds)
        Catch e As Exception
            Dim msg As String = "PlantSetUpDB , DB error1 "
            ErrorMsgWrite.WriteMsg(msg, e.Message, False)
            ' Logging comes before the rethrow so the message is recorded even if the caller
            ' swallows the ServerException; e is kept as the inner exception.
            Throw New ServerException(msg, e)
        Finally
            ' The connection is closed whether Fill succeeded or threw.
            If Not (con Is Nothing) Then
                con.Close()
            End If
        End Try
        Return ds

    End Function


    Public Shared Function loadPlantIndex(ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim con As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable
        ' The left join keeps plants with no matching plant_type row; isnull turns their missing
        ' type into 'Not Known', while PlantTypeID comes from plant_description and may still be
        ' null. Rows come back ordered by PlantName.
        Dim sql As String = "Select PlantName,isnull(plant_type.PlantType,'Not Known') as PlantType,PlantID, ParentPlantID,ParentPlantName,ConsignmentStore,ConsignmentCustomer,plant_description.PlantTypeID " &
        " from plant_description  left join plant_type on plant_description.PlantTypeID = plant_type.PlantTypeID  order by PlantName"

        con = New SqlConnection(My.Settings.currentDBStr)
        dt = New DataTable()

        Try
            da = New SqlDataAdapter
            cmd = New SqlCommand(sql, con)
            cmd.CommandType = CommandType.Text
            da.SelectCommand = cmd
            ' As above, Fill handles opening the connection; a query error lands in the Catch
            ' below as Db Error 2.
            da.Fill(dt)
        Catch e As Exception
            Dim msg As String = "PlantSetUpDB , Db Error 2 "
            ErrorMsgWrite.WriteMsg(msg, e.Message, False)
            Throw New ServerException(msg, e, 0)
        Finally
            If Not (con Is Nothing) Then
                con.Close()
            End If
        End Try
        Return dt

    End Function

    ''' <summary>
    ''' Returns whatever the insert procedure yields as its first column of the first row, converted
    ''' to Integer and treated as the new plant's ID.
    ''' </summary>
    Public Shared Function insertNewPlant(ByVal PlantName As String, ByVal PlantTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As Integer
        Dim con As SqlConnection
        Dim cmd As SqlCommand
        Dim PlantID As Integer
        Dim sql As String = "plant_index_insert"

        con = New SqlConnection(My.Settings.currentDBStr)
        cmd = New SqlCommand(sql, con)
        cmd.Parameters.Add("@PlantName", SqlDbType.VarChar, 50).Value = PlantName
        cmd.Parameters.Add("@PlantTypeID", SqlDbType.Int, 10).Value = PlantTypeID

        cmd.CommandType = CommandType.StoredProcedure

        Try
            con.Open()
            ' For example, if the procedure selects 42, PlantID is 42. If it returns no rows,
            ' ExecuteScalar gives Nothing and CInt turns that into 0; a DBNull value makes CInt
            ' throw, which is caught and rethrown below.
            PlantID = CInt(cmd.ExecuteScalar())
        Catch e As Exception
            Dim msg As String = "PlantSetUpDB , DB Error 3 "
            ErrorMsgWrite.WriteMsg(msg, e.Message, False)
            Throw New ServerException(msg, e, 0)
        Finally
            If Not (con Is Nothing) Then
                con.Close()
            End If
        End Try
        Return PlantID

    End Function


    ''' <summary>
    ''' PlantName doubles as a mode switch: the value "n.a." limits the call to the consignment
    ''' customer, and any other name sends the full set of details to the update procedure.
    ''' </summary>
    Public Shared Sub updatePlantDetails(ByVal PlantID As Integer, ByVal PlantName As String, ByVal ParentPlantID As Integer,
                                         ByVal ParentPlantName As String, ByVal PlantTypeID As Integer, ByVal notes As String,
                                         ByVal labourrate As String, ByVal labourratelastupdated As Date, ByVal plantexpensesrate As String,
                                         ByVal expensesratelastupdated As Date, ByVal ConsignmentStore As Integer, ByVal ConsignmentCustomer As Integer, ByVal UserID As Integer, ByVal userS As String)
        Dim con As SqlConnection
        Dim cmd As SqlCommand
        Dim sql As String
        con = New SqlConnection(My.Settings.currentDBStr)

        ' In this branch every argument except PlantID and ConsignmentCustomer is ignored, and the
        ' change is made with inline SQL instead of the stored procedure.
        If PlantName = "n.a." Then
            sql = "update plant_description set ConsignmentCustomer=@ConsignmentCustomer where PlantID=@PlantID"
            cmd = New SqlCommand(sql, con)
            cmd.Parameters.Add("@PlantID", SqlDbType.VarChar, 50).Value = PlantID
            cmd.Parameters.Add("@ConsignmentCustomer", SqlDbType.Int, 50).Value = ConsignmentCustomer
            cmd.CommandType = CommandType.Text

            Try
                con.Open()
                cmd.ExecuteNonQuery()
            Catch e As Exception
                Dim msg As String = "PlantSetUpDB , DB Error 4 "
                ErrorMsgWrite.WriteMsg(msg, e.Message, False)
                Throw New ServerException(msg, e, 0)
            Finally
                If Not (con Is Nothing) Then
                    con.Close()
                End If
            End Try
            ' Leaving here, after the Finally has closed the connection, keeps the full update
            ' below from also running for an "n.a." call.
            Exit Sub

        End If

        ' The same connection object is reused for the full update; it was never opened on this
        ' path, so Open below starts it fresh.
        sql = "plant_details_update"
        cmd = New SqlCommand(sql, con)
        cmd.Parameters.Add("@PlantID", SqlDbType.VarChar, 50).Value = PlantID
        cmd.Parameters.Add("@PlantName", SqlDbType.VarChar, 50).Value = PlantName
        cmd.Parameters.Add("@ParentPlantID", SqlDbType.Int, 10).Value = ParentPlantID
        cmd.Parameters.Add("@ParentPlantName", SqlDbType.VarChar, 50).Value = ParentPlantName
        cmd.Parameters.Add("@PlantTypeID", SqlDbType.Int, 10).Value = PlantTypeID
        cmd.Parameters.Add("@PlantNotes", SqlDbType.VarChar, 1000).Value = notes
        cmd.Parameters.Add("@PlantLabourRate", SqlDbType.VarChar, 50).Value = labourrate
        ' The two last-updated dates are sent as DateTime values, while the rates themselves
        ' travel as strings.
        cmd.Parameters.Add("@PlantLabourRateLastUpdated", SqlDbType.DateTime, 50).Value = labourratelastupdated
        cmd.Parameters.Add("@PlantExpensesRate", SqlDbType.VarChar, 50).Value = plantexpensesrate
        cmd.Parameters.Add("@PlantExpensesRateLastUpdated", SqlDbType.DateTime, 50).Value = expensesratelastupdated

        cmd.Parameters.Add("@ConsignmentStore", SqlDbType.Int, 10).Value = ConsignmentStore

        cmd.CommandType = CommandType.StoredProcedure

        Try
            con.Open()
            cmd.ExecuteNonQuery()
        Catch e As Exception
            ' Both branches report under the same "DB Error 4" text, so the log alone does not
            ' show which statement failed.
            Dim msg As String = "PlantSetUpDB , DB Error 4 "
            ErrorMsgWrite.WriteMsg(msg, e.Message, False)
            Throw New ServerException(msg, e, 0)
        Finally
            If Not (con Is Nothing) Then
                con.Close()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Runs the delete procedure for the one PlantID; nothing is returned, and a database failure
    ''' arrives as a ServerException tagged DB Error 5.
    ''' </summary>
    Public Shared Sub deletePlant(ByVal PlantID As Integer, ByVal UserID As Integer, ByVal userS As String)
        Dim con As SqlConnection
        Dim cmd As SqlCommand
        Dim sql As String = "plant_index_delete"

        con = New SqlConnection(My.Settings.currentDBStr)
        cmd = New SqlCommand(sql, con)
        cmd.Parameters.Add("@PlantID", SqlDbType.Int, 10).Value = PlantID

        cmd.CommandType = CommandType.StoredProcedure

        Try
            con.Open()
            cmd.ExecuteNonQuery()
        Catch e As Exception
            Dim msg As String = "PlantSetUpDB , DB Error 5 "
            ErrorMsgWrite.WriteMsg(msg, e.Message, False)
            Throw New ServerException(msg, e, 0)
        Finally
            If Not (con Is Nothing) Then
                con.Close()
            End If
        End Try

    End Sub
    ''' <summary>
    ''' Returns the rows the plant_details procedure gives for PlantID; an unknown PlantID gives
    ''' whatever that procedure returns, which may be an empty table.
    ''' </summary>
    Public Shared Function loadPlantDetails(ByVal PlantID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim con As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable
        Dim sql As String = "plant_details"

        con = New SqlConnection(My.Settings.currentDBStr)
        da = New SqlDataAdapter()
        cmd = New SqlCommand(sql, con)
        cmd.Parameters.Add("@PlantID", SqlDbType.Int, 10).Value = PlantID
        cmd.CommandType = CommandType.StoredProcedure
        ' Assigning the prepared command as SelectCommand lets Fill run it with the @PlantID
        ' parameter already set.
        da.SelectCommand = cmd
        dt = New DataTable()

        Try
            da.Fill(dt)
        Catch e As Exception
            Dim msg As String = "PlantSetUpDB , DB Error 6  "
            ErrorMsgWrite.WriteMsg(msg, e.Message, False)
            Throw New ServerException(msg, e, 0)
        Finally
            If Not (con Is Nothing) Then
                con.Close()
            End If
        End Try
        Return dt

    End Function
    ''' <summary>
    ''' Same pattern as loadPlantDetails, but filled from the plant_details_oblelio_load procedure,
    ''' with errors tagged DB Error 7.
    ''' </summary>
    Public Shared Function loadPlantDetailsWorkCentres(ByVal PlantID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim con As SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dt As DataTable
        Dim sql As String = "plant_details_oblelio_load"

        con = New SqlConnection(My.Settings.currentDBStr)
        da = New SqlDataAdapter()
        cmd = New SqlCommand(sql, con)
        cmd.Parameters.Add("@PlantID", SqlDbType.Int, 10).Value = PlantID
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        dt = New DataTable()

        Try
            ' Fill opens and closes the connection itself; the Finally still closes it if Fill
            ' throws partway through.
            da.Fill(dt)
        Catch e As Exception
            Dim msg As String = "PlantSetUpDB , DB Error 7 "
            ErrorMsgWrite.WriteMsg(msg, e.Message, False)
            Throw New ServerException(msg, e, 0)
        Finally
            If Not (con Is Nothing) Then
                con.Close()
            End If
        End Try
        Return dt

    End Function

End Class
