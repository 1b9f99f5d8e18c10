' Reads and writes account addresses in SQL Server. Each shared method opens its own connection
' from My.Settings.currentDBStr and closes it in a Finally block. The readers fill a DataTable
' through a SqlDataAdapter. Insert, update and delete open the connection and run a stored
' procedure directly. An address is keyed by AddressID and tied to an account by SourceID plus
' AccountID, and address types come from add_ty. A failure inside a Try is logged through
' ErrorMsgWrite with a numbered tag, then rethrown as a rem_gen.ServerException.
Imports rem_gen
Imports System.Data
Imports System.Data.SqlClient

Public Class AddressDB

    ''' <summary>
    ''' Returns the addresses add_load gives for one account of one source, in a table named
    ''' "addresses". Fill opens the closed connection itself and closes it again when done, so no
    ''' explicit Open is needed.
    ''' </summary>
    Public Shared Function load(ByVal sourceID As Integer, ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim conn As SqlConnection = New SqlConnection(My.Settings.currentDBStr)
        Dim rtnDt As DataTable = New DataTable("addresses")
        Dim da As SqlDataAdapter = New SqlDataAdapter()

        Dim cmd As SqlCommand = New SqlCommand("add_load", conn)
        ' The size argument has no effect on fixed-length Int parameters; only the VarChar sizes
        ' limit what is sent.
        cmd.Parameters.Add("@SourceID", SqlDbType.Int, 10).Value = sourceID
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID

        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        Try
            da.Fill(rtnDt)
        Catch ex As Exception
            Dim ers As String = "AddressesDB , Database Error 1"
            ErrorMsgWrite.WriteMsg(ers, ex.Message, False)
            Throw New Global.rem_gen.ServerException(ers, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        Return rtnDt
    End Function
    ''' <summary>
    ''' Lists addresses of one type for every account of a source, joined to an account table so
    ''' each row carries AccountID and AccountName, sorted by name. The SQL is built as text because
    ''' the joined table and the status filter vary with the arguments; only fixed fragments are
    ''' concatenated, and every value goes in as a parameter.
    ''' </summary>
    Public Shared Function loadList(ByVal sourceID As Integer, ByVal AdrTypeID As Integer, ByVal EntityStatusID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim conn As SqlConnection = New SqlConnection(My.Settings.currentDBStr)
        Dim rtnDt As DataTable = New DataTable()
        Dim stat As String = ""
        ' sourceID 3 joins sl_acc and filters on CustomerStatusID, and sourceID 2 joins pl_acc and
        ' filters on SupplierStatusID; EntityStatusID 0 drops the status filter. Example: sourceID
        ' 3 with EntityStatusID 4 adds "and ent.CustomerStatusID=@EntityStatusID", so only
        ' accounts in status 4 are returned. Any other sourceID leaves stat empty.
        If sourceID = 3 Then
            If EntityStatusID = 0 Then
                stat = " join sl_acc ent on addr.AccountID=ent.AccountID"
            Else
                stat = " join sl_acc ent on addr.AccountID=ent.AccountID and ent.CustomerStatusID=@EntityStatusID"
            End If
        ElseIf sourceID = 2 Then
            If EntityStatusID = 0 Then
                stat = " join pl_acc ent on addr.AccountID=ent.AccountID"
            Else
                stat = " join pl_acc ent on addr.AccountID=ent.AccountID and ent.SupplierStatusID=@EntityStatusID"
            End If
        End If
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim ssql As String = ""
        ' The aliases rename AddLine1 to Street and AddLine4 to Country, matching insert and
        ' update, which store the country argument in AddLine4; callers must read the aliased
        ' column names.
        ssql = "Select ent.AccountID, ent.AccountName, AddLine1 as Street,AddLine2 as Line2,AddLine3 as Line3,AddPostCode as Postcode,AddLine4 as Country, TelNo,eMail,FaxNo,Contact  from add_adr addr" + stat + " where addr.AddressTypeID=@AdrTypeID and SourceID=@SourceID order by ent.AccountName"
        Dim cmd As SqlCommand = New SqlCommand(ssql, conn)
        cmd.Parameters.Add("@SourceID", SqlDbType.Int, 50).Value = sourceID
        cmd.Parameters.Add("@AdrTypeID", SqlDbType.Int, 50).Value = AdrTypeID
        ' @EntityStatusID is bound on every call, even when the chosen fragment does not reference
        ' it.
        cmd.Parameters.Add("@EntityStatusID", SqlDbType.Int, 50).Value = EntityStatusID
        cmd.CommandType = CommandType.Text
        da.SelectCommand = cmd
        Try
            da.Fill(rtnDt)
        Catch ex As Exception
            Dim ers As String = "AddressesDB , Database Error 2"
            ErrorMsgWrite.WriteMsg(ers, ex.Message, False)
            Throw New Global.rem_gen.ServerException(ers, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        Return rtnDt
    End Function
    ''' <summary>
    ''' Fetches one address by its key through add_load_byAddressID. If the procedure returns no
    ''' rows, the table is simply empty and no error is raised here.
    ''' </summary>
    Public Shared Function byID(ByVal AddressID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim conn As SqlConnection = New SqlConnection(My.Settings.currentDBStr)
        Dim rtnDt As DataTable = New DataTable("addresses")
        Dim da As SqlDataAdapter = New SqlDataAdapter()

        Dim cmd As SqlCommand = New SqlCommand("add_load_byAddressID", conn)
        cmd.Parameters.Add("@AddressID", SqlDbType.Int, 10).Value = AddressID

        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        Try
            da.Fill(rtnDt)
        Catch ex As Exception
            Dim ers As String = "AddressesDB , Database Error 3"
            ErrorMsgWrite.WriteMsg(ers, ex.Message, False)
            Throw New Global.rem_gen.ServerException(ers, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        Return rtnDt
    End Function
    ''' <summary>
    ''' Returns the address-type lookup (name and ID), sorted by name; these IDs are what loadList
    ''' and insert take as the address type.
    ''' </summary>
    Public Shared Function types(ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim conn As SqlConnection = New SqlConnection(My.Settings.currentDBStr)
        Dim rtnDt As DataTable = New DataTable()

        Try
            Dim da As New SqlDataAdapter("Select AddressType,AddressTypeID from add_ty order by AddressType", conn)
            da.Fill(rtnDt)
        Catch ex As Exception
            Dim ers As String = "AddressesDB , Database Error 4"
            ErrorMsgWrite.WriteMsg(ers, ex.Message, False)
            Throw New Global.rem_gen.ServerException(ers, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try

        Return rtnDt

    End Function

    ''' <summary>
    ''' Adds an address for an account through add_insert and returns the first column of the first
    ''' row the procedure sends back. The connection is opened explicitly because ExecuteScalar
    ''' needs an open connection. Strings longer than the 50-character parameter size are cut to 50
    ''' when sent.
    ''' </summary>
    Public Shared Function insert(ByVal sourceID As Integer, ByVal AccountID As Integer, ByVal addresstypeID As Integer, ByVal addLine1 As String, ByVal addLine2 As String, ByVal addline3 As String, ByVal postcode As String, ByVal country As String, ByVal telno As String, ByVal email As String, ByVal FaxNo As String, ByVal contact As String, ByVal UserID As Integer, ByVal userS As String) As Integer
        Dim conn As SqlConnection = New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlCommand = New SqlCommand("add_insert", conn)
        Dim rtnInt As Integer

        cmd.Parameters.Add("@SourceID", SqlDbType.Int, 10).Value = sourceID
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        cmd.Parameters.Add("@AddressTypeID", SqlDbType.Int, 10).Value = addresstypeID
        cmd.Parameters.Add("@AddLine1", SqlDbType.VarChar, 50).Value = addLine1
        cmd.Parameters.Add("@AddLine2", SqlDbType.VarChar, 50).Value = addLine2
        cmd.Parameters.Add("@AddLine3", SqlDbType.VarChar, 50).Value = addline3
        cmd.Parameters.Add("@AddPostCode", SqlDbType.VarChar, 50).Value = postcode
        cmd.Parameters.Add("@AddLine4", SqlDbType.VarChar, 50).Value = country
        cmd.Parameters.Add("@TelNo", SqlDbType.VarChar, 50).Value = telno
        cmd.Parameters.Add("@eMail", SqlDbType.VarChar, 50).Value = email
        cmd.Parameters.Add("@FaxNo", SqlDbType.VarChar, 50).Value = FaxNo
        cmd.Parameters.Add("@Contact", SqlDbType.VarChar, 50).Value = contact
        cmd.CommandType = CommandType.StoredProcedure
        Try
            conn.Open()
            ' If no row comes back, ExecuteScalar gives Nothing and CInt turns it into 0. A DBNull
            ' result makes CInt throw, which is logged and rethrown as Error 5.
            rtnInt = CInt(cmd.ExecuteScalar)
        Catch ex As Exception
            Dim ers As String = "AddressesDB , Database Error 5"
            ErrorMsgWrite.WriteMsg(ers, ex.Message, False)
            Throw New Global.rem_gen.ServerException(ers, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        Return rtnInt
    End Function

    ''' <summary>
    ''' Rewrites the address lines, postcode, country, phone, email, fax and contact of an existing
    ''' address by AddressID; SourceID, AccountID and the address type are not passed.
    ''' </summary>
    Public Shared Sub update(ByVal AddressID As Integer, ByVal addLine1 As String, ByVal addLine2 As String, ByVal addline3 As String, ByVal postcode As String, ByVal country As String, ByVal telno As String, ByVal email As String, ByVal FaxNo As String, ByVal contact As String, ByVal UserID As Integer, ByVal userS As String)
        Dim conn As SqlConnection = New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlCommand = New SqlCommand("add_update", conn)
        cmd.Parameters.Add("@AddressID", SqlDbType.Int, 50).Value = AddressID
        cmd.Parameters.Add("@AddLine1", SqlDbType.VarChar, 50).Value = addLine1
        cmd.Parameters.Add("@AddLine2", SqlDbType.VarChar, 50).Value = addLine2
        cmd.Parameters.Add("@AddLine3", SqlDbType.VarChar, 50).Value = addline3
        cmd.Parameters.Add("@AddPostCode", SqlDbType.VarChar, 50).Value = postcode
        cmd.Parameters.Add("@AddLine4", SqlDbType.VarChar, 50).Value = country
        cmd.Parameters.Add("@TelNo", SqlDbType.VarChar, 50).Value = telno
        cmd.Parameters.Add("@eMail", SqlDbType.VarChar, 50).Value = email
        cmd.Parameters.Add("@FaxNo", SqlDbType.VarChar, 50).Value = FaxNo
        cmd.Parameters.Add("@Contact", SqlDbType.VarChar, 50).Value = contact

        cmd.CommandType = CommandType.StoredProcedure
        Try
            conn.Open()
            ' The affected-row count is not checked here, so an AddressID that matches nothing
            ' goes unnoticed by this method.
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            Dim ers As String = "AddressesDB , Database Error 6"
            ErrorMsgWrite.WriteMsg(ers, ex.Message, False)
            Throw New Global.rem_gen.ServerException(ers, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub 'update

    ''' <summary>
    ''' Removes one address by AddressID via add_delete; as in update, whether a row was actually
    ''' removed is not checked.
    ''' </summary>
    Public Shared Sub delete(ByVal AddressID As Integer, ByVal UserID As Integer, ByVal userS As String)
        Dim conn As SqlConnection = New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlCommand = New SqlCommand("add_delete", conn)
        cmd.Parameters.Add("@AddressID", SqlDbType.Int, 10).Value = AddressID

        cmd.CommandType = CommandType.StoredProcedure
        Try
            conn.Open()
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            Dim ers As String = "AddressesDB , Database Error 7"
            ErrorMsgWrite.WriteMsg(ers, ex.Message, False)
            Throw New Global.rem_gen.ServerException(ers, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub 'delete

End Class 'AddressDB
