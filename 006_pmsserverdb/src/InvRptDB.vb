Imports System.Data
Imports System.Data.SqlClient
Imports rem_gen
''' <summary>
''' Supplies inventory report data as DataTables, one public function per report. Each function
''' opens its own SqlConnection from My.Settings.currentDBStr. It then runs either a named stored
''' procedure or SQL text chosen by a string switch, and fills a new table through a SqlDataAdapter.
''' No state is shared between calls, and no call order is needed. Any failure is logged through
''' ErrorMsgWrite.WriteMsg and rethrown as a ServerException carrying that function's numbered error
''' text, so the caller can tell which report failed.
''' </summary>
Public Class InvRptDB

    ''' <summary>
    ''' Runs the inventory valuation procedure picked by val: "lifo", "fifo" or "avg".
    ''' </summary>
    Public Shared Function loadVal(ByVal filterBy As String, ByVal val As String, ByVal UserID As Integer, ByVal userS As String) As DataTable

        ' The connection is only constructed here; nothing opens it until Fill runs.
        Dim cnn As New SqlConnection(My.Settings.currentDBStr)
        Dim sp As String = ""

        ' Any val other than the three listed leaves sp empty. Fill then throws because the
        ' command has no text, and the caller sees Database Error 1.
        If val = "lifo" Then

            sp = "inv_rpt_li"

        ElseIf val = "fifo" Then

            sp = "inv_rpt_fi"

        ElseIf val = "avg" Then

            sp = "inv_rpt_av"

        End If

        Dim da As New SqlDataAdapter
        Dim dt As New DataTable

        Try

            Dim cmd As New SqlCommand(sp, cnn)

            ' filterBy is passed through unchanged; its meaning belongs to the procedure.
            cmd.Parameters.Add("@filterBy", SqlDbType.VarChar, 50).Value = filterBy


            ' StoredProcedure makes sp be sent as a procedure name rather than as SQL text, so
            ' @filterBy is bound as that procedure's argument.
            cmd.CommandType = CommandType.StoredProcedure

            da.SelectCommand = cmd
            ' Fill opens the closed connection and closes it again itself. The Close in Finally is
            ' a second guard.
            da.Fill(dt)
        Catch ex As Exception
            ' The same fixed text goes both to the log and into the ServerException, together with
            ' the caught exception, and the caller receives that ServerException.
            Dim errstr As String = "InvRptDB , Database Error 1"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New ServerException(errstr, ex, 0)
        Finally
            If cnn Is Nothing = False Then
                ' Closing an already closed SqlConnection does not throw, so this runs whether or
                ' not Fill got as far as opening it.
                cnn.Close()
            End If
        End Try

        ' When no rows match, Fill still builds the columns from the result schema, so the caller
        ' gets an empty table rather than Nothing.
        Return dt


    End Function

    ''' <summary>
    ''' Returns one usage summary chosen by rpttype. Date filters use BETWEEN, which includes both
    ''' ends. A tillDate at midnight therefore leaves out later times on that day.
    ''' </summary>
    Public Shared Function loadUsage(ByVal fromDate As Date, ByVal tillDate As Date, ByVal rpttype As String, ByVal UserID As Integer, ByVal userS As String) As DataTable

        ' Despite its name, sp holds SQL text in this function, not a procedure name.
        Dim sp As String = ""
        Dim cnn As New SqlConnection(My.Settings.currentDBStr)
        Dim dt As New DataTable

        Try
            ' Quantities shipped on order lines, summed per item.
            If rpttype = "sales" Then

                ' Both joins are inner joins, so an order line whose item is missing from inv_in,
                ' or whose type is missing from inv_ty, drops out of the Sold total.
                sp = "Select inv.ItemNumber,inv.ItemDesc as [Description],ty.ItemType as Category,sum(ar.OrderQty) as Sold " _
                     & " from ar_oe_lns ar " _
                     & " join  inv_in inv on ar.ItemNumber=inv.ItemNumber " _
                     & " join inv_ty ty on inv.ItemTypeID=ty.ItemTypeID " _
                     & " where ar.DateShipped Between @fromDate and @tillDate " _
                     & " group by inv.ItemNumber,inv.itemDesc,ty.ItemType"

            ElseIf rpttype = "prod" Then

                ' prod and pur read the same ar_lns rows and split them by BuildBuyStock. With 0,
                ' OrderQty is summed as Made; with 1, OrderQtyReceived is summed as Total
                ' Received. Both skip rows with StockOrderX set and filter on DateCompleted rather
                ' than DateShipped.
                sp = "Select inv.ItemNumber,inv.ItemDesc as [Description],ty.ItemType as Category,sum(ar.OrderQty) as Made " _
                    & " from ar_lns ar " _
                    & " join  inv_in inv on ar.ItemNumber=inv.ItemNumber " _
                    & " join inv_ty ty on inv.ItemTypeID=ty.ItemTypeID " _
                    & " where ar.DateCompleted Between @fromDate and @tillDate and ar.BuildBuyStock=0 and ar.StockOrderX=0" _
                    & " group by inv.ItemNumber,inv.itemDesc,ty.ItemType"


            ElseIf rpttype = "pur" Then

                ' Only this branch, backorders and backordersbuy sort by item number. sales and
                ' prod have no Order By, so their row order is whatever the server returns.
                sp = "Select isnull(ty.ItemType,'n.a.') as Category,ar.ItemNumber,inv.ItemDesc as [Description],sum(ar.OrderQtyReceived) as [Total Received] " _
                     & " from ar_lns ar " _
                     & " join  inv_in inv on ar.ItemNumber=inv.ItemNumber " _
                     & " join inv_ty ty on inv.ItemTypeID=ty.ItemTypeID " _
                     & " where ar.DateCompleted Between @fromDate and @tillDate and ar.BuildBuyStock=1 and ar.StockOrderX=0 " _
                     & " group by ty.ItemType,ar.ItemNumber,inv.itemDesc " _
                     & " Order By ar.ItemNumber"

            ElseIf rpttype = "surplus" Then

                ' surplus does not use the date range. Stock sums positive LocStock at
                ' LocationTypeID 1 per item. The correlated subquery totals open pro_cur OrderQty
                ' for ItemOrderSourceID 2, and isnull turns no such rows into 0. Example:
                ' locations holding 4 and 6 with no matching pro_cur rows give Stock 10 and Back
                ' Orders 0.
                sp = "Select ar.ItemNumber,inv.ItemDesc as [Description],ty.ItemType as Category,sum(ar.LocStock) as Stock " _
                     & ",isnull((Select sum(pro.OrderQty) from pro_cur pro where pro.ItemNumber=ar.ItemNumber and pro.ItemOrderSourceID=2 and pro.StockOrderX=0),0) as [Back Orders] " _
                     & " from inv_sf ar  " _
                     & " join  inv_in inv on ar.ItemNumber=inv.ItemNumber  " _
                     & " join inv_ty ty on inv.ItemTypeID=ty.ItemTypeID " _
                     & " where(ar.LocStock > 0 And ar.LocationTypeID = 1) " _
                     & " group by ar.ItemNumber,inv.itemDesc,ty.ItemType"

            ElseIf rpttype = "backorders" Then

                ' backorders also ignores the dates. It totals open pro_cur lines per item and
                ' labels each group with the inv_bb text for its BuildBuy value.
                sp = "Select ar.ItemNumber,inv.ItemDesc as [Description],ty.BuildBuy,sum(OrderQty) as [Orders]  " _
                     & " from pro_cur ar  " _
                     & " join  inv_in inv on ar.ItemNumber=inv.ItemNumber  " _
                     & " join inv_bb ty on ar.BuildBuy =ty.BuildBuyID " _
                     & " where ar.StockOrderX= 0" _
                     & " group by ar.ItemNumber,inv.itemDesc,ty.BuildBuy " _
                     & " Order By ar.ItemNumber"

            ElseIf rpttype = "backordersbuy" Then

                ' Only BuildBuy 1 lines count here. The left joins keep items that have no type,
                ' account or currency. Example: OrderQty 10 at UnitPrice 4 with ConversionRate 2
                ' adds 10*4/2 = 20. A missing price counts as 0, and a missing rate counts as 1.0,
                ' so the line then adds its unconverted value. The total is rounded to
                ' decimal(19,4).
                sp = "Select isnull(ty.ItemType,'n.a.') as Category, ar.ItemNumber,inv.ItemDesc as [Description],sum(ar.OrderQty) as [Total Qty], convert(decimal(19,4),sum(ar.OrderQty*isnull(ar.UnitPrice,0)/isnull(cp.ConversionRate,1.0))) as [Item Value] " _
                     & " from pro_cur ar  " _
                     & " join  inv_in inv on ar.ItemNumber=inv.ItemNumber  " _
                     & " left join inv_ty ty on inv.ItemTypeID=ty.ItemTypeID " _
                     & " left join pl_acc pl on ar.Source=pl.AccountID " _
                     & " left join cp_cur cp on pl.CurrencyID=cp.CurrencyID " _
                     & " where ar.StockOrderX= 0 and ar.BuildBuy=1 " _
                     & " group by ty.ItemType,ar.ItemNumber,inv.itemDesc " _
                     & " Order By ar.ItemNumber"
            End If

            ' If rpttype matched no branch, sp is still empty here, so Fill throws and the caller
            ' receives Database Error 2.
            Dim da As New SqlDataAdapter
            Dim cmd As New SqlCommand(sp, cnn)

            ' Every branch uses the same two date parameters, so they are added once after the SQL
            ' is chosen.
            cmd.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
            ' surplus, backorders and backordersbuy name neither date parameter. For them these
            ' values are bound but not read.
            cmd.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate

            cmd.CommandType = CommandType.Text

            da.SelectCommand = cmd
            da.Fill(dt)
        Catch ex As Exception
            Dim errstr As String = "InvRptDB , Database Error 2"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New ServerException(errstr, ex, 0)
        Finally
            If cnn Is Nothing = False Then
                cnn.Close()
            End If
        End Try

        Return dt

    End Function 'loadUsage

    ''' <summary>
    ''' The two type, class or material arguments go straight to inv_rpt_attrib, which reads them.
    ''' </summary>
    Public Shared Function loadAttrib(ByVal typeclassmatID As Integer, ByVal TypeClassMat As String, ByVal UserID As Integer, ByVal userS As String) As DataTable


        Dim cnn As New SqlConnection(My.Settings.currentDBStr)
        Dim dt As New DataTable
        Try

            Dim da As New SqlDataAdapter
            Dim cmd As New SqlCommand("inv_rpt_attrib", cnn)

            ' The size argument has no effect for a fixed-size Int parameter.
            cmd.Parameters.Add("@typeclassmatID", SqlDbType.Int, 10).Value = typeclassmatID
            cmd.Parameters.Add("@TypeClassMat", SqlDbType.VarChar, 50).Value = TypeClassMat

            cmd.CommandType = CommandType.StoredProcedure

            da.SelectCommand = cmd
            ' The columns and rows come entirely from inv_rpt_attrib; this function adds no
            ' filtering or ordering of its own.
            da.Fill(dt)
        Catch ex As Exception
            Dim errstr As String = "InvRptDB , Database Error 3"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New ServerException(errstr, ex, 0)
        Finally
            If cnn Is Nothing = False Then
                cnn.Close()
            End If
        End Try

        Return dt


    End Function ' loadAttrib

    ''' <summary>
    ''' Restock report for one category, computed by inv_rpt_restk.
    ''' </summary>
    Public Shared Function loadRestk(ByVal CategoryID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable


        Dim cnn As New SqlConnection(My.Settings.currentDBStr)
        Dim dt As New DataTable
        Try
            Dim da As New SqlDataAdapter
            Dim cmd As New SqlCommand("inv_rpt_restk", cnn)

            ' CategoryID is passed as given. Zero or negative values are not checked here, and the
            ' procedure decides what they mean.
            cmd.Parameters.Add("@CategoryID", SqlDbType.Int, 10).Value = CategoryID

            cmd.CommandType = CommandType.StoredProcedure

            da.SelectCommand = cmd

            da.Fill(dt)
        Catch ex As Exception
            Dim errstr As String = "InvRptDB , Database Error 4"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New ServerException(errstr, ex, 0)
        Finally
            If cnn Is Nothing = False Then
                cnn.Close()
            End If
        End Try

        Return dt

    End Function 'loadRestk

    ''' <summary>
    ''' Lists items at one LevelsID, optionally limited to one item type.
    ''' </summary>
    Public Shared Function assyNos(ByVal CategoryID As Integer, ByVal LevelsID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim condstr As String = ""

        ' Only a positive CategoryID filters by ItemTypeID. @CategoryID is still always passed,
        ' and SQL Server accepts a parameter the text does not use.
        If CategoryID > 0 Then

            ' A negative CategoryID matches neither branch and leaves condstr empty, so it behaves
            ' like 0.
            condstr = " where i.ItemTypeID=@CategoryID "

        ElseIf CategoryID = 0 Then

            condstr = ""
        End If

        ' The LevelsID test starts with "and", so it always extends whatever clause comes before
        ' it. Example: CategoryID 3 gives "where i.ItemTypeID=@CategoryID and
        ' i.LevelsID=@LevelsID". CategoryID 0 gives "on i.BuildBuy = bb.BuildBuyID and
        ' i.LevelsID=@LevelsID", which narrows the inner join to the same items that a WHERE test
        ' would keep.
        Dim sp As String = "Select i.ItemNumber, i.ItemDesc as Description, bb.BuildBuy,i.Unit as UnitQty,i.UnitDesc as UnitDescription " _
        & " from inv_in i join inv_bb bb on i.BuildBuy = bb.BuildBuyID " _
        & condstr _
        & " and i.LevelsID=@LevelsID order by i.ItemNumber"


        Dim cnn As New SqlConnection(My.Settings.currentDBStr)

        Dim da As New SqlDataAdapter
        Dim dt As New DataTable

        Try

            Dim cmd As New SqlCommand(sp, cnn)

            cmd.Parameters.Add("@CategoryID", SqlDbType.Int, 50).Value = CategoryID
            ' The size 50 given to both Int parameters has no effect on fixed-size types.
            cmd.Parameters.Add("@LevelsID", SqlDbType.Int, 50).Value = LevelsID

            cmd.CommandType = CommandType.Text

            da.SelectCommand = cmd
            da.Fill(dt)
        Catch ex As Exception
            Dim errstr As String = "InvRptDB , Database Error 5"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New ServerException(errstr, ex, 0)
        Finally
            If cnn Is Nothing = False Then
                cnn.Close()
            End If
        End Try

        Return dt


    End Function


    ''' <summary>
    ''' Debit and credit movements are totalled per transaction type and item in a table variable.
    ''' Debits are written with Credit 0 and credits with Debit 0.
    ''' </summary>
    Public Shared Function loadDebitCredit(ByVal fromDate As Date, ByVal tillDate As Date, ByVal UserID As Integer, ByVal userS As String) As DataTable

        ' The final GROUP BY merges the two halves into one row per type and item. Example: Debit
        ' sum 5 and Credit sum 3 become a single row with Debits 5 and Credits 3.
        Dim sp As String = " declare @temp table(TransactionType varchar(50),ItemNumber varchar(50),Debit int,Credit int) insert @temp(TransactionType,ItemNumber,Debit,Credit) " _
                  & " Select isnull(ty.TransactionType,'n.a.'),mov.ItemNumber, sum(mov.Qty),0 " _
                  & " from inv_sa_sf_mov mov " _
                  & " left join  inv_trn_ty ty on mov.TransactionTypeID=ty.TransactionTypeID " _
                  & " where mov.DateLogged Between @fromDate and @tillDate and mov.LogType='Debit' " _
                  & " Group by ty.TransactionType,mov.ItemNumber " _
                  & " insert @temp(TransactionType,ItemNumber,Debit,Credit) " _
                  & " Select isnull(ty.TransactionType,'n.a.'),mov.ItemNumber,0, sum(mov.Qty) " _
                  & " from inv_sa_sf_mov mov " _
                  & " left join  inv_trn_ty ty on mov.TransactionTypeID=ty.TransactionTypeID " _
                  & " where mov.DateLogged Between @fromDate and @tillDate and mov.LogType='Credit' " _
                  & " Group by ty.TransactionType,mov.ItemNumber " _
                  & " Select ar.TransactionType,ar.ItemNumber,inv.ItemDesc as [Description],sum(ar.Debit) as Debits, sum(ar.Credit) as Credits " _
                  & " from @temp ar " _
                  & " join  inv_in inv on ar.ItemNumber=inv.ItemNumber " _
                  & " group by ar.TransactionType,ar.ItemNumber,inv.itemDesc Order By ar.ItemNumber"

        Dim cnn As New SqlConnection(My.Settings.currentDBStr)

        Dim da As New SqlDataAdapter
        Dim dt As New DataTable

        Try
            ' The text is one batch of two INSERTs followed by a SELECT. The inserts return no
            ' result set, so Fill loads only the final SELECT's rows into dt.
            Dim cmd As New SqlCommand(sp, cnn)

            ' Movements whose TransactionTypeID has no inv_trn_ty match are grouped under a NULL
            ' type and stored as 'n.a.'. The final inner join to inv_in leaves out items that have
            ' no inv_in row, even when they have movements.
            cmd.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
            cmd.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate

            cmd.CommandType = CommandType.Text

            da.SelectCommand = cmd
            da.Fill(dt)
        Catch ex As Exception
            ' Any failure in the batch, including a sum that overflows the int columns of @temp,
            ' reaches the caller as Database Error 6.
            Dim errstr As String = "InvRptDB , Database Error 6"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New ServerException(errstr, ex, 0)
        Finally
            If cnn Is Nothing = False Then
                cnn.Close()
            End If
        End Try

        Return dt

    End Function 'loadDebitCredit

    ''' <summary>
    ''' "items" lists each branch movement in TransactionID order; "count" gives the net quantity
    ''' per item.
    ''' </summary>
    Public Shared Function loadTransferLog(ByVal fromDate As Date, ByVal tillDate As Date, ByVal BranchID As Integer, ByVal rpt As String, ByVal debitcredit As String, ByVal UserID As Integer, ByVal userS As String) As DataTable


        Dim sp As String = ""
        ' Any other rpt value leaves sp empty, so Fill throws and the caller receives Database
        ' Error 7.
        If rpt = "items" Then
            ' The left join keeps movements with no plant_description row and shows their
            ' Warehouse as an empty string instead of NULL.
            sp = "Select rpt.ItemNumber,inv.ItemDesc as Description,isnull(pd.PlantName,'') as Warehouse,rpt.Location,rpt.Qty,rpt.UnitValue,rpt.Reference,rpt.Posted " _
                           & " from inv_sf_br_mov rpt " _
                           & " join inv_in inv on rpt.ItemNumber=inv.ItemNumber " _
                           & " left join plant_description pd on rpt.PlantID=pd.PlantID " _
                           & " where rpt.DateLogged between @fromDate and @tillDate and BranchID=@BranchID " _
                           & " order by rpt.TransactionID"

        ElseIf rpt = "count" Then

            ' Quantities are summed per item across the branch's movements in the range. Example:
            ' movements of 5 and 2 give one row with Qty 7.
            sp = "Select rpt.ItemNumber,inv.ItemDesc as Description,sum(rpt.Qty) as Qty " _
                         & " from inv_sf_br_mov rpt " _
                         & " join inv_in inv on rpt.ItemNumber=inv.ItemNumber " _
                         & " where rpt.DateLogged between @fromDate and @tillDate and BranchID=@BranchID " _
                         & " Group By rpt.ItemNumber,inv.ItemDesc " _
                         & " order by rpt.ItemNumber"


        End If


        Dim dt As New DataTable
        Dim cnn As New SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlDataAdapter
        ' Unlike the other functions, the command and its parameters are built before the Try, so
        ' only failures raised by Fill are logged and wrapped.
        Dim cmd As New SqlCommand(sp, cnn)


        cmd.Parameters.Add("@fromDate", SqlDbType.DateTime).Value = fromDate
        cmd.Parameters.Add("@tillDate", SqlDbType.DateTime).Value = tillDate
        ' BranchID limits both report forms.
        cmd.Parameters.Add("@BranchID", SqlDbType.Int).Value = BranchID

        cmd.CommandType = CommandType.Text

        da.SelectCommand = cmd
        Try
            ' The connection is opened and closed inside Fill; the Finally below repeats the
            ' close.
            da.Fill(dt)
        Catch ex As Exception
            Dim errstr As String = "InvRptDB , Database Error 7"
            ErrorMsgWrite.WriteMsg(errstr, ex.Message, False)
            Throw New ServerException(errstr, ex, 0)
        Finally
            If cnn Is Nothing = False Then
                cnn.Close()
            End If
        End Try

        Return dt

    End Function 'loadTransferLog

End Class
