' Serves as the server-side data access layer for inventory items. It covers lookup lists, item
' detail, supply and stock analysis, locations, searches, usage, images, the catalog, selling
' price breaks, fixed build costs, similar and linked items, stock allocations and counts. Every
' member is Shared and the class holds no fields, so calls share nothing but the database and can
' be made in any order. Each call builds its own SqlConnection from My.Settings.currentDBstr, runs
' stored procedures or inline T-SQL, and closes the connection before it returns. On a database
' failure every method logs a numbered message through ErrorMsgWrite.WriteMsg and rethrows it as
' rem_gen.ServerException, with the original exception inside.
Imports System.Data.SqlClient
Public Class InvBaseDB

    ''' <summary>
    ''' Loads every lookup list in one round trip. The batch yields nine result sets, which Fill
    ''' stores as tables named Table, Table1 and so on through Table8, in the order of the SELECTs.
    ''' Callers find a list by its position, so inserting or reordering a SELECT shifts every later
    ''' table.
    ''' </summary>
    Public Shared Function attributes(ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim sqlStrg As String
        ' Combined joins type and code, so type 'Store' with code 'S1' gives 'Store (S1)'. In the
        ' bm_ty list, str() right-aligns the ID in ten characters, so LevelsID 3 with Levels 'Top'
        ' gives nine spaces, '3:', six spaces and 'Top'. NOLOCK reads without taking shared locks,
        ' so the lists can show uncommitted rows.
        sqlStrg = "Select ItemType,ItemTypeID from inv_ty (NOLOCK) order by ItemType; Select ItemClass,ItemClassID  from inv_class (NOLOCK) order by ItemClass; Select ItemMaterial,ItemMaterialID from inv_mat (NOLOCK) order by ItemMaterial; Select LocationType,LocationCode,LocationType+' ('+LocationCode+')' as Combined,LocationTypeID from inv_loc_ty (NOLOCK) order by LocationCode; Select PriceType,PriceTypeID from inv_sp_ty (NOLOCK) order by PriceType; Select TransactionType,TransactionTypeID from inv_trn_ty (NOLOCK) order by TransactionType; SELECT Levels, LevelsID ,str(LevelsID)+':      '+Levels as Both FROM bm_ty (NOLOCK) ORDER BY LevelsID; Select Code+': '+TypeDC as Both,TypeDC,Code,TypeID from inv_dc_type order by Code Select Code+': '+TypeRJ as Both,TypeRJ,Code,TypeID from inv_rj_ty order by Code"
        Dim conn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim ds As New DataSet
        Dim sqlDA As New SqlClient.SqlDataAdapter()
        Dim sqlComm As New SqlClient.SqlCommand(sqlStrg, conn)
        sqlComm.CommandType = CommandType.Text
        sqlDA.SelectCommand = sqlComm
        Try
            ' The connection is never opened here, so Fill opens it itself and closes it again
            ' afterwards, whether the fill succeeds or fails.
            sqlDA.Fill(ds)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 1"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Fills a DataSet from inv_details_load, keyed only by item number. Each result set the
    ''' procedure returns becomes its own table, in order.
    ''' </summary>
    Public Shared Function Details(ByVal ItemNo As String, ByVal ConsignmentLocation As Integer, _
                                    ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim dsDetails As New DataSet
        Dim sqlConn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Try
            ' Because the connection is opened explicitly, Fill leaves it open afterwards, and the
            ' Finally block is what closes it on both success and failure.
            If sqlConn.State <> ConnectionState.Open Then
                sqlConn.Open()
            End If
            Dim sqlDA As New System.Data.SqlClient.SqlDataAdapter
            Dim sqlComm As New System.Data.SqlClient.SqlCommand("inv_details_load", sqlConn)
            ' As a VarChar(50) parameter, an item number longer than 50 characters is cut to 50
            ' before it reaches the procedure. The same limit holds wherever @ItemNumber is sized
            ' 50 below.
            sqlComm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo
            sqlComm.CommandType = CommandType.StoredProcedure
            sqlDA.SelectCommand = sqlComm
            sqlDA.Fill(dsDetails)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 2"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then
                sqlConn.Close()
            End If
        End Try
        Return dsDetails
    End Function


    ''' <summary>
    ''' Follows the same open, fill and close pattern as Details, reading build and purchase data
    ''' for one item from inv_buildpurch_load.
    ''' </summary>
    Public Shared Function BuildSupply(ByVal ItemNo As String, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim dsDetails As New DataSet
        Dim sqlConn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Try
            If sqlConn.State <> ConnectionState.Open Then
                sqlConn.Open()
            End If
            Dim sqlDA As New System.Data.SqlClient.SqlDataAdapter
            Dim sqlComm As New System.Data.SqlClient.SqlCommand("inv_buildpurch_load", sqlConn)
            sqlComm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo
            sqlComm.CommandType = CommandType.StoredProcedure
            sqlDA.SelectCommand = sqlComm
            sqlDA.Fill(dsDetails)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 3"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then
                sqlConn.Close()
            End If
        End Try
        Return dsDetails
    End Function

    ''' <summary>
    ''' Follows the same open, fill and close pattern as Details against inv_stockanalysis_load.
    ''' StockAnalysisUpdate is the method in this class that calls inv_stockanalysis_update.
    ''' </summary>
    Public Shared Function StockAnalysis(ByVal ItemNo As String, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim dsDetails As New DataSet
        Dim sqlConn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Try
            If sqlConn.State <> ConnectionState.Open Then
                sqlConn.Open()
            End If
            Dim sqlDA As New System.Data.SqlClient.SqlDataAdapter
            Dim sqlComm As New System.Data.SqlClient.SqlCommand("inv_stockanalysis_load", sqlConn)
            sqlComm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo
            sqlComm.CommandType = CommandType.StoredProcedure
            sqlDA.SelectCommand = sqlComm
            sqlDA.Fill(dsDetails)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 4"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then
                sqlConn.Close()
            End If
        End Try
        Return dsDetails
    End Function

    ''' <summary>
    ''' Returns the location rows for one item from inv_index_locations. A caller that omits
    ''' StockTakeAllLocations sends 0 to the procedure. InvBuffer, ConsignmentLocation and StoreID
    ''' are passed through unchanged.
    ''' </summary>
    Public Shared Function Locations(ByVal UserID As Integer, ByVal userS As String, _
                                                            ByVal ItemNo As String, _
                                                            ByVal InvBuffer As Integer, _
                                                            ByVal ConsignmentLocation As Integer, _
                                                            ByVal StoreID As Integer, _
                                                            Optional ByVal StockTakeAllLocations As Integer = 0) As DataTable
        Dim dttable As New DataTable
        Dim sqlDA As New SqlClient.SqlDataAdapter
        Dim sqlConn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlComm As New SqlClient.SqlCommand("inv_index_locations", sqlConn)
        sqlComm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo
        ' The size argument has no effect on Int parameters, which are always four bytes. This
        ' holds for every Int parameter in this class.
        sqlComm.Parameters.Add("@InvBuffer", SqlDbType.Int, 10).Value = InvBuffer
        sqlComm.Parameters.Add("@ConsignmentLocation", SqlDbType.Int, 10).Value = ConsignmentLocation
        sqlComm.Parameters.Add("@StoreID", SqlDbType.Int, 10).Value = StoreID
        sqlComm.Parameters.Add("@StockTakeAllLocations", SqlDbType.Int, 10).Value = StockTakeAllLocations
        sqlComm.CommandType = CommandType.StoredProcedure
        sqlDA.SelectCommand = sqlComm
        Try
            ' Unlike in Details, the connection is still closed at this point, so Fill opens and
            ' closes it and the Close in Finally has nothing left to do.
            sqlDA.Fill(dttable)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 5"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then
                sqlConn.Close()
            End If
        End Try
        Return dttable
    End Function

    ''' <summary>
    ''' Writes the editable item header fields back in a single call to inv_details_update. The row
    ''' count from ExecuteNonQuery is discarded, so this method cannot tell whether any row matched
    ''' the item number.
    ''' </summary>
    Public Shared Sub DetailsUpdate(ByVal ItemNo As String, ByVal Itemdesc As String, _
                                            ByVal SupplierDesc As String, _
                                            ByVal BuildBuy As Integer, _
                                            ByVal UnitDesc As String, _
                                            ByVal Weight As Decimal, _
                                            ByVal ReOrderLevel As Integer, _
                                            ByVal ReOrderQty As Integer, _
                                            ByVal BaseUnit As Integer, _
                                            ByVal LevelsID As Integer, _
                                            ByVal NonStock As Integer, _
                                            ByVal ItemTypeID As Integer, _
                                            ByVal ItemMaterialID As Integer, _
                                            ByVal UserID As Integer, _
                                            ByVal userS As String)


        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlcomm As New SqlClient.SqlCommand("inv_details_update", sqlconn)

        sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo
        sqlcomm.Parameters.Add("@ItemDesc", SqlDbType.VarChar, 50).Value = Itemdesc
        sqlcomm.Parameters.Add("@SupplierDesc", SqlDbType.VarChar, 50).Value = SupplierDesc
        ' BuildBuy, LevelsID and NonStock are the same integer columns that ItemSearch filters on.
        ' There, BuildBuy joins inv_bb.BuildBuyID and LevelsID joins bm_ty.LevelsID.
        sqlcomm.Parameters.Add("@BuildBuy", SqlDbType.Int, 10).Value = BuildBuy
        sqlcomm.Parameters.Add("@UnitDesc", SqlDbType.VarChar, 50).Value = UnitDesc
        sqlcomm.Parameters.Add("@Weight", SqlDbType.Decimal, 50).Value = Weight
        sqlcomm.Parameters.Add("@ReOrderLevel", SqlDbType.Int, 50).Value = ReOrderLevel
        sqlcomm.Parameters.Add("@ReOrderQty", SqlDbType.Int, 50).Value = ReOrderQty
        sqlcomm.Parameters.Add("@BaseUnit", SqlDbType.Int, 50).Value = BaseUnit
        sqlcomm.Parameters.Add("@LevelsID", SqlDbType.Int, 50).Value = LevelsID
        sqlcomm.Parameters.Add("@NonStock", SqlDbType.Int, 50).Value = NonStock
        sqlcomm.Parameters.Add("@ItemTypeID", SqlDbType.Int, 50).Value = ItemTypeID
        sqlcomm.Parameters.Add("@ItemMaterialID", SqlDbType.Int, 50).Value = ItemMaterialID
        sqlcomm.CommandType = CommandType.StoredProcedure
        ' Here Open runs before the Try. A failure to connect therefore escapes as the raw
        ' exception, without the Error 6 log entry, whereas most later methods open inside the
        ' Try.
        If sqlconn.State <> ConnectionState.Open Then
            sqlconn.Open()
        End If
        Try
            sqlcomm.ExecuteNonQuery()
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 6"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Saves the build and supply fields through inv_build_update. BuildDetails is the only long
    ''' text and is sized 1500 characters. ResetCosts is sent as a plain integer for the procedure
    ''' to read.
    ''' </summary>
    Public Shared Sub BuildSupplyUpdate(ByVal ItemNo As String, ByVal Itemdesc As String, _
                                            ByVal SupplierDesc As String, _
                                            ByVal BuildDetails As String, _
                                            ByVal BuildProcessID As String, _
                                            ByVal LeadTime As Integer, _
                                            ByVal ResetCosts As Integer, _
                                            ByVal UserID As Integer, _
                                            ByVal userS As String)
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlcomm As New SqlClient.SqlCommand("inv_build_update", sqlconn)
        sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo
        sqlcomm.Parameters.Add("@ItemDesc", SqlDbType.VarChar, 50).Value = Itemdesc
        sqlcomm.Parameters.Add("@SupplierDesc", SqlDbType.VarChar, 50).Value = SupplierDesc
        sqlcomm.Parameters.Add("@BuildDetails", SqlDbType.VarChar, 1500).Value = BuildDetails
        sqlcomm.Parameters.Add("@BuildProcessID", SqlDbType.VarChar, 50).Value = BuildProcessID
        sqlcomm.Parameters.Add("@LeadTime", SqlDbType.Int, 50).Value = LeadTime
        sqlcomm.Parameters.Add("@ResetCosts", SqlDbType.Int, 50).Value = ResetCosts
        sqlcomm.CommandType = CommandType.StoredProcedure
        Try
            If sqlconn.State <> ConnectionState.Open Then
                sqlconn.Open()
            End If
            sqlcomm.ExecuteNonQuery()
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 7"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Updates one supplier row, identified by TransactionID, through inv_vu. The unit price
    ''' arrives as text and is sent as VarChar, so any conversion to a number happens inside the
    ''' database; an unparseable value surfaces as Error 8.
    ''' </summary>
    Public Shared Sub UpdateInvSupplier(ByVal TransactionID As Integer, ByVal LeadTime As Integer, _
                                                ByVal UnitPricePurch As String, _
                                                ByVal ShipMethodID As Integer, _
                                                ByVal MinQty As Integer, _
                                                ByVal UserID As Integer, _
                                                ByVal userS As String)
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlcomm As New SqlClient.SqlCommand("inv_vu", sqlconn)
        sqlcomm.Parameters.Add("@TransactionID", SqlDbType.Int, 50).Value = TransactionID
        sqlcomm.Parameters.Add("@LeadTime", SqlDbType.Int, 10).Value = LeadTime
        sqlcomm.Parameters.Add("@UnitPrice", SqlDbType.VarChar, 50).Value = UnitPricePurch
        sqlcomm.Parameters.Add("@ShipMethodID", SqlDbType.Int, 10).Value = ShipMethodID
        sqlcomm.Parameters.Add("@MinQty", SqlDbType.Int, 10).Value = MinQty
        sqlcomm.CommandType = CommandType.StoredProcedure
        Try
            If sqlconn.State <> ConnectionState.Open Then
                sqlconn.Open()
            End If
            sqlcomm.ExecuteNonQuery()
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 8"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The ID fields go as Int. Discontinued goes as a Bit, so True is stored as 1, the value the
    ''' wht 6 branch of ItemSearch selects on.
    ''' </summary>
    Public Shared Sub StockAnalysisUpdate(ByVal ItemNo As String, _
                                                ByVal Itemdesc As String, _
                                                ByVal SupplierDesc As String, _
                                                ByVal ItemClassID As Integer, _
                                                ByVal ItemTypeID As Integer, _
                                                ByVal ItemMaterialID As Integer, _
                                                ByVal Discontinued As Boolean, _
                                                ByVal UserID As Integer, _
                                                ByVal userS As String)

        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlcomm As New SqlClient.SqlCommand("inv_stockanalysis_update", sqlconn)
        sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo
        sqlcomm.Parameters.Add("@ItemDesc", SqlDbType.VarChar, 50).Value = Itemdesc
        sqlcomm.Parameters.Add("@SupplierDesc", SqlDbType.VarChar, 50).Value = SupplierDesc
        sqlcomm.Parameters.Add("@ItemClassID", SqlDbType.Int, 5).Value = ItemClassID
        sqlcomm.Parameters.Add("@ItemTypeID", SqlDbType.Int, 5).Value = ItemTypeID
        sqlcomm.Parameters.Add("@ItemMaterialID", SqlDbType.Int, 5).Value = ItemMaterialID
        sqlcomm.Parameters.Add("@Discontinued", SqlDbType.Bit, 1).Value = Discontinued
        sqlcomm.CommandType = CommandType.StoredProcedure
        Try
            If sqlconn.State <> ConnectionState.Open Then
                sqlconn.Open()
            End If
            sqlcomm.ExecuteNonQuery()
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 9"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Fills a DataSet from inv_order_details for one item, keeping each result set as a separate
    ''' table. The connection is left closed, so Fill opens and closes it.
    ''' </summary>
    Public Shared Function ViewOrders(ByVal ItemNo As String, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlda As New SqlClient.SqlDataAdapter
        Dim sqlcomm As New SqlClient.SqlCommand("inv_order_details", sqlconn)
        sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo
        sqlcomm.CommandType = CommandType.StoredProcedure
        sqlda.SelectCommand = sqlcomm
        Dim ds As New DataSet
        Try
            sqlda.Fill(ds)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 10"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Runs an ad hoc search over inv_in with the lookup names joined in and returns at most 10
    ''' rows per call. wht chooses which column AttributeID filters on, and ItemString is a prefix.
    ''' NextItem is the last key of the previous page, and rows must sort strictly after it, so a
    ''' caller pages forward by passing back the last key it received. The WHERE text always comes
    ''' from fixed strings, and every caller value is sent as a parameter.
    ''' </summary>
    Public Shared Function ItemSearch(ByVal AttributeID As Integer, ByVal ItemString As String, ByVal wht As String, ByVal NextItem As String, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        ' Appending % turns ItemString into a prefix match: 'AB' becomes 'AB%', which matches AB1
        ' and AB200 but not XAB. Any % or _ already in the string also act as wildcards. An empty
        ' or Nothing ItemString becomes '%', which matches everything.
        ItemString += "%"
        Dim sqlstrg As String
        Dim cndst As String = ""
        ' The default sort uses the same column as the default > @NextItem test, so paging and
        ' ordering walk the same sequence. The description searches below change both together.
        Dim cndstat As String = " order by inv.ItemNumber"


        ' wht is a String compared with numbers, so VB converts it first. Values 0 to 6 select a
        ' branch. Any other number leaves cndst empty, which returns the first 10 items by number
        ' with no filter. Text that is not numeric throws before the Try is reached.
        If wht = 0 Then
            ' For example, wht 0, AttributeID 4, ItemString 'BR' and NextItem 'BR0150' return up
            ' to 10 items of type 4 whose numbers start with BR and sort after BR0150. The first
            ' page can pass an empty NextItem, because any item number with visible characters
            ' sorts after it.
            cndst = " where ty.ItemTypeID =@AttributeID and inv.itemNumber Like @ItemNumberString and Inv.ItemNumber> @NextItem "
        ElseIf wht = 1 Then
            cndst = " where inv.ItemMaterialID =@AttributeID and inv.itemNumber Like @ItemNumberString and Inv.ItemNumber> @NextItem "
        ElseIf wht = 2 Then
            cndst = " where inv.LevelsID =@AttributeID and inv.itemNumber Like @ItemNumberString and Inv.ItemNumber> @NextItem "
        ElseIf wht = 3 Then
            cndst = " where inv.BuildBuy =@AttributeID and inv.itemNumber Like @ItemNumberString and Inv.ItemNumber> @NextItem "
        ElseIf wht = 4 Then
            cndst = " where inv.NonStock =@AttributeID and inv.itemNumber Like @ItemNumberString and Inv.ItemNumber> @NextItem "
        ElseIf wht = 5 Then
            ' Within wht 5, AttributeID chooses the text column instead of acting as a filter
            ' value: 0 searches the item number, 1 ItemDesc and 2 SupplierDesc. For 1 and 2,
            ' NextItem must be the last description seen, not an item number. Any other
            ' AttributeID leaves no WHERE clause.
            If AttributeID = 0 Then
                cndst = " where inv.itemNumber Like @ItemNumberString and Inv.ItemNumber> @NextItem "
            ElseIf AttributeID = 1 Then
                cndst = " where inv.ItemDesc Like @ItemNumberString and Inv.ItemDesc> @NextItem "
                cndstat = " order by inv.ItemDesc"
            ElseIf AttributeID = 2 Then
                cndst = " where inv.SupplierDesc Like @ItemNumberString and Inv.SupplierDesc> @NextItem "
                cndstat = " order by inv.SupplierDesc"
            End If
        ElseIf wht = 6 Then
            ' The discontinued listing ignores ItemString and NextItem, so every call returns the
            ' same first 10 discontinued items in ItemNumber order. The three parameters are still
            ' declared below, which SQL Server accepts even when the text does not use them.
            cndst = " where inv.Discontinued=1 "
        End If

        ' TOP 10 together with the appended ORDER BY sets the page size and the paging order. The
        ' LEFT JOINs keep items that have no type, material, level or build/buy match, and show
        ' 'n.a.' for the missing names. The wht 0 filter refers to the alias ty, so that join must
        ' stay in this FROM clause.
        sqlstrg = "Select top 10 isnull(ty.ItemType,'n.a.') as Category, inv.ItemNumber,Inv.ItemDesc as Description,inv.SupplierDesc as Description2,isnull(m.ItemMaterial,'n.a.') as Material,isnull(bm.Levels,'n.a.') as [BillofMaterial],isnull(b.BuildBuy,'n.a.') as BuildBuy ,inv.NonStock,inv.Unit,inv.Discontinued  from inv_in inv left join inv_ty ty on inv.itemTypeID=ty.ItemTypeId left Join inv_mat m on inv.ItemMaterialID= m.ItemMaterialID left Join bm_ty bm on inv.LevelsID =bm.LevelsID left Join inv_bb b on inv.BuildBuy=b.BuildBuyID" + cndst + cndstat
        Dim sqlda As New SqlClient.SqlDataAdapter
        Dim sqlcomm As New SqlClient.SqlCommand(sqlstrg, sqlconn)
        sqlcomm.Parameters.Add("@AttributeID", SqlDbType.Int, 50).Value = AttributeID
        sqlcomm.Parameters.Add("@ItemNumberString", SqlDbType.VarChar, 50).Value = ItemString
        sqlcomm.Parameters.Add("@NextItem", SqlDbType.VarChar, 50).Value = NextItem


        sqlcomm.CommandType = CommandType.Text
        sqlda.SelectCommand = sqlcomm

        Dim dta As New DataTable
        Try
            sqlda.Fill(dta)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 11"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
        Return dta
    End Function
    ''' <summary>
    ''' Returns one item's usage between fromDate and tillDate from inv_usage_load. The dates are
    ''' sent as DateTime, so a value outside that type's range, such as an unset Date in year 1,
    ''' fails inside the Try and is reported as Error 12.
    ''' </summary>
    Public Shared Function Usage(ByVal ItemNo As String, ByVal fromDate As Date, ByVal tillDate As Date, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim dta As New DataTable
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlda As New SqlClient.SqlDataAdapter
        Dim sqlcomm As New SqlClient.SqlCommand("inv_usage_load", sqlconn)
        sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo
        sqlcomm.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        sqlcomm.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate
        sqlcomm.CommandType = CommandType.StoredProcedure
        sqlda.SelectCommand = sqlcomm
        dta.Clear()
        Try
            sqlda.Fill(dta)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 12"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
        Return dta
    End Function
    ''' <summary>
    ''' Reads an item's alternate suppliers from inv_alternatesuppliers_load. Fill into a DataTable
    ''' keeps only the first result set, so any further sets the procedure returns are dropped.
    ''' </summary>
    Public Shared Function AlternateSupplier(ByVal ItemNo As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlcomm As New SqlClient.SqlCommand("inv_alternatesuppliers_load", sqlconn)
        sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo
        sqlcomm.CommandType = CommandType.StoredProcedure
        Dim sqlda As New SqlClient.SqlDataAdapter
        sqlda.SelectCommand = sqlcomm
        Dim dta As New DataTable
        Try
            sqlda.Fill(dta)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 13"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
        Return dta
    End Function
    ''' <summary>
    ''' Reads the image data for one item through inv_image_load into a single table, with Fill
    ''' opening and closing the connection.
    ''' </summary>
    Public Shared Function Image(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim dt As New DataTable
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlda As New SqlClient.SqlDataAdapter
        Dim sqlcomm As New SqlClient.SqlCommand("inv_image_load", sqlconn)
        sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        sqlcomm.CommandType = CommandType.StoredProcedure
        sqlda.SelectCommand = sqlcomm
        Try
            sqlda.Fill(dt)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 14"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Links an image ID, stored as text of up to 50 characters, to an item through
    ''' inv_image_insert. The connection is opened inside the Try, so a failure to connect is logged
    ''' as Error 15.
    ''' </summary>
    Public Shared Sub ImageInsert(ByVal ItemNumber As String, ByVal ImageID As String, ByVal UserID As Integer, ByVal userS As String)
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlcomm As New SqlClient.SqlCommand("inv_image_insert", sqlconn)
        sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        sqlcomm.Parameters.Add("@ImageID", SqlDbType.VarChar, 50).Value = ImageID
        sqlcomm.CommandType = CommandType.StoredProcedure
        Try
            sqlconn.Open()
            sqlcomm.ExecuteNonQuery()
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 15"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Sub

    Public Shared Sub ImageDelete(ByVal ItemNo As String, ByVal UserID As Integer, ByVal userS As String)
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        ' Blanks ImageID instead of deleting the row. The item keeps its inv_image row with an
        ' empty ImageID, and CatalogLoad still lists that row while DisplayInCatalog is 1. An
        ' unknown item number updates nothing and raises nothing.
        Dim sqlcomm As New SqlClient.SqlCommand("Update inv_image Set ImageID='' where ItemNumber =@ItemNumber", sqlconn)
        sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo
        sqlcomm.CommandType = CommandType.Text
        Try
            sqlconn.Open()
            sqlcomm.ExecuteNonQuery()
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 16"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Loads selling price rows from inv_sp_load, filtered by an item number string, the SingleItem
    ''' string and an item type ID.
    ''' </summary>
    Public Shared Function SPload(ByVal ItemNumber As String, ByVal SingleItem As String, ByVal ItemTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim dttable As New DataTable
        ' Nothing is replaced by an empty string because a parameter whose Value is Nothing is not
        ' sent at all. The procedure call would then fail on the missing argument.
        If ItemNumber Is Nothing Then
            ItemNumber = ""
        End If
        If SingleItem Is Nothing Then
            SingleItem = ""
        End If
        Dim sqlConn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlDA As New SqlClient.SqlDataAdapter
        Dim sqlComm As New SqlClient.SqlCommand("inv_sp_load", sqlConn)
        sqlComm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        sqlComm.Parameters.Add("@SingleItem", SqlDbType.VarChar, 50).Value = SingleItem
        sqlComm.Parameters.Add("@ItemTypeID", SqlDbType.Int, 10).Value = ItemTypeID
        sqlComm.CommandType = CommandType.StoredProcedure
        sqlDA.SelectCommand = sqlComm
        Try
            sqlDA.Fill(dttable)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 17"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then
                sqlConn.Close()
            End If
        End Try
        Return dttable
    End Function

    ''' <summary>
    ''' Builds the catalog list. Both variants inner join inv_image on DisplayInCatalog = 1, so only
    ''' items with a row marked that way appear.
    ''' </summary>
    Public Shared Function CatalogLoad(ByVal ItemTypeID As Integer, ByVal PriceTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim criteria1 As String = ""
        Dim criteria2 As String = ""
        Dim sqlstrg As String = ""
        ' An ItemTypeID of 0 or less means all types, while a positive value appends the type
        ' filter. The no-price variant has no WHERE clause, so this ' and ...' text extends the
        ' join's ON clause, which filters the same way for an inner join.
        If ItemTypeID > 0 Then criteria1 = " and inv.ItemTypeID=@ItemTypeID"

        ' A positive PriceTypeID returns one row per inv_sp price break of that type, so an item
        ' with three breaks appears three times. A PriceTypeID of 0 returns one row per catalog
        ' image row, with no price columns. In both variants UnitQty is Unit converted to varchar,
        ' so the column arrives as text.
        If PriceTypeID > 0 Then
            sqlstrg = "Select s.ItemNumber,inv.itemDesc as Description,s.QtyBreak as MinQty,s.UnitPrice,convert(varchar(50),inv.Unit) as UnitQty,inv.UnitDesc as UnitDescription,isnull(im.ImageID,'') as ImageID,isnull(im.DisplayTitle,'') as DisplayTitle,isnull(im.DescriptionText1,'') as DescriptionText1,isnull(DescriptionText2,'') as DescriptionText2 from inv_sp s join inv_in inv on s.ItemNumber=inv.ItemNumber  join inv_image im on inv.ItemNumber=im.ItemNumber and im.DisplayInCatalog=1 where s.PriceTypeID=@PriceTypeID" + criteria1 + " order by s.ItemNumber"
        ElseIf PriceTypeID = 0 Then
            sqlstrg = "Select im.ItemNumber,inv.itemDesc as Description,convert(varchar(50),inv.Unit) as UnitQty,inv.UnitDesc as UnitDescription,isnull(im.ImageID,'') as ImageID,isnull(im.DisplayTitle,'') as DisplayTitle,isnull(im.DescriptionText1,'') as DescriptionText1,isnull(DescriptionText2,'') as DescriptionText2 from inv_image im join inv_in inv on im.ItemNumber=inv.ItemNumber and im.DisplayInCatalog=1" + criteria1 + " order by im.ItemNumber"
        End If
        Dim dttable As New DataTable
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlda As New SqlClient.SqlDataAdapter
        Dim sqlcomm As New SqlClient.SqlCommand(sqlstrg, sqlconn)
        ' Both parameters are always declared, even when the chosen text references only one of
        ' them or neither.
        sqlcomm.Parameters.Add("@ItemTypeID", SqlDbType.Int, 10).Value = ItemTypeID
        sqlcomm.Parameters.Add("@PriceTypeID", SqlDbType.Int, 10).Value = PriceTypeID
        sqlcomm.CommandType = CommandType.Text
        sqlda.SelectCommand = sqlcomm
        Try
            sqlda.Fill(dttable)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 18"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
        Return dttable
    End Function

    ''' <summary>
    ''' Adds a price break through inv_sp_insert. It returns the first column of the first row the
    ''' procedure selects, converted with CInt.
    ''' </summary>
    Public Shared Function SPInsert(ByVal ItemNo As String, ByVal UnitPrice As Decimal, ByVal PriceTypeID As Integer, ByVal LeadTime As Integer, ByVal QtyBreak As Integer, ByVal UserID As Integer, ByVal userS As String) As Integer
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlcomm As New SqlClient.SqlCommand("inv_sp_insert", sqlconn)
        sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo
        sqlcomm.Parameters.Add("@UnitPrice", SqlDbType.Decimal, 50).Value = UnitPrice
        sqlcomm.Parameters.Add("@PriceTypeID", SqlDbType.Int, 10).Value = PriceTypeID
        sqlcomm.Parameters.Add("@LeadTime", SqlDbType.Int, 10).Value = LeadTime
        sqlcomm.Parameters.Add("@QtyBreak", SqlDbType.Int, 10).Value = QtyBreak
        sqlcomm.CommandType = CommandType.StoredProcedure
        Try
            sqlconn.Open()
            ' The Return inside the Try still runs the Close in Finally. If the procedure selects
            ' no row, ExecuteScalar gives Nothing and CInt turns that into 0. A NULL comes back as
            ' DBNull, which CInt cannot convert, so it is reported as Error 19.
            Return CInt(sqlcomm.ExecuteScalar())
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 19"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Inserts one price break per DataTable row through the same procedure as SPInsert, reusing
    ''' one open connection and discarding each scalar result. Every row needs the columns
    ''' ItemNumber, UnitPrice, PriceTypeID, LeadTime and QtyBreak, and a missing column throws
    ''' inside the Try. The loop runs without a transaction, so rows before a failing one are
    ''' already inserted. An empty table opens and closes the connection and inserts nothing.
    ''' </summary>
    Public Shared Sub SPInsertBulk(ByVal dt As DataTable, ByVal UserID As Integer, ByVal userS As String)
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Try
            sqlconn.Open()
            For i As Integer = 0 To dt.Rows.Count - 1
                ' A new command is built for each row so that parameters from one row never carry
                ' over to the next. DBNull cells are sent to the procedure as SQL NULL.
                Dim sqlcomm As New SqlClient.SqlCommand("inv_sp_insert", sqlconn)
                sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = dt.Rows(i)("ItemNumber")
                sqlcomm.Parameters.Add("@UnitPrice", SqlDbType.Decimal, 50).Value = dt.Rows(i)("UnitPrice")
                sqlcomm.Parameters.Add("@PriceTypeID", SqlDbType.Int, 10).Value = dt.Rows(i)("PriceTypeID")
                sqlcomm.Parameters.Add("@LeadTime", SqlDbType.Int, 10).Value = dt.Rows(i)("LeadTime")
                sqlcomm.Parameters.Add("@QtyBreak", SqlDbType.Int, 10).Value = dt.Rows(i)("QtyBreak")
                sqlcomm.CommandType = CommandType.StoredProcedure
                sqlcomm.ExecuteScalar()

            Next
            Return
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 19.5"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Updates an existing price break identified by its BigInt PriceBreakID. The procedure
    ''' receives UnitPrice, PriceTypeID, LeadTime and QtyBreak on every call, not only the values
    ''' that changed.
    ''' </summary>
    Public Shared Sub SPUpdate(ByVal PriceBreakID As Long, ByVal UnitPrice As Decimal, ByVal PriceTypeID As Integer, ByVal LeadTime As Integer, ByVal QtyBreak As Integer, ByVal UserID As Integer, ByVal userS As String)
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlcomm As New SqlClient.SqlCommand("inv_sp_update", sqlconn)
        sqlcomm.Parameters.Add("@PriceBreakID", SqlDbType.BigInt, 50).Value = PriceBreakID
        sqlcomm.Parameters.Add("@UnitPrice", SqlDbType.Decimal, 19).Value = UnitPrice
        sqlcomm.Parameters.Add("@PriceTypeID", SqlDbType.Int, 10).Value = PriceTypeID
        sqlcomm.Parameters.Add("@LeadTime", SqlDbType.Int, 10).Value = LeadTime
        sqlcomm.Parameters.Add("@QtyBreak", SqlDbType.Int, 10).Value = QtyBreak
        sqlcomm.CommandType = CommandType.StoredProcedure
        Try
            sqlconn.Open()
            sqlcomm.ExecuteNonQuery()
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 20"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' PriceBreakID is an Integer here but a Long in SPUpdate. It widens into the BigInt parameter,
    ''' so this method cannot carry an ID above Integer.MaxValue.
    ''' </summary>
    Public Shared Sub SPDelete(ByVal PriceBreakID As Integer, ByVal UserID As Integer, ByVal userS As String)
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlcomm As New SqlClient.SqlCommand("inv_sp_delete", sqlconn)
        sqlcomm.Parameters.Add("@PriceBreakID", SqlDbType.BigInt, 50).Value = PriceBreakID
        sqlcomm.CommandType = CommandType.StoredProcedure
        Try
            sqlconn.Open()
            sqlcomm.ExecuteNonQuery()
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 21"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same Nothing-to-empty normalisation as SPload to all three strings before
    ''' calling inv_buildfixed_load with the search ID and attribute.
    ''' </summary>
    Public Shared Function BuildFixedLoad(ByVal ItemNumber As String, ByVal SingleItem As String, ByVal SearchID As Integer, ByVal SearchAttribute As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim dttable As New DataTable
        If ItemNumber Is Nothing Then
            ItemNumber = ""
        End If
        If SingleItem Is Nothing Then
            SingleItem = ""
        End If
        If SearchAttribute Is Nothing Then
            SearchAttribute = ""
        End If
        Dim sqlConn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlDA As New SqlClient.SqlDataAdapter
        Dim sqlComm As New SqlClient.SqlCommand("inv_buildfixed_load", sqlConn)
        sqlComm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        sqlComm.Parameters.Add("@SingleItem", SqlDbType.VarChar, 50).Value = SingleItem
        sqlComm.Parameters.Add("@SearchID", SqlDbType.Int, 10).Value = SearchID
        sqlComm.Parameters.Add("@SearchAttribute", SqlDbType.VarChar, 50).Value = SearchAttribute
        sqlComm.CommandType = CommandType.StoredProcedure
        sqlDA.SelectCommand = sqlComm
        Try
            sqlDA.Fill(dttable)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 22"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then
                sqlConn.Close()
            End If
        End Try
        Return dttable
    End Function


    ''' <summary>
    ''' Adds a fixed build cost for an item. UnitValue and Units arrive as text and go as VarChar,
    ''' which leaves any numeric parsing to the procedure.
    ''' </summary>
    Public Shared Sub BuildFixedInsert(ByVal ItemNo As String, ByVal UnitValue As String, ByVal Units As String, ByVal CostTypeID As Integer, ByVal UserID As Integer, ByVal userS As String)
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlcomm As New SqlClient.SqlCommand("inv_buildfixed_insert", sqlconn)
        sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo
        sqlcomm.Parameters.Add("@UnitValue", SqlDbType.VarChar, 50).Value = UnitValue
        sqlcomm.Parameters.Add("@Units", SqlDbType.VarChar, 50).Value = Units
        sqlcomm.Parameters.Add("@CostTypeID", SqlDbType.Int, 10).Value = CostTypeID
        sqlcomm.CommandType = CommandType.StoredProcedure
        Try
            sqlconn.Open()
            sqlcomm.ExecuteNonQuery()
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 23"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Updates one fixed cost row located by CostID alone, since no item number is sent. It also
    ''' replaces the row's CodeID and both values.
    ''' </summary>
    Public Shared Sub BuildFixedUpdate(ByVal CostID As Integer, ByVal CodeID As Integer, ByVal UnitValue As String, ByVal Units As String, ByVal UserID As Integer, ByVal userS As String)
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlcomm As New SqlClient.SqlCommand("inv_buildfixed_update", sqlconn)
        sqlcomm.Parameters.Add("@CostID", SqlDbType.Int, 10).Value = CostID
        sqlcomm.Parameters.Add("@CodeID", SqlDbType.Int, 10).Value = CodeID
        sqlcomm.Parameters.Add("@UnitValue", SqlDbType.VarChar, 50).Value = UnitValue
        sqlcomm.Parameters.Add("@Units", SqlDbType.VarChar, 50).Value = Units
        sqlcomm.CommandType = CommandType.StoredProcedure
        Try
            sqlconn.Open()
            sqlcomm.ExecuteNonQuery()
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 24"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Removes one fixed cost row by CostID through inv_buildfixed_delete, with a failure reported
    ''' as Error 25.
    ''' </summary>
    Public Shared Sub BuildFixedDelete(ByVal CostID As Integer, ByVal UserID As Integer, ByVal userS As String)
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlcomm As New SqlClient.SqlCommand("inv_buildfixed_delete", sqlconn)
        sqlcomm.Parameters.Add("@CostID", SqlDbType.Int, 10).Value = CostID
        sqlcomm.CommandType = CommandType.StoredProcedure
        Try
            sqlconn.Open()
            sqlcomm.ExecuteNonQuery()
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 25"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Sub


    Public Shared Sub deleteItem(ByVal ItemNo As String, ByVal UserID As Integer, ByVal userS As String)
        ' One batch of seven DELETE statements sharing @ItemNumber removes the item and the rows
        ' that refer to it. bm_prs rows go whether the item is the parent or the ChildItem, and
        ' inv_sim rows go whether it is the item or the Similar entry. inv_in comes last, after
        ' every other table keyed on the item. The batch runs without an explicit transaction.
        Dim sqlstring As String = "Delete bm_prs Where ItemNumber = @ItemNumber or ChildItem=@ItemNumber Delete cu_con where ItemNumber = @ItemNumber Delete inv_sim where ItemNumber = @ItemNumber or Similar = @ItemNumber Delete inv_sf where ItemNumber = @ItemNumber Delete pro_cur where ItemNumber = @ItemNumber Delete su_con where ItemNumber = @ItemNumber Delete inv_in Where ItemNumber = @ItemNumber"
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlcomm As New SqlClient.SqlCommand(sqlstring, sqlconn)
        sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo
        sqlcomm.CommandType = CommandType.Text
        Try
            sqlconn.Open()
            sqlcomm.ExecuteNonQuery()
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 26"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads an item's transactions from inv_trans_load. Unlike Usage, it passes only a start date.
    ''' </summary>
    Public Shared Function loadInvTrans(ByVal ItemNo As String, ByVal fromDate As Date, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim dttable As New DataTable
        Dim sqlDA As New SqlClient.SqlDataAdapter
        Dim sqlConn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlComm As New SqlClient.SqlCommand("inv_trans_load", sqlConn)
        sqlComm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNo

        sqlComm.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        sqlComm.CommandType = CommandType.StoredProcedure
        sqlDA.SelectCommand = sqlComm
        Try
            sqlDA.Fill(dttable)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 27"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then
                sqlConn.Close()
            End If
        End Try
        Return dttable
    End Function
    ''' <summary>
    ''' Saves an item's catalog fields: an image ID, a title of up to 75 characters and two text
    ''' blocks of up to 500 characters each. DisplayInCatalog is sent as an integer, and CatalogLoad
    ''' lists only inv_image rows where that column is 1.
    ''' </summary>
    Public Shared Sub CatalogSave(ByVal ItemNumber As String, ByVal ImageID As String, ByVal displaytitle As String, ByVal descriptiontext1 As String, ByVal descriptiontext2 As String, ByVal displayincatalog As Integer, ByVal UserID As Integer, ByVal userS As String)   'inv_catalog_update
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlcomm As New SqlClient.SqlCommand("inv_catalog_update", sqlconn)
        sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        sqlcomm.Parameters.Add("@ImageID", SqlDbType.VarChar, 50).Value = ImageID
        sqlcomm.Parameters.Add("@DisplayTitle", SqlDbType.VarChar, 75).Value = displaytitle
        sqlcomm.Parameters.Add("@DescriptionText1", SqlDbType.VarChar, 500).Value = descriptiontext1
        sqlcomm.Parameters.Add("@DescriptionText2", SqlDbType.VarChar, 500).Value = descriptiontext2
        sqlcomm.Parameters.Add("@DisplayinCatalog", SqlDbType.Int, 50).Value = displayincatalog
        sqlcomm.CommandType = CommandType.StoredProcedure
        Try
            If sqlconn.State <> ConnectionState.Open Then
                sqlconn.Open()
            End If
            sqlcomm.ExecuteNonQuery()
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 29"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Keeps each result set returned by inv_sim_linked_load as its own table in one DataSet, with
    ''' Fill managing the connection.
    ''' </summary>
    Public Shared Function loadSimilarLinked(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim ds As New DataSet
        Dim sqlDA As New SqlClient.SqlDataAdapter
        Dim sqlConn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlComm As New SqlClient.SqlCommand("inv_sim_linked_load", sqlConn)
        sqlComm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        sqlComm.CommandType = CommandType.StoredProcedure
        sqlDA.SelectCommand = sqlComm
        Try
            sqlDA.Fill(ds)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 30"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then
                sqlConn.Close()
            End If
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Assigns or removes a similar or linked item in one call to inv_sim_link_delete_insert,
    ''' inside an explicit transaction that is committed right after the call. SL and AssignDeAssign
    ''' are passed through for the procedure to act on.
    ''' </summary>
    Public Shared Sub InsDelSimilarLinked(ByVal ItemNumber As String, ByVal Similar As String, ByVal Linked As String, ByVal SL As String, ByVal AssignDeAssign As Integer, ByVal UserID As Integer, ByVal userS As String)
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        ' Nothing becomes an empty string so both parameters are always sent, whichever one the
        ' caller filled.
        If Similar Is Nothing Then
            Similar = ""
        End If
        If Linked Is Nothing Then
            Linked = ""
        End If

        ' The connection is opened and the transaction begun before the Try, so a connection
        ' failure escapes as the raw exception without an Error 31 entry. If the call fails,
        ' closing the connection in Finally rolls back the uncommitted transaction.
        sqlconn.Open()
        Dim sqltrans As SqlClient.SqlTransaction = sqlconn.BeginTransaction
        ' The command must be given sqltrans. SqlClient refuses to run a command on a connection
        ' with a pending local transaction unless the command's Transaction is set.
        Dim sqlcomm As New SqlClient.SqlCommand("inv_sim_link_delete_insert", sqlconn, sqltrans)
        sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        sqlcomm.Parameters.Add("@Similar", SqlDbType.VarChar, 50).Value = Similar
        sqlcomm.Parameters.Add("@Linked", SqlDbType.VarChar, 50).Value = Linked
        sqlcomm.Parameters.Add("@SL", SqlDbType.VarChar, 50).Value = SL
        sqlcomm.Parameters.Add("@AssignDeAssign", SqlDbType.Int, 10).Value = AssignDeAssign
        sqlcomm.CommandType = CommandType.StoredProcedure

        Try
            sqlcomm.ExecuteNonQuery()
            sqltrans.Commit()
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 31"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Calls inv_del_sa for one job, item and store location, passing the quantity and the user ID.
    ''' The call runs in its own transaction, which is committed only when the procedure succeeds.
    ''' </summary>
    Public Shared Sub SADelete(ByVal JobNo As String, ByVal ItemNumber As String, ByVal StoreLocation As String, ByVal Qtya As Integer, ByVal UserID As Integer, ByVal userS As String)
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        sqlconn.Open()
        Dim sqltrans As SqlClient.SqlTransaction = sqlconn.BeginTransaction
        Dim sqlcomm As New SqlClient.SqlCommand("inv_del_sa", sqlconn, sqltrans)
        sqlcomm.Parameters.Add("@JobNo", SqlDbType.VarChar, 50).Value = JobNo
        sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        sqlcomm.Parameters.Add("@StoreLocation", SqlDbType.VarChar, 50).Value = StoreLocation
        sqlcomm.Parameters.Add("@Qtya", SqlDbType.Int, 10).Value = Qtya
        sqlcomm.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID

        sqlcomm.CommandType = CommandType.StoredProcedure

        Try
            sqlcomm.ExecuteNonQuery()
            sqltrans.Commit()
        Catch ex As Exception
            ' Rollback sits in its own empty Catch so that a rollback failure, such as after the
            ' server has already ended the transaction, cannot replace the original exception
            ' reported as Error 32.
            Try
                sqltrans.Rollback()
            Catch
            End Try
            Dim Msg As String = "InvBaseDB , Database Error 32"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Calls inv_sa_issue with the same transaction and rollback pattern as SADelete, adding
    ''' TransactionTypeID. In this signature TransactionTypeID comes between UserID and userS, so
    ''' positional callers must keep that order.
    ''' </summary>
    Public Shared Sub SAIssue(ByVal JobNo As String, ByVal ItemNumber As String, ByVal StoreLocation As String, ByVal Qtya As Integer, ByVal UserID As Integer, ByVal TransactionTypeID As Integer, ByVal userS As String)
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        sqlconn.Open()
        Dim sqltrans As SqlClient.SqlTransaction = sqlconn.BeginTransaction
        Dim sqlcomm As New SqlClient.SqlCommand("inv_sa_issue", sqlconn, sqltrans)
        sqlcomm.Parameters.Add("@JobNo", SqlDbType.VarChar, 50).Value = JobNo
        sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        sqlcomm.Parameters.Add("@StoreLocation", SqlDbType.VarChar, 50).Value = StoreLocation
        sqlcomm.Parameters.Add("@Qtya", SqlDbType.Int, 10).Value = Qtya
        sqlcomm.Parameters.Add("@UserID", SqlDbType.Int, 10).Value = UserID
        sqlcomm.Parameters.Add("@TransactionTypeID", SqlDbType.Int, 10).Value = TransactionTypeID

        sqlcomm.CommandType = CommandType.StoredProcedure

        Try
            sqlcomm.ExecuteNonQuery()
            sqltrans.Commit()
        Catch ex As Exception
            Try
                sqltrans.Rollback()
            Catch
            End Try
            ErrorMsgWrite.WriteMsg("InvBaseDB , Database Error 33", ex.Message, False)
            ' Here the caller's UserID is the third ServerException argument, where most other
            ' methods pass 0.
            Throw New rem_gen.ServerException("InvBaseDB , Database Error 33", ex, UserID)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try
    End Sub
    Public Shared Sub AvgInvPriceUpdate(ByVal ItemNumber As String, ByVal AvgUnitPrice As Decimal, ByVal UserID As Integer, ByVal userS As String)
        Dim sqlconn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        ' Writes the average unit price straight into inv_in.AvgVal with inline SQL. An unknown
        ' item number updates zero rows and raises nothing.
        Dim sqlcomm As New SqlClient.SqlCommand("Update inv_in set AvgVal= @AvgInvPrice where ItemNumber=@ItemNumber", sqlconn)
        sqlcomm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        sqlcomm.Parameters.Add("@AvgInvPrice", SqlDbType.Decimal, 50).Value = AvgUnitPrice
        sqlcomm.CommandType = CommandType.Text

        Try
            sqlconn.Open()
            sqlcomm.ExecuteNonQuery()
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg("InvBaseDB , Database Error 35", ex.Message, False)
            Throw New rem_gen.ServerException("InvBaseDB , Database Error 35", ex, UserID)
        Finally
            If sqlconn IsNot Nothing Then
                sqlconn.Close()
            End If
        End Try

    End Sub


    ''' <summary>
    ''' When All is 1, returns one row holding four counts: all items in inv_in, and the inv_sf
    ''' location rows for LocationTypeID 1, 2 and 3. Those three columns are aliased Inv, QA and
    ''' VMI.
    ''' </summary>
    Public Shared Function Count(ByVal fromDate As Date, ByVal tillDate As Date, ByVal All As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim sqlstrg As String = ""
        If All = 1 Then
            ' Counting into variables and then selecting them together yields a single result set.
            ' Fill into one DataTable therefore gets one row with all four columns.
            ' COUNT(ItemNumber) skips rows whose ItemNumber is NULL.
            sqlstrg = "Declare @InvCount int,@LocCountInv int,@LocCountQA int, @LocCountVMI int " & _
                          " Select @InvCount=Count(ItemNumber)  from inv_in " & _
                          " Select @LocCountInv=Count(ItemNumber) from inv_sf where LocationTypeID=1" & _
                          " Select @LocCountQA=Count(ItemNumber) from inv_sf where LocationTypeID=2" & _
                          " Select @LocCountVMI=Count(ItemNumber) from inv_sf where LocationTypeID=3" & _
                          " Select @InvCount as InvCount,@LocCountInv as LocCountInv,@LocCountQA as LocCountQA,@LocCountVMI as LocCountVMI "
        End If
        Dim dt As New DataTable
        Dim sqlConn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Try
            If sqlConn.State <> ConnectionState.Open Then
                sqlConn.Open()
            End If
            Dim sqlDA As New System.Data.SqlClient.SqlDataAdapter
            Dim sqlComm As New System.Data.SqlClient.SqlCommand(sqlstrg, sqlConn)
            sqlComm.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
            sqlComm.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate
            sqlComm.CommandType = CommandType.Text
            sqlDA.SelectCommand = sqlComm
            sqlDA.Fill(dt)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 36"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then
                sqlConn.Close()
            End If
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Fills report data from inv_rpt_stk_tk_mat, passing TypeID, Val and All unchanged for the
    ''' procedure to interpret.
    ''' </summary>
    Public Shared Function LocationsRptByCategory(ByVal TypeID As Integer, ByVal Val As Integer, ByVal All As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim sqlDA As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim sqlConn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlComm As New SqlClient.SqlCommand("inv_rpt_stk_tk_mat", sqlConn)
        sqlComm.Parameters.Add("@TypeID", SqlDbType.Int, 50).Value = TypeID
        sqlComm.Parameters.Add("@Val", SqlDbType.Int, 10).Value = Val
        sqlComm.Parameters.Add("@All", SqlDbType.Int, 10).Value = All
        sqlComm.CommandType = CommandType.StoredProcedure
        sqlDA.SelectCommand = sqlComm

        Try
            sqlDA.Fill(dt)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 37"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then
                sqlConn.Close()
            End If
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Returns two one-row tables for one item: SF, the sum of LocStock from inv_sf, and SR, the
    ''' sum of Qtya from inv_sa.
    ''' </summary>
    Public Shared Function getItemStock(ByVal ItemNumber As String, ByVal LocationTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim sqlCriteria As String = ""
        ' A LocationTypeID of 0 means all location types. A positive value adds the same filter to
        ' both SELECTs. A negative value matches neither branch, so it too leaves both queries
        ' unfiltered.
        If LocationTypeID = 0 Then
            sqlCriteria = ""
        ElseIf LocationTypeID > 0 Then
            sqlCriteria = "and LocationTypeID=@LocationTypeID "
        End If
        Dim sqlstrg As String = ""
        ' SUM over no rows gives NULL, so an item with no matching rows returns DBNull in SF or SR
        ' rather than 0, and callers must check before converting. For example, two inv_sf rows
        ' with LocStock 5 and 7 give an SF of 12.
        sqlstrg = " Select sum(LocStock) as SF from inv_sf where ItemNumber=@ItemNumber " + sqlCriteria + " Select sum(Qtya) as SR from inv_sa where ItemNumber=@ItemNumber " + sqlCriteria

        Dim sqlDA1 As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Dim sqlConn As New SqlClient.SqlConnection(My.Settings.currentDBstr)
        Dim sqlComm As New SqlClient.SqlCommand(sqlstrg, sqlConn)
        sqlComm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        sqlComm.Parameters.Add("@LocationTypeID", SqlDbType.Int, 10).Value = LocationTypeID
        sqlComm.CommandType = CommandType.Text
        sqlDA1.SelectCommand = sqlComm

        Try
            sqlDA1.Fill(ds)
        Catch ex As Exception
            Dim Msg As String = "InvBaseDB , Database Error 38"
            ErrorMsgWrite.WriteMsg(Msg, ex.Message, False)
            Throw New rem_gen.ServerException(Msg, ex, 0)
        Finally
            If sqlConn IsNot Nothing Then
                sqlConn.Close()
            End If
        End Try
        Return ds
    End Function
End Class
