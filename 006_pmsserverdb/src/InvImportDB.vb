' Imports new inventory items from a DataTable into inv_in in one transaction. For rows whose
' parent item is non-blank and different from the item, it also adds a bill-of-materials link in
' bm_prs. Each row is forced into the Modified state, so a SqlDataAdapter runs the insert batch
' once per row as its update command. Any failure rolls back every row, and the error is logged
' and rethrown as a ServerException.
Imports System.Data.SqlClient
Imports System.Data
Imports rem_gen
Public Class InvImportDB

    Public Shared Sub insertNewItemDatatable(ByVal dtItemtable As DataTable,ByVal UserID As Integer, ByVal userS As String)

        ' For each row this always inserts into inv_in. It adds the bm_prs link only when
        ' ParentItem is non-empty and differs from ItemNumber; a NULL ParentItem fails both
        ' comparisons and adds no link. Example: ItemNumber A, ParentItem B and ChildQty 2 add
        ' inv_in A and bm_prs (B, A, 2).
        Dim strInsert As String = "INSERT inv_in(ItemNumber, ItemDesc, SupplierDesc, LevelsID, ItemClassID, ItemTypeID, ItemMaterialID, BuildBuy, DateCreated,ReOrderLevel,ReOrderQty) " _
                             & " VALUES (@ItemNumber, @ItemDesc, @SupplierDesc,@LevelsID,@ItemClassID,@ItemTypeID,@ItemMaterialID,@BuildBuyID,getdate(),@ReOrderLevel,@ReOrderQty) " _
                              & " If (@ParentItem !=@ItemNumber and @ParentItem >'') Begin INSERT bm_prs(ItemNumber, ChildItem, Qty, DateRaised) " _
                              & " VALUES (@ParentItem,@ItemNumber,@Qty,getdate()) End"
        ' AcceptChanges sets every row to Unchanged. Reassigning column 0 to itself then flags
        ' each row Modified, which makes Update send every row through UpdateCommand.
        dtItemtable.AcceptChanges()
        For index As Integer = 0 To dtItemtable.Rows.Count - 1

            dtItemtable.Rows(index)(0) = dtItemtable.Rows(index)(0)
        Next

        Dim cnn As New SqlConnection(My.Settings.currentDBStr)
        cnn.Open()
        Dim tn As SqlTransaction = cnn.BeginTransaction

        Dim da As New SqlDataAdapter
        Dim cmd1 As New SqlCommand(strInsert, cnn, tn)


        ' Each parameter reads the named column of the current row, so the table must have these
        ' columns. Description feeds ItemDesc and Description2 feeds SupplierDesc.
        cmd1.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50, "ItemNumber")
        cmd1.Parameters.Add("@ItemDesc", SqlDbType.VarChar, 50, "Description")
        cmd1.Parameters.Add("@SupplierDesc", SqlDbType.VarChar, 50, "Description2")
        cmd1.Parameters.Add("@ItemTypeID", SqlDbType.Int, 10, "ItemTypeID")
        cmd1.Parameters.Add("@LevelsID", SqlDbType.Int, 10, "LevelsID")
        cmd1.Parameters.Add("@ItemClassID", SqlDbType.Int, 10, "ItemClassID")
        cmd1.Parameters.Add("@ItemMaterialID", SqlDbType.Int, 10, "ItemMaterialID")
        cmd1.Parameters.Add("@BuildBuyID", SqlDbType.Int, 10, "BuildBuyID")
        cmd1.Parameters.Add("@ParentItem", SqlDbType.VarChar, 50, "ParentItem")
        cmd1.Parameters.Add("@Qty", SqlDbType.Int, 10, "ChildQty")
        cmd1.Parameters.Add("@ReOrderLevel", SqlDbType.Int, 10, "ReOrderLevel")
        cmd1.Parameters.Add("@ReOrderQty", SqlDbType.Int, 10, "ReOrderQty")
        cmd1.Parameters.Add("@Unit", SqlDbType.Int, 10, "StockUnit")
        cmd1.Parameters.Add("@UnitDesc", SqlDbType.VarChar, 50, "UnitDescription")

        cmd1.CommandType = CommandType.Text

        da.UpdateCommand = cmd1

        Try
            da.Update(dtItemtable)
            tn.Commit()
        Catch ex As Exception
            tn.Rollback()
            Dim errstr As String = "InvImportDB , Database Error 1 "
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New ServerException(errstr, ex, 0)
        Finally
            If cnn Is Nothing = False Then
                cnn.Close()
            End If

        End Try


    End Sub
End Class
