' Reads and writes plant equipment records. The equipment index and attribute lists come from
' stored procedures, and plant_equip_ref rows are read, deleted or have their image cleared with
' parameterised SQL text. Updates, image saves and new references go through stored procedures.
' Every method is Shared, builds a fresh SqlConnection from My.Settings.currentDBStr and closes it
' in Finally. Every failure inside a Try is wrapped in a ServerException without being written
' through ErrorMsgWrite.
Imports System.Data.SqlClient
Imports rem_gen
Public Class PlantEquipmentDB
    Public Shared Function loadEquipmentIndex(ByVal AttributeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim dt As New DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)

        Try


            Dim da As New SqlDataAdapter
            Dim cmd As New SqlCommand("plant_equip_index", conn)
            ' There is no explicit Open because SqlDataAdapter.Fill opens a closed connection and
            ' closes it after reading, so the Finally Close is only a second guard. The size of 50
            ' on an Int parameter has no effect, since Int is fixed length.
            cmd.Parameters.Add("@AttributeID", SqlDbType.Int, 50).Value = AttributeID
            cmd.CommandType = CommandType.StoredProcedure
            da.SelectCommand = cmd


            da.Fill(dt)

        Catch ex As Exception
            Dim msg As String = "PlantEquipmentDB , Database Error  - unable to load equipment index"
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try

        loadEquipmentIndex = dt
    End Function
    Public Shared Function loadEquipmentRefDetails(ByVal EquipID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim dt As New DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)

        Try


            Dim da As New SqlDataAdapter
            ' This is a text command with a bound @EquipID. Select * returns every column of
            ' plant_equip_ref, so the columns follow the table definition, and an unknown EquipID
            ' gives an empty table rather than an error.
            Dim cmd As New SqlCommand("Select * from plant_equip_ref where EquipID=@EquipID", conn)
            cmd.Parameters.Add("@EquipID", SqlDbType.Int, 50).Value = EquipID
            cmd.CommandType = CommandType.Text
            da.SelectCommand = cmd


            da.Fill(dt)

        Catch ex As Exception
            Dim msg As String = "PlantEquipmentDB , Database Error  - unable to load equipment index"
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try

        loadEquipmentRefDetails = dt
    End Function
    ''' <summary>
    ''' Sends every field of one equipment reference to plant_equip_ref_update in a single call. The
    ''' affected-row count is discarded, so a caller cannot tell from here whether any row matched
    ''' EquipID.
    ''' </summary>
    Public Shared Sub updateEquipmentDetails(ByVal EquipID As Integer, _
                                                     ByVal TagNo As String, _
                                                     ByVal TagName As String, _
                                                     ByVal Manufacturer As String, _
                                                     ByVal ContractSupplier As String, _
                                                     ByVal ContractSupplierID As Integer, _
                                                     ByVal DateInstalled As Date, _
                                                     ByVal ElapsedHrs As Integer, _
                                                     ByVal InputRange As String, _
                                                     ByVal OutputRange As String, _
                                                     ByVal AdditionalDetails As String, _
                                                     ByVal InstallCost As Decimal, _
                                                     ByVal EquipTypeID As Integer)

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As New SqlCommand("plant_equip_ref_update", conn)

        cmd.Parameters.Add("@EquipID", SqlDbType.Int, 50).Value = EquipID
        ' VarChar sizes cap what is sent: a 60-character TagNo reaches the procedure as its first
        ' 50 characters, and AdditionalDetails is capped at 1000.
        cmd.Parameters.Add("@TagNo", SqlDbType.VarChar, 50).Value = TagNo
        cmd.Parameters.Add("@TagName", SqlDbType.VarChar, 50).Value = TagName
        cmd.Parameters.Add("@Manufacturer", SqlDbType.VarChar, 50).Value = Manufacturer
        cmd.Parameters.Add("@ContractSupplier", SqlDbType.VarChar, 50).Value = ContractSupplier
        cmd.Parameters.Add("@ContractSupplierID", SqlDbType.Int, 50).Value = ContractSupplierID
        ' DateInstalled must fall within the SQL Server datetime range, which starts in 1753. An
        ' unset Date (year 1) therefore makes the call fail, and the failure surfaces as a
        ' ServerException.
        cmd.Parameters.Add("@DateInstalled", SqlDbType.DateTime, 50).Value = DateInstalled
        cmd.Parameters.Add("@ElapsedHrs", SqlDbType.Int, 50).Value = ElapsedHrs
        cmd.Parameters.Add("@InputRange", SqlDbType.VarChar, 50).Value = InputRange
        cmd.Parameters.Add("@OutputRange", SqlDbType.VarChar, 50).Value = OutputRange
        cmd.Parameters.Add("@AdditionalDetails", SqlDbType.VarChar, 1000).Value = AdditionalDetails
        cmd.Parameters.Add("@InstallCost", SqlDbType.Decimal, 50).Value = InstallCost
        cmd.Parameters.Add("@EquipTypeID", SqlDbType.Int, 50).Value = EquipTypeID
        cmd.CommandType = CommandType.StoredProcedure

        Dim msg As String
        Try
            conn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            msg = "PlantEquipmentDB , Database Error  - unable to update Equipment details   "
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub
    Public Shared Sub EquipmentRefDelete(ByVal EquipID As Integer, ByVal attribute As String, ByVal UserID As Integer, ByVal userS As String)
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim sql As String = ""
        ' attribute chooses the statement: "ref" deletes the whole row, while "image" keeps the
        ' row but sets EquipImage to NULL and ImageID to an empty string. Any other value leaves
        ' sql empty, so ExecuteNonQuery throws and the caller gets a ServerException.
        If attribute = "ref" Then sql = "Delete plant_equip_ref where EquipID=@EquipID"
        If attribute = "image" Then sql = "Update plant_equip_ref set EquipImage=null, ImageID='' where EquipID=@EquipID"
        Dim cmd As New SqlCommand(sql, conn)
        cmd.Parameters.Add("@EquipID", SqlDbType.Int, 50).Value = EquipID
        cmd.CommandType = CommandType.Text
        Try
            conn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "PlantEquipmentDB , Database Error  - unable to delete Equipment details   "
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Passes the image bytes to plant_equip_image_insert together with EquipID and ImageID.
    ''' fileSize becomes the declared length of the Binary parameter.
    ''' </summary>
    Public Shared Sub insertNewEquipmentImage(ByVal EquipID As Integer, _
                                        ByVal EquipImage() As Byte, _
                                        ByVal fileSize As Long, ByVal ImageID As String)

        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As New SqlCommand("plant_equip_image_insert", conn)

        cmd.Parameters.Add("@EquipID", SqlDbType.Int, 10).Value = EquipID
        ' fileSize is narrowed from Long to the Integer size argument, outside the Try, so a value
        ' above Integer.MaxValue throws before any database work. The size limits how many bytes
        ' are sent, so a fileSize below EquipImage.Length cuts the image short.
        cmd.Parameters.Add("@EquipImage", SqlDbType.Binary, fileSize).Value = EquipImage
        cmd.Parameters.Add("@ImageID", SqlDbType.VarChar, 50).Value = ImageID
        cmd.CommandType = CommandType.StoredProcedure
        Dim msg As String
        Try
            conn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            msg = "PlantEquipmentDB , Database Error  - unable to save image "
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Calls plant_equip_ref_insert and returns the first column of the first row that the
    ''' procedure produces.
    ''' </summary>
    Public Shared Function insertNewEquipReference(ByVal NewEquipRef As String, _
                                                   ByVal NewEquipName As String, _
                                                   ByVal NewEquipTypeID As Integer) As Integer

        Dim max As Integer
        Dim conn As New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As New SqlCommand("plant_equip_ref_insert", conn)

        cmd.Parameters.Add("@EquipRef", SqlDbType.VarChar, 50).Value = NewEquipRef
        cmd.Parameters.Add("@EquipName", SqlDbType.VarChar, 50).Value = NewEquipName
        cmd.Parameters.Add("@EquipTypeID", SqlDbType.Int, 10).Value = NewEquipTypeID
        cmd.CommandType = CommandType.StoredProcedure
        Dim msg As String
        Try
            conn.Open()
            ' ExecuteScalar returns an Object that is converted to Integer. Nothing, meaning no
            ' rows, becomes 0, while a DBNull or a non-numeric value throws inside the Try and is
            ' reported as a ServerException.
            max = cmd.ExecuteScalar
        Catch ex As Exception
            msg = "PlantEquipmentDB , Database Error  - unable to insert Equipment reference "
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try

        insertNewEquipReference = max
    End Function
    Public Shared Function loadEquipmentAttributeDetails(ByVal AttributeID As Integer, ByVal AttributeName As String) As DataTable
        Dim dt As New DataTable
        Dim conn As New SqlConnection(My.Settings.currentDBStr)

        Try

            Dim da As New SqlDataAdapter
            ' Both the attribute ID and the name go to the procedure. The name also goes into the
            ' error text, so a failure message shows which attribute list was being loaded.
            Dim cmd As New SqlCommand("plant_equip_attributes_load", conn)
            cmd.Parameters.Add("@AttributeID", SqlDbType.Int, 10).Value = AttributeID
            cmd.Parameters.Add("@AttributeName", SqlDbType.VarChar, 50).Value = AttributeName
            cmd.CommandType = CommandType.StoredProcedure

            da.SelectCommand = cmd
            da.Fill(dt)

        Catch ex As Exception
            Dim msg As String = "PlantEquipmentDB , Database Error  - unable to load attribute details - " & AttributeName
            Throw New ServerException(msg, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try

        loadEquipmentAttributeDetails = dt
    End Function

End Class
