' Reads item records from the inv_in table for item-view screens. Every function opens its own
' connection from My.Settings.currentDBStr and fills a DataTable through a SqlDataAdapter. The
' list functions run a stored procedure, then add Row and Count columns. Row comes from a count
' query anchored on the first returned item, and Count is the total number of items. Failures are
' logged through ErrorMsgWrite and rethrown as a ServerException with a numbered message, and the
' connection is closed in Finally.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports rem_gen
Public Class IndexDB

#Region "View"

    ''' <summary>
    ''' Returns the stored fields of one item matched exactly on ItemNumber, or an empty table with
    ''' the same columns when no item matches.
    ''' </summary>
    Public Shared Function Iin_ver(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim Sql As String
        Dim con As SqlConnection
        Dim RS As New DataTable
        ' The Unit column is aliased as Units, so callers must read it under that name.
        Sql = "Select inv.ItemNumber,inv.ItemDesc, inv.SupplierDesc,inv.LevelsID ,inv.ProcessID,inv.LotSizeLower,inv.Unit as Units,inv.UnitDesc,inv.ItemTypeID,inv.BuildBuy,  inv.NonStock,inv.AvgVal,inv.ReOrderLevel,inv.ReOrderQty,inv.Discontinued,inv.ItemTaxCodeID from inv_in inv where inv.ItemNumber=@ItemNumber"
        con = New SqlConnection(My.Settings.currentDBStr)
        Try
            Dim RDA As New SqlDataAdapter
            Dim cmd As SqlCommand
            cmd = New SqlCommand(Sql, con)
            ' Declared as VarChar(50), so an input longer than 50 characters is cut to that length
            ' before it reaches the server.
            cmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
            cmd.CommandType = CommandType.Text
            RDA.SelectCommand = cmd
            ' Fill opens the closed connection itself and closes it again, so this method needs no
            ' explicit Open.
            RDA.Fill(RS)
        Catch ex As Exception
            ' Each function uses a different error number, so the log shows which query failed.
            Dim exstr As String = "InvInDB , Database Error  1 "
            ErrorMsgWrite.WriteMsg(exstr, ex.Message, False)
            ' The original exception is logged first and then kept as the inner exception of the
            ' rethrown ServerException.
            Throw New ServerException(exstr, ex, 0)

        Finally
            If Not (con Is Nothing) Then
                con.Close()
            End If

        End Try
        Return RS
    End Function

    ''' <summary>
    ''' Searches items through inv_in_str with the text, the column selector and the category, then
    ''' numbers the returned rows by their position in the chosen column's order.
    ''' </summary>
    Public Shared Function Iin_str(ByVal UserID As Integer, ByVal userS As String, ByVal str As String, ByVal Column As Integer, Optional ByVal CategoryID As Integer = 0) As DataTable
        Dim con As New SqlConnection(My.Settings.currentDBStr)
        Dim rs As New DataTable
        Try
            Dim RDA As New SqlDataAdapter
            Dim cmd As New SqlCommand("inv_in_str", con)
            cmd.Parameters.Add("@str", SqlDbType.VarChar, 50).Value = str
            cmd.Parameters.Add("@Col", SqlDbType.Int, 10).Value = Column
            cmd.Parameters.Add("@CategoryID", SqlDbType.Int, 10).Value = CategoryID
            cmd.CommandType = CommandType.StoredProcedure
            RDA.SelectCommand = cmd
            RDA.Fill(rs)
            ' Row and Count are added before the row check, so callers see both columns even in an
            ' empty result.
            rs.Columns.Add("Row", GetType(Integer))
            rs.Columns.Add("Count", GetType(Integer))
            If rs.Rows.Count > 0 Then
                Dim Sql As String = "Select count(ItemNumber) from inv_in where ItemNumber<=@ItemNumber"
                ' Column 1 ranks by ItemDesc and 2 by SupplierDesc. Any other value, such as 0 or
                ' 5, keeps the ItemNumber ranking set above.
                If Column = 1 Then Sql = "Select count(ItemNumber) from inv_in where ItemDesc<=(select ItemDesc from inv_in where ItemNumber=@ItemNumber)"
                If Column = 2 Then Sql = "Select count(ItemNumber) from inv_in where SupplierDesc<=(select SupplierDesc from inv_in where ItemNumber=@ItemNumber)"
                Dim cmd1 As New SqlCommand(Sql, con)
                ' The first returned row's ItemNumber is the anchor even when ranking by a
                ' description. The subqueries look up that item's description and compare against
                ' it.
                cmd1.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = rs.Rows(0)("ItemNumber")
                cmd1.CommandType = CommandType.Text
                ' Fill left the connection closed, so it must be opened here before ExecuteScalar
                ' can run on it.
                con.Open()
                ' This is the 1-based position of the first returned row among all items in
                ' the searched column's order. If 41 items sort at or before it, the rows are numbered 41,
                ' 42, 43 and so on. Later rows are not looked up; each one is the first row's
                ' position plus its index.
                Dim firstRowNumber As Integer = cmd1.ExecuteScalar()
                ' This counts every row in inv_in with no category filter, and the same total is
                ' written to every returned row.
                Dim cmdCount As New SqlCommand("Select count(ItemNumber) from inv_in", con)
                cmdCount.CommandType = CommandType.Text
                Dim Count As Integer = cmdCount.ExecuteScalar()
                For i As Integer = 0 To rs.Rows.Count - 1
                    rs.Rows(i)("Row") = firstRowNumber + i
                    rs.Rows(i)("Count") = Count
                Next
                ' This marks the rows as unchanged, so the Row and Count values written above do
                ' not make the rows appear as edits.
                rs.AcceptChanges()
            End If

        Catch ex As Exception
            Dim exstr As String = "InvInDB , Database Error 2 "
            ErrorMsgWrite.WriteMsg(exstr, ex.Message, False)
            Throw New ServerException(exstr, ex, 0)

        Finally
            If Not (con Is Nothing) Then
                con.Close()
            End If

        End Try
        Return rs
    End Function

    ''' <summary>
    ''' Passes the ItemNumber, direction and category to inv_in_seamless, then numbers the returned
    ''' rows by ItemNumber order from the first one.
    ''' </summary>
    Public Shared Function Iin_seamless(ByVal UserID As Integer, ByVal userS As String, ByVal ItemNumber As String, ByVal Dir As Integer, Optional ByVal CategoryID As Integer = 0) As DataTable
        Dim con As New SqlConnection(My.Settings.currentDBStr)
        Dim rs As New DataTable
        Try
            Dim RDA As New SqlDataAdapter
            Dim cmd As New SqlCommand("inv_in_seamless", con)
            cmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
            cmd.Parameters.Add("@Dir", SqlDbType.Int, 10).Value = Dir
            cmd.Parameters.Add("@CategoryID", SqlDbType.Int, 10).Value = CategoryID
            cmd.CommandType = CommandType.StoredProcedure
            RDA.SelectCommand = cmd
            RDA.Fill(rs)
            rs.Columns.Add("Row", GetType(Integer))
            rs.Columns.Add("Count", GetType(Integer))
            If rs.Rows.Count > 0 Then
                ' Counts items whose ItemNumber sorts at or before the first returned one, so that
                ' item's rank in ItemNumber order becomes its Row value.
                Dim Sql As String = "Select count(ItemNumber) from inv_in where ItemNumber<=@ItemNumber"
                Dim cmd1 As New SqlCommand(Sql, con)
                cmd1.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = rs.Rows(0)("ItemNumber")
                cmd1.CommandType = CommandType.Text
                con.Open()
                ' Later rows get consecutive numbers from this value. They line up with the real
                ' ranks only if the procedure returns items in ItemNumber order.
                Dim firstRowNumber As Integer = cmd1.ExecuteScalar
                Dim cmdCount As New SqlCommand("Select count(ItemNumber) from inv_in", con)
                cmdCount.CommandType = CommandType.Text
                Dim Count As Integer = cmdCount.ExecuteScalar
                For i As Integer = 0 To rs.Rows.Count - 1
                    rs.Rows(i)("Row") = firstRowNumber + i
                    rs.Rows(i)("Count") = Count
                Next
                rs.AcceptChanges()
            End If

        Catch ex As Exception
            Dim exstr As String = "InvInDB , Database Error 3"
            ErrorMsgWrite.WriteMsg(exstr, ex.Message, False)
            Throw New ServerException(exstr, ex, 0)

        Finally
            If Not (con Is Nothing) Then
                con.Close()
            End If

        End Try
        Return rs
    End Function

    ''' <summary>
    ''' Same as Iin_seamless, but steps by item description through inv_in_seamlessb, and rows are
    ''' numbered in item description order.
    ''' </summary>
    Public Shared Function Iin_seamless2(ByVal UserID As Integer, ByVal userS As String, ByVal ItemDesc As String, ByVal Dir As Integer, Optional ByVal CategoryID As Integer = 0) As DataTable
        Dim con As New SqlConnection(My.Settings.currentDBStr)
        Dim rs As New DataTable
        Try
            Dim RDA As New SqlDataAdapter
            Dim cmd As New SqlCommand("inv_in_seamlessb", con)
            cmd.Parameters.Add("@ItemDesc", SqlDbType.VarChar, 50).Value = ItemDesc
            cmd.Parameters.Add("@Dir", SqlDbType.Int, 10).Value = Dir
            cmd.Parameters.Add("@CategoryID", SqlDbType.Int, 10).Value = CategoryID
            cmd.CommandType = CommandType.StoredProcedure
            RDA.SelectCommand = cmd
            RDA.Fill(rs)
            rs.Columns.Add("Row", GetType(Integer))
            rs.Columns.Add("Count", GetType(Integer))
            If rs.Rows.Count > 0 Then
                ' Items with the same description as the anchor all count, so ties push the number
                ' to the last of them. With 10 items before it and two others sharing its
                ' description, firstRowNumber is 13, not 11.
                Dim Sql As String = "Select count(ItemNumber) from inv_in where ItemDesc<=(select ItemDesc from inv_in where ItemNumber=@ItemNumber)"
                Dim cmd1 As New SqlCommand(Sql, con)
                cmd1.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = rs.Rows(0)("ItemNumber")
                cmd1.CommandType = CommandType.Text
                con.Open()
                Dim firstRowNumber As Integer = cmd1.ExecuteScalar
                Dim cmdCount As New SqlCommand("Select count(ItemNumber) from inv_in", con)
                cmdCount.CommandType = CommandType.Text
                Dim Count As Integer = cmdCount.ExecuteScalar
                For i As Integer = 0 To rs.Rows.Count - 1
                    rs.Rows(i)("Row") = firstRowNumber + i
                    rs.Rows(i)("Count") = Count
                Next
                rs.AcceptChanges()
            End If

        Catch ex As Exception
            Dim exstr As String = "InvInDB , Database Error  4"
            ErrorMsgWrite.WriteMsg(exstr, ex.Message, False)
            Throw New ServerException(exstr, ex, 0)

        Finally
            If Not (con Is Nothing) Then
                con.Close()
            End If

        End Try
        Return rs
    End Function

    ''' <summary>
    ''' Same as Iin_seamless, but steps by supplier description through inv_in_seamlessc, and rows
    ''' are numbered in supplier description order.
    ''' </summary>
    Public Shared Function Iin_seamless3(ByVal UserID As Integer, ByVal userS As String, ByVal ItemSupplierDesc As String, ByVal Dir As Integer, Optional ByVal CategoryID As Integer = 0) As DataTable
        Dim con As New SqlConnection(My.Settings.currentDBStr)
        Dim rs As New DataTable
        Try
            Dim RDA As New SqlDataAdapter
            Dim cmd As New SqlCommand("inv_in_seamlessc", con)
            cmd.Parameters.Add("@SupplierDesc", SqlDbType.VarChar, 50).Value = ItemSupplierDesc
            cmd.Parameters.Add("@Dir", SqlDbType.Int, 10).Value = Dir
            cmd.Parameters.Add("@CategoryID", SqlDbType.Int, 10).Value = CategoryID
            cmd.CommandType = CommandType.StoredProcedure
            RDA.SelectCommand = cmd
            RDA.Fill(rs)
            rs.Columns.Add("Row", GetType(Integer))
            rs.Columns.Add("Count", GetType(Integer))
            If rs.Rows.Count > 0 Then
                ' Ranks by supplier description the same way, so ties on SupplierDesc also raise
                ' firstRowNumber to the last position among the equal items.
                Dim Sql As String = "Select count(ItemNumber) from inv_in where SupplierDesc<=(select SupplierDesc from inv_in where ItemNumber=@ItemNumber)"
                Dim cmd1 As New SqlCommand(Sql, con)
                cmd1.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = rs.Rows(0)("ItemNumber")
                cmd1.CommandType = CommandType.Text
                con.Open()
                Dim firstRowNumber As Integer = cmd1.ExecuteScalar
                Dim cmdCount As New SqlCommand("Select count(ItemNumber) from inv_in", con)
                cmdCount.CommandType = CommandType.Text
                Dim Count As Integer = cmdCount.ExecuteScalar
                For i As Integer = 0 To rs.Rows.Count - 1
                    rs.Rows(i)("Row") = firstRowNumber + i
                    rs.Rows(i)("Count") = Count
                Next
                rs.AcceptChanges()
            End If

        Catch ex As Exception
            Dim exstr As String = "InvInDB , Database Error 5"
            ErrorMsgWrite.WriteMsg(exstr, ex.Message, False)
            Throw New ServerException(exstr, ex, 0)

        Finally
            If Not (con Is Nothing) Then
                con.Close()
            End If

        End Try
        Return rs
    End Function


#End Region



End Class
