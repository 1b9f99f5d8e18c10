' Builds stock replenishment lists and releases stock orders. Both load functions return items
' whose reorder level is greater than on-hand location stock plus open pro_cur orders with source
' 1, optionally counting only one location type. sroLoad covers bought items with their default
' supplier contract, and sroLoadBuild covers built stock items. sroRel writes the chosen rows back
' through the inv_sro_insert stored procedure in a single transaction. Each method opens its own
' connection and turns database errors into a logged ServerException.
Imports System.Data
Imports System.Data.SqlClient
Imports rem_gen
Public Class InvSRODB

    Public Shared Function sroLoad(ByVal AccountID As Integer, ByVal LocationTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim sp As String
        Dim dt As New DataTable
        Dim cnn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim invcond As String = ""
        ' A LocationTypeID of 0 sums stock across all locations. Any other value limits the stock
        ' subquery to that location type through @LocTyID.
        If LocationTypeID = 0 Then

            invcond = ""

        Else

            invcond = " and inv_sf.LocationTypeID=@LocTyID "
        End If

        sp = ""
        ' A positive AccountID uses an inner join, so only items whose default contract belongs to
        ' that account are returned. A value of 0 uses left joins and lists every qualifying item,
        ' labelling items without a default contract 'No Supplier' with Source 0. A negative
        ' AccountID leaves the query text empty, so Fill fails and a ServerException is raised.
        If AccountID > 0 Then

            ' Example: ReOrderLevel 10, location stock 4 and open orders 3 give 10 > 7, so the
            ' item is listed. With open orders of 6 the test becomes 10 > 10, and the item is left
            ' out.
            sp = "Select  i.ItemNumber,ItemDesc as [Description] ,c.LeadTime" _
                 & ", c.UnitPrice,i.ReOrderLevel,i.ReOrderQty as ReOrderQty,c.ContractNo,i.Unit as UnitQty, i.UnitDesc as UnitDescription,isnull(c.AccountID,0) as Source " _
                 & " from inv_in i " _
                 & " join su_con c on c.TransactionID=(Select top 1 TransactionID from su_con where ItemNumber=i.ItemNumber and DefaultContract=1) and c.AccountID=@AccountID " _
                  & " where i.BuildBuy=1" _
                 & " and i.ReOrderLevel > " _
                 & " isnull((Select sum(inv_sf.LocStock) from inv_sf where inv_sf.ItemNumber=i.ItemNumber " & invcond & "),0)" _
                 & " +isnull((Select sum(stk.OrderQty) from pro_cur stk where stk.ItemNumber=i.ItemNumber and stk.ItemOrderSourceID=1),0)" _
                 & "  " _
                 & " order by i.ItemNumber"


        ElseIf AccountID = 0 Then

            sp = "Select  i.ItemNumber,ItemDesc as [Description] ,isnull(su.AccountName,'No Supplier') as Supplier,c.LeadTime" _
                 & ", c.UnitPrice,i.ReOrderLevel,i.ReOrderQty,c.ContractNo,i.Unit as UnitQty, i.UnitDesc as UnitDescription,isnull(c.AccountID,0) as Source " _
                 & " from inv_in i " _
                 & " left join su_con c on c.TransactionID=(Select top 1 TransactionID from su_con where ItemNumber=i.ItemNumber and DefaultContract=1) " _
                 & " left Join pl_acc su on c.AccountID =su.AccountID " _
                 & " where i.BuildBuy=1" _
                 & " and i.ReOrderLevel > " _
                 & " isnull((Select sum(inv_sf.LocStock) from inv_sf where inv_sf.ItemNumber=i.ItemNumber " & invcond & "),0)" _
                 & " +isnull((Select sum(stk.OrderQty) from pro_cur stk where stk.ItemNumber=i.ItemNumber and stk.ItemOrderSourceID=1),0)" _
                 & "  " _
                 & " order by i.ItemNumber"

        End If

        Dim cmd As New SqlCommand(sp, cnn)

        ' Both parameters are always added, even when the chosen query text does not reference
        ' them.
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        cmd.Parameters.Add("@LocTyID", SqlDbType.Int, 50).Value = LocationTypeID

        cmd.CommandType = CommandType.Text

        da.SelectCommand = cmd
        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim errstr As String = "InvSRODB , Database Error 1  "
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New ServerException(errstr, ex, 0)
        Finally
            If cnn Is Nothing = False Then
                cnn.Close()
            End If
        End Try

        Return dt

    End Function

    Public Shared Sub sroRel(ByVal dt As DataTable, ByVal StatusID As Integer, ByVal OrderLoaded As Integer, ByVal AccountID As Integer, ByVal ShipMethodID As Integer, ByVal UserID As Integer, ByVal userS As String)

        ' AcceptChanges followed by reassigning column 0 to itself marks every row Modified, so
        ' Update calls the stored procedure once per row.
        dt.AcceptChanges()

        ' An empty table returns before any connection is opened.
        If dt.Rows.Count = 0 Then

            Exit Sub
        End If

        ' The first row's StockOrder becomes the PurchaseReference for every row in the batch.
        Dim ponum As String = dt.Rows(0).Item("StockOrder")

        For index As Integer = 0 To dt.Rows.Count - 1

            dt.Rows(index)(0) = dt.Rows(index)(0)

            ' Null contract numbers are replaced with an empty string before the update.
            If IsDBNull(dt.Rows(index).Item("ContractNo")) = True Then

                dt.Rows(index).Item("ContractNo") = ""

            End If

        Next


        Dim cnn As New SqlConnection(My.Settings.currentDBStr)
        cnn.Open()
        Dim tn As SqlTransaction = cnn.BeginTransaction

        Try
            Dim da As New SqlDataAdapter

            Dim cmd1 As New SqlCommand("inv_sro_insert", cnn, tn)

            ' Parameters with a source column read from each row. The others carry one fixed value
            ' for the whole batch, such as AccountID as Source. DateRaised is taken once from Now,
            ' so every row shares the same timestamp.
            cmd1.Parameters.Add("@StockWorkOrderID", SqlDbType.VarChar, 50, "StockOrder")
            cmd1.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50, "ItemNumber")
            cmd1.Parameters.Add("@OrderQty", SqlDbType.Int, 50, "OrderQty")
            cmd1.Parameters.Add("@Source", SqlDbType.VarChar, 50).Value = AccountID
            cmd1.Parameters.Add("@DateReq", SqlDbType.DateTime, 50, "DateReq")
            cmd1.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
            cmd1.Parameters.Add("@UnitPrice", SqlDbType.Decimal, 50, "UnitPrice")
            cmd1.Parameters.Add("@ShipMethodID", SqlDbType.Int, 10).Value = ShipMethodID
            cmd1.Parameters.Add("@AckDate", SqlDbType.VarChar, 50).Value = ""
            cmd1.Parameters.Add("@DateRaised", SqlDbType.DateTime, 50).Value = Now
            cmd1.Parameters.Add("@StatusID", SqlDbType.Int, 10).Value = StatusID
            cmd1.Parameters.Add("@OrderLoaded", SqlDbType.Int, 10).Value = OrderLoaded
            cmd1.Parameters.Add("@PurchaseContractNo", SqlDbType.VarChar, 50, "ContractNo")
            cmd1.Parameters.Add("@PurchaseReference", SqlDbType.VarChar, 50).Value = ponum
            cmd1.CommandType = CommandType.StoredProcedure

            da.UpdateCommand = cmd1

            da.Update(dt)

            tn.Commit()
        Catch ex As Exception
            ' A failure on any row rolls back all rows already written in this call. Unlike the
            ' load functions, this ServerException carries the UserID.
            tn.Rollback()
            Dim errstr As String = "InvSRODB , Database Error 2 "
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New ServerException(errstr, ex, UserID)
        Finally
            If cnn Is Nothing = False Then
                cnn.Close()
            End If
        End Try


    End Sub 'sroRel


    ''' <summary>
    ''' Applies the same shortfall test as sroLoad, but to items with BuildBuy 0 and NonStock 0. It
    ''' has no supplier join and takes LeadTime from the item's DefaultLeadTime.
    ''' </summary>
    Public Shared Function sroLoadBuild(ByVal LocationTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim sp As String
        Dim invcond As String = ""
        If LocationTypeID = 0 Then

            invcond = ""

        Else

            invcond = " and inv_sf.LocationTypeID=@LocTyID "
        End If

        sp = "Select  i.ItemNumber,ItemDesc as [Description] ,i.ProcessID" _
             & ", i.ReOrderLevel,i.ReOrderQty,i.Unit as UnitQty, i.UnitDesc as UnitDescription,i.DefaultLeadTime as LeadTime " _
             & " from inv_in i " _
             & " where " _
             & " i.NonStock=0 and i.BuildBuy=0 " _
              & " and i.ReOrderLevel > " _
             & " isnull((Select sum(inv_sf.LocStock) from inv_sf where inv_sf.ItemNumber=i.ItemNumber " & invcond & "),0)" _
             & " +isnull((Select sum(stk.OrderQty) from pro_cur stk where stk.ItemNumber=i.ItemNumber and stk.ItemOrderSourceID=1),0)" _
             & "  " _
             & " order by i.ItemNumber"

        Dim dt As New DataTable
        Dim cnn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        Dim cmd As New SqlCommand(sp, cnn)

        cmd.Parameters.Add("@LocTyID", SqlDbType.Int, 50).Value = LocationTypeID

        cmd.CommandType = CommandType.Text

        da.SelectCommand = cmd
        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim errstr As String = "InvSRODB , Database Error 3  "
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New ServerException(errstr, ex, 0)
        Finally
            If cnn Is Nothing = False Then
                cnn.Close()
            End If
        End Try

        Return dt


    End Function


End Class
