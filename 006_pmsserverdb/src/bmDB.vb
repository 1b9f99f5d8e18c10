' Reads and edits the parent–child item structure with quantities held in bm_prs. Reads run stored
' procedures and fill DataTables through a SqlDataAdapter. The three component edits run
' parameterized SQL text directly against bm_prs, each opening and closing its own connection. A
' failure inside a Try is logged with a numbered bmDB tag and rethrown as rem_gen.ServerException;
' the edit methods pass UserID into that exception where the reads pass 0.
Imports rem_gen
Imports System.Data
Imports System.Data.SqlClient

Public Class bmDB


    ''' <summary>
    ''' Returns the rows bm_assy_nos gives for an item number and a LevelsID; item numbers are sent
    ''' as VarChar of up to 30 characters here, while the edit methods allow 50.
    ''' </summary>
    Public Shared Function AssyNos(ByVal ItemNumber As String, ByVal LevelsID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim rtnDT As New DataTable()
        Dim da As New SqlDataAdapter
        Dim conn As SqlConnection = New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlCommand = New SqlCommand("bm_assy_nos", conn)

        cmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 30).Value = ItemNumber
        cmd.Parameters.Add("@LevelsID", SqlDbType.Int, 10).Value = LevelsID
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd

        Try
            da.Fill(rtnDT)
        Catch ex As Exception
            Dim ers As String = "bmDB , Database Error 1"
            ErrorMsgWrite.WriteMsg(ers, ex.Message, False)
            Throw New Global.rem_gen.ServerException(ers, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        Return rtnDT

    End Function
    ''' <summary>
    ''' Returns the rows bm_assy gives for an item; ShowChildCosts is passed as an integer flag, and
    ''' its effect is decided inside the procedure.
    ''' </summary>
    Public Shared Function Assy(ByVal ItemNumber As String, ByVal ShowChildCosts As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim rtnDT As New DataTable()
        Dim da As New SqlDataAdapter
        Dim conn As SqlConnection = New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlCommand = New SqlCommand("bm_assy", conn)
        cmd.CommandType = CommandType.StoredProcedure

        cmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 30).Value = ItemNumber
        cmd.Parameters.Add("@ShowChildCosts", SqlDbType.Int, 10).Value = ShowChildCosts
        da.SelectCommand = cmd
        Try
            da.Fill(rtnDT)
        Catch ex As Exception
            Dim ers As String = "bmDB , Database Error 2"
            ErrorMsgWrite.WriteMsg(ers, ex.Message, False)
            Throw New Global.rem_gen.ServerException(ers, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        Return rtnDT

    End Function

    ''' <summary>
    ''' Adds a child item with its quantity under a parent item. DateRaised is stamped with
    ''' getdate(), so the time comes from the database clock rather than from the caller.
    ''' </summary>
    Public Shared Sub pcInsert(ByVal ItemNumber As String, ByVal ChildItem As String, ByVal Qty As Integer, ByVal UserID As Integer, ByVal userS As String)
        Dim sSQL As String = "INSERT bm_prs(ItemNumber, ChildItem, Qty,  DateRaised)VALUES (@ItemNumber, @ChildItem,@Qty,getdate())"
        Dim conn As SqlConnection = New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlCommand = New SqlCommand(sSQL, conn)


        cmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        cmd.Parameters.Add("@ChildItem", SqlDbType.VarChar, 50).Value = ChildItem
        cmd.Parameters.Add("@Qty", SqlDbType.Int, 10).Value = Qty
        cmd.Parameters.Add("@userID", SqlDbType.Int, 10).Value = UserID
        cmd.CommandType = CommandType.Text
        Try
            conn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim ers As String = "bmDB , Database Error 3"
            ErrorMsgWrite.WriteMsg(ers, ex.Message, False)
            Throw New Global.rem_gen.ServerException(ers, ex, UserID)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub 'Insert
    ''' <summary>
    ''' Removes the link between a parent and one child; if no row matches the pair, nothing is
    ''' deleted and no error is raised.
    ''' </summary>
    Public Shared Sub pcDelete(ByVal ItemNumber As String, ByVal ChildItem As String, ByVal UserID As Integer, ByVal userS As String)
        Dim conn As SqlConnection = New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlCommand = New SqlCommand("Delete bm_prs where ItemNumber = @ItemNumber and ChildItem = @ChildItem", conn)

        cmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        cmd.Parameters.Add("@ChildItem", SqlDbType.VarChar, 50).Value = ChildItem
        cmd.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
        cmd.CommandType = CommandType.Text
        Try
            conn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim ers As String = "bmDB , Database Error 4"
            ErrorMsgWrite.WriteMsg(ers, ex.Message, False)
            Throw New Global.rem_gen.ServerException(ers, ex, UserID)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
    End Sub 'Delete
    Public Shared Sub pcQtyUpdate(ByVal ItemNumber As String, ByVal ChildItem As String, ByVal Qty As Integer, ByVal UserID As Integer, ByVal userS As String)
        Dim conn As SqlConnection = New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlCommand = New SqlCommand("update bm_prs set Qty=@Qty,LastUpdated=getdate() where ItemNumber=@ParentItem and ChildItem=@ChildItem", conn)

        cmd.Parameters.Add("@ParentItem", SqlDbType.VarChar, 50).Value = ItemNumber
        cmd.Parameters.Add("@ChildItem", SqlDbType.VarChar, 50).Value = ChildItem
        cmd.Parameters.Add("@Qty", SqlDbType.Int, 10).Value = Qty
        cmd.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
        cmd.CommandType = CommandType.Text
        Try
            conn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim ers As String = "bmDB , Database Error 5"
            ErrorMsgWrite.WriteMsg(ers, ex.Message, False)
            Throw New Global.rem_gen.ServerException(ers, ex, UserID)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try

    End Sub 'Component qty update
    ''' <summary>
    ''' Passes bm_subassy_seamless a child, a child item, a LevelsID, a Direction, a column number
    ''' and an integer SearchString, and returns whatever rows it produces. The adapter and command
    ''' are built inside the Try, so a failure at any of these steps is logged as Error 7.
    ''' </summary>
    Public Shared Function childIndex(ByVal Child As String, ByVal ChildItem As String, ByVal LevelsID As Integer, ByVal Direction As Integer, ByVal Column As Integer, ByVal SearchString As Integer) As DataTable
        Dim rtnDT As New DataTable
        Dim conn As SqlConnection = New SqlConnection(My.Settings.currentDBStr)
        Try
            Dim da As New SqlDataAdapter
            Dim cmd As SqlCommand = New SqlCommand("bm_subassy_seamless", conn)
            cmd.Parameters.Add("@Child", SqlDbType.VarChar, 30).Value = Child
            cmd.Parameters.Add("@ChildItem", SqlDbType.VarChar, 30).Value = ChildItem
            cmd.Parameters.Add("@LevelsID", SqlDbType.Int, 10).Value = LevelsID
            cmd.Parameters.Add("@Direction", SqlDbType.Int, 10).Value = Direction
            cmd.Parameters.Add("@Col", SqlDbType.Int, 10).Value = Column
            cmd.Parameters.Add("@SearchString", SqlDbType.Int, 10).Value = SearchString
            cmd.CommandType = CommandType.StoredProcedure
            da.SelectCommand = cmd
            da.Fill(rtnDT)

        Catch ex As Exception
            Dim ers As String = "bmDB , Database Error 7"
            ErrorMsgWrite.WriteMsg(ers, ex.Message, False)
            Throw New Global.rem_gen.ServerException(ers, ex, 0)
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        Return rtnDT

    End Function
End Class
