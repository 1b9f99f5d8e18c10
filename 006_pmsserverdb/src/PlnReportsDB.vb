' Runs report queries against the database named by My.Settings.currentDBStr. Each shared function
' builds one command, either a stored procedure or an inline SQL batch with typed parameters, on
' its own new connection. It fills a DataTable or DataSet and returns it to the caller. Several
' functions first choose the procedure name or SQL text from a flag argument. Nothing is shared
' between calls, so they can run in any order. A failure during Fill is logged through
' ErrorMsgWrite.WriteMsg with a numbered tag and rethrown as rem_gen.ServerException wrapping the
' original exception.
Imports System.Data.SqlClient
Imports rem_gen.LogFile

''' <summary>
''' Holds only Shared functions and no fields, so callers need no instance and nothing is cached
''' between calls; each call pays for its own connection and adapter.
''' </summary>
Public Class PlnReportsDB
    '--113
    Public Shared Function loadDiscrepancyByItemNumber(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        ' The connection is created closed; Fill opens it on demand and closes it again when it
        ' finishes.
        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        Dim sqlcmd As SqlCommand
        Dim Table As New DataTable
        Dim da As New SqlDataAdapter
        sqlcmd = New SqlCommand("rpt_pro_discrepancylog_itemno_load", sqlConnection1)
        ' With the size fixed at 50, an ItemNumber longer than 50 characters is cut to its first
        ' 50 characters before it reaches the procedure.
        sqlcmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        sqlcmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = sqlcmd
        Try
            ' An empty result still yields a table with the result's columns and zero rows, so
            ' callers can bind to it without a null check.
            da.Fill(Table)
        Catch ex As Exception
            ' The number in the tag identifies which function failed in the log, and the same text
            ' becomes the ServerException message.
            Dim erMsg As String = " PlnReportsDB , Database Error 1 "
            ErrorMsgWrite.WriteMsg(erMsg, ex.Message, False)
            ' The original exception travels as the inner exception, so the SqlException details
            ' stay available to callers; no partially filled table is returned.
            Throw New rem_gen.ServerException(erMsg, ex, 0)
        Finally
            ' Close runs on success and on failure, and closing an already closed connection does
            ' not throw, so this is always safe to reach after Fill.
            If Not sqlConnection1 Is Nothing Then sqlConnection1.Close()
        End Try
        Return Table
    End Function
    '--114
    Public Shared Function loadDiscrepancyByType(ByVal DiscrepancyTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        Dim sqlcmd As SqlCommand
        Dim Table As New DataTable
        Dim da As New SqlDataAdapter
        sqlcmd = New SqlCommand("rpt_pro_discrepancylog_type_load", sqlConnection1)
        ' Size has no effect on a fixed-length Int parameter; only the value matters.
        sqlcmd.Parameters.Add("@DiscrepancyTypeID", SqlDbType.Int, 10).Value = DiscrepancyTypeID
        sqlcmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = sqlcmd
        Try
            da.Fill(Table)
        Catch ex As Exception
            Dim erMsg As String = " PlnReportsDB , Database Error 2 "
            ErrorMsgWrite.WriteMsg(erMsg, ex.Message, False)
            Throw New rem_gen.ServerException(erMsg, ex, 0)
        Finally
            If Not sqlConnection1 Is Nothing Then sqlConnection1.Close()
        End Try
        Return Table

    End Function
    '--116
    Public Shared Function loadPeriodSales(ByVal from As Date, ByVal Till As Date, ByVal AccountID As Integer, ByVal count As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim tempStr As String = ""
        ' Exactly 0 selects rpt_period_sales_load; any other value, such as 1, 5 or -1, selects
        ' rpt_period_sales_load2.
        If count = 0 Then
            tempStr = "rpt_period_sales_load"
        Else
            tempStr = "rpt_period_sales_load2"
        End If

        Dim ds As New DataSet
        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        Dim sqlcmd As SqlCommand
        Dim da As New SqlDataAdapter
        sqlcmd = New SqlCommand(tempStr, sqlConnection1)
        ' These parameter names differ from the @DateFrom and @DateTill used by the purchasing and
        ' orders-received functions and must match what each procedure declares.
        sqlcmd.Parameters.Add("@from", SqlDbType.DateTime).Value = from
        sqlcmd.Parameters.Add("@till", SqlDbType.DateTime).Value = Till
        sqlcmd.Parameters.Add("@AccountID", SqlDbType.Int).Value = AccountID
        sqlcmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = sqlcmd
        Try
            ' Filling a DataSet keeps every result set the procedure returns, named Table, Table1
            ' and so on in the order they arrive.
            da.Fill(ds)
        Catch ex As Exception
            Dim erMsg As String = " PlnReportsDB , Database Error 3 "
            ErrorMsgWrite.WriteMsg(erMsg, ex.Message, False)
            Throw New rem_gen.ServerException(erMsg, ex, 0)
        Finally
            If Not sqlConnection1 Is Nothing Then sqlConnection1.Close()
        End Try
        Return ds
    End Function
    '--117
    Public Shared Function loadPeriodPurchasing(ByVal from As Date, ByVal Till As Date, ByVal AccountID As Integer, ByVal rpttype As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim tempStr As String = ""
        ' "all" selects the full purchasing procedure and "countnew" selects the _new_ct variant.
        If rpttype = "all" Then
            tempStr = "rpt_period_purchasing_load"
        ElseIf rpttype = "countnew" Then
            tempStr = "rpt_period_purchasing_load_new_ct"
        End If
        Dim Table As New DataTable
        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        Dim sqlcmd As SqlCommand
        Dim da As New SqlDataAdapter
        sqlcmd = New SqlCommand(tempStr, sqlConnection1)
        sqlcmd.Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = from
        sqlcmd.Parameters.Add("@DateTill", SqlDbType.DateTime).Value = Till
        sqlcmd.Parameters.Add("@AccountID", SqlDbType.Int).Value = AccountID
        sqlcmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = sqlcmd
        Try
            ' The DataTable form of Fill keeps only the first result set the procedure returns.
            da.Fill(Table)
        Catch ex As Exception
            Dim erMsg As String = " PlnReportsDB , Database Error 4 "
            ErrorMsgWrite.WriteMsg(erMsg, ex.Message, False)
            Throw New rem_gen.ServerException(erMsg, ex, 0)
        Finally
            If Not sqlConnection1 Is Nothing Then sqlConnection1.Close()
        End Try
        Return Table
    End Function
    '--118
    Public Shared Function loadInvoiceGrossProfit(ByVal fromDate As Date, ByVal tillDate As Date, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim Table As New DataTable
        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        Dim sqlcmd As SqlCommand
        Dim da As New SqlDataAdapter
        ' The procedure gets just the date range; no account filter is passed for the gross profit
        ' report.
        sqlcmd = New SqlCommand("rpt_period_grossprofit_load", sqlConnection1)
        sqlcmd.Parameters.Add("@fromDate", SqlDbType.DateTime).Value = fromDate
        sqlcmd.Parameters.Add("@tillDate", SqlDbType.DateTime).Value = tillDate
        sqlcmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = sqlcmd
        Try
            da.Fill(Table)
        Catch ex As Exception
            Dim erMsg As String = " PlnReportsDB , Database Error 5 "
            ErrorMsgWrite.WriteMsg(erMsg, ex.Message, False)
            Throw New rem_gen.ServerException(erMsg, ex, 0)
        Finally
            If Not sqlConnection1 Is Nothing Then sqlConnection1.Close()
        End Try
        Return Table
    End Function
    '--119
    Public Shared Function loadPeriodOrdersReceived(ByVal FromDate As Date, ByVal TillDate As Date, ByVal AccountID As Integer, ByVal rpttype As String, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim tempStr As String = ""
        ' "all" selects the full listing procedure and "count" selects the _ct variant; the flag
        ' spelling differs from the "countnew" used by loadPeriodPurchasing.
        If rpttype = "all" Then
            tempStr = "rpt_period_ordersreceived_load"
        ElseIf rpttype = "count" Then
            tempStr = "rpt_period_ordersreceived_load_ct"
        End If
        Dim tableDS As New DataSet
        Dim tableCT As New DataTable
        Dim tableAM As New DataTable

        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        Dim sqlcmd As SqlCommand
        Dim da As New SqlDataAdapter
        sqlcmd = New SqlCommand(tempStr, sqlConnection1)
        sqlcmd.Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = FromDate
        sqlcmd.Parameters.Add("@DateTill", SqlDbType.DateTime).Value = TillDate
        sqlcmd.Parameters.Add("@AccountID", SqlDbType.Int).Value = AccountID
        sqlcmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = sqlcmd
        Try
            ' Every result set from the chosen procedure lands in tableDS, so the caller reads
            ' them by table index or by the default names.
            da.Fill(tableDS)
        Catch ex As Exception
            Dim erMsg As String = " PlnReportsDB , Database Error 6 "
            ErrorMsgWrite.WriteMsg(erMsg, ex.Message, False)
            Throw New rem_gen.ServerException(erMsg, ex, 0)
        Finally
            If Not sqlConnection1 Is Nothing Then sqlConnection1.Close()
        End Try
        Return tableDS
    End Function
    '120
    Public Shared Function LateNessByCurrentDateload(ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim Table As New DataTable
        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        ' Built from a plain name, the adapter's command has CommandType Text, and SQL Server runs
        ' a batch whose first statement is a procedure name as a call to that procedure with no
        ' parameters.
        Dim da As New SqlDataAdapter("rpt_pro_lateness_currentdate", sqlConnection1)
        Try
            da.Fill(Table)
        Catch ex As Exception
            Dim erMsg As String = " PlnReportsDB , Database Error 7 "
            ErrorMsgWrite.WriteMsg(erMsg, ex.Message, False)
            Throw New rem_gen.ServerException(erMsg, ex, 0)
        Finally
            If Not sqlConnection1 Is Nothing Then sqlConnection1.Close()
        End Try
        Return Table
    End Function
    '--122
    Public Shared Function loadOrdersCompleted(ByVal from As Date, ByVal Till As Date, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim Table As New DataTable
        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        Dim sqlcmd As SqlCommand
        Dim da As New SqlDataAdapter
        sqlcmd = New SqlCommand("rpt_pro_completedorders_load", sqlConnection1)
        ' The same @fromDate and @tillDate names are used by loadInvoiceGrossProfit and
        ' RptRawMaterialDemand.
        sqlcmd.Parameters.Add("@fromDate", SqlDbType.DateTime).Value = from
        sqlcmd.Parameters.Add("@tillDate", SqlDbType.DateTime).Value = Till
        sqlcmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = sqlcmd
        Try
            da.Fill(Table)
        Catch ex As Exception
            Dim erMsg As String = " PlnReportsDB , Database Error 8 "
            ErrorMsgWrite.WriteMsg(erMsg, ex.Message, False)
            Throw New rem_gen.ServerException(erMsg, ex, 0)
        Finally
            If Not sqlConnection1 Is Nothing Then sqlConnection1.Close()
        End Try
        Return Table
    End Function
    '--123
    Public Shared Function proRpt(ByVal CategoryID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim Table As New DataTable
        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        Dim sqlcmd As SqlCommand
        Dim da As New SqlDataAdapter
        sqlcmd = New SqlCommand("pln_pro_lines_load", sqlConnection1)
        ' CategoryID is the only input; the caller passes the category whose lines should be
        ' listed.
        sqlcmd.Parameters.Add("@CategoryID", SqlDbType.Int).Value = CategoryID
        sqlcmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = sqlcmd
        Try
            da.Fill(Table)
        Catch ex As Exception
            Dim erMsg As String = " PlnReportsDB , Database Error 9 "
            ErrorMsgWrite.WriteMsg(erMsg, ex.Message, False)
            Throw New rem_gen.ServerException(erMsg, ex, 0)
        Finally
            If Not sqlConnection1 Is Nothing Then sqlConnection1.Close()
        End Try
        Return Table
    End Function
    '--124
    Public Shared Function assyRemaining(ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim Table As New DataTable
        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        Dim sqlcmd As SqlCommand
        Dim da As New SqlDataAdapter
        ' The procedure takes no parameters, so the result depends only on the current database
        ' contents.
        sqlcmd = New SqlCommand("pln_assy_rmdr", sqlConnection1)

        sqlcmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = sqlcmd
        Try
            da.Fill(Table)
        Catch ex As Exception
            Dim erMsg As String = " PlnReportsDB , Database Error 10 "
            ErrorMsgWrite.WriteMsg(erMsg, ex.Message, False)
            Throw New rem_gen.ServerException(erMsg, ex, 0)
        Finally
            If Not sqlConnection1 Is Nothing Then sqlConnection1.Close()
        End Try
        Return Table
    End Function
    '--126
    Public Shared Function loadSalesSC(ByVal from As Date, ByVal Till As Date, ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim tempString As String = ""
        ' 0 means all accounts, and the result then also carries AccountID and AccountName. A
        ' positive ID restricts the rows to that account and leaves out both columns.
        If AccountID = 0 Then
            ' The table variable first collects each distinct account, shipping reference, ship
            ' method and address combination shipped in the range, so a shipment made of many
            ' lines appears once. BETWEEN includes both ends, so with a Till at midnight, lines
            ' shipped later that day are excluded.
            tempString = "declare @temp table(AccountID int, ShippingRef varchar(50), ShipMethodID int, AddressID int) " & _
                " insert @temp (AccountID, ShippingRef, ShipMethodID, AddressID) " & _
                " Select distinct AccountID, ShippingRefNo, ShipMethodID, AddressID " & _
                " from ar_oe_lns w  " & _
                " where w.DateShipped between @fromDate and @tillDate " & _
                " Select t.AccountID,sl.AccountName, t.ShippingRef,sh.ShipMethod,t.ShipMethodID, " & _
                " isnull(a.AddLine3,'')+'  '+isnull(a.AddPostCode,'') as DeliveryAddress " & _
                " from @temp t " & _
                " left join add_adr a on t.AddressID=a.AddressID " & _
                " left join sh_methods sh on t.ShipMethodID=sh.ShipMethodID " & _
                " left join sl_acc sl on t.AccountID=sl.AccountID " & _
                " order by t.ShippingRef"
        ElseIf AccountID > 0 Then
            ' Same two-step batch as the all-accounts text, but the collection step filters on
            ' @AccountID, and the output leaves out the account columns because every row belongs
            ' to that account.
            tempString = "declare @temp table(ShippingRef varchar(50), ShipMethodID int, AddressID int) " & _
                " insert @temp (ShippingRef, ShipMethodID, AddressID) " & _
                " Select distinct ShippingRefNo, ShipMethodID, AddressID " & _
                " from ar_oe_lns w  " & _
                " where w.DateShipped between @fromDate and @tillDate " & _
                " and w.AccountID=@AccountID " & _
                " Select t.ShippingRef,sh.ShipMethod,t.ShipMethodID, " & _
                " isnull(a.AddLine3,'')+'  '+isnull(a.AddPostCode,'') as DeliveryAddress " & _
                " from @temp t " & _
                " left join add_adr a on t.AddressID=a.AddressID " & _
                " left join sh_methods sh on t.ShipMethodID=sh.ShipMethodID " & _
                " order by t.ShippingRef"
        End If

        Dim tableDS As New DataSet
        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        Dim sqlcmd As SqlCommand
        Dim da As New SqlDataAdapter
        sqlcmd = New SqlCommand(tempString, sqlConnection1)
        sqlcmd.Parameters.Add("@fromDate", SqlDbType.DateTime).Value = from
        sqlcmd.Parameters.Add("@tillDate", SqlDbType.DateTime).Value = Till
        ' Added in both branches; when the text does not reference @AccountID, SQL Server accepts
        ' the extra parameter without error.
        sqlcmd.Parameters.Add("@AccountID", SqlDbType.Int).Value = AccountID
        ' Text, because the string is a full batch rather than a procedure name.
        sqlcmd.CommandType = CommandType.Text
        da.SelectCommand = sqlcmd
        Try
            ' Only the final SELECT produces a result set, since DECLARE and INSERT return none,
            ' so tableDS ends up with a single table.
            da.Fill(tableDS)
        Catch ex As Exception
            Dim erMsg As String = " PlnReportsDB , Database Error 11 "
            ErrorMsgWrite.WriteMsg(erMsg, ex.Message, False)
            Throw New rem_gen.ServerException(erMsg, ex, 0)
        Finally
            If Not sqlConnection1 Is Nothing Then sqlConnection1.Close()
        End Try
        Return tableDS
    End Function
    '--128
    Public Shared Function loadPeriodRJ(ByVal from As Date, ByVal Till As Date, ByVal BackOrder As Integer, _
                                        ByVal byItem As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim ds As New DataSet
        Dim tempstr As String = ""
        ' BackOrder 0 reads the log by date range, with byItem choosing between detail rows and
        ' per-item totals.
        If BackOrder = 0 Then  'ignore backorder costs
            If byItem = 0 Then
                ' One row per log entry, newest transaction first. The left join keeps entries
                ' with no matching type and shows their Code as an empty string. The inner join to
                ' inv_in drops entries whose item is not found there.
                tempstr = "Select rj.DateRaised as Date,isnull(ty.Code,'') as Code," & _
                    "rj.ItemNumber,inv.ItemDesc as Description,rj.Qty,rj.JobNo " & _
                    " from inv_rj_log rj " & _
                    " join inv_in inv on rj.ItemNumber=inv.ItemNumber " & _
                    " left join inv_rj_ty ty on rj.TypeID=ty.TypeID " & _
                    " where rj.DateRaised Between @DateFrom and @DateTill " & _
                    " Order By rj.TransactionID DESC"
            ElseIf byItem = 1 Then
                ' Totals Qty per code, item and description over the range. This text uses an
                ' inner join to inv_rj_ty, so unlike the detail form, entries without a matching
                ' type are left out of the totals.
                tempstr = "Select ty.Code as Code ,rj.ItemNumber,inv.ItemDesc as Description,sum(rj.Qty) as Qty " & _
                   " from inv_rj_log rj " & _
                   " join inv_in inv on rj.ItemNumber=inv.ItemNumber " & _
                   " join inv_rj_ty ty on rj.TypeID=ty.TypeID " & _
                   " where rj.DateRaised Between @DateFrom and @DateTill " & _
                   " Group By ty.Code,rj.ItemNumber,inv.ItemDesc "
            End If
        ElseIf BackOrder = 1 Then 'only backorders
            ' Joins to pro_cur on JobNo, so only log entries whose job has a row in pro_cur are
            ' returned, newest first. An entry matching several pro_cur rows would appear once per
            ' match.
            tempstr = "Select rj.DateRaised as Date,isnull(ty.Code,'') as Code," & _
               "rj.ItemNumber,inv.ItemDesc as Description,rj.Qty,rj.JobNo " & _
               " from inv_rj_log rj " & _
               " join inv_in inv on rj.ItemNumber=inv.ItemNumber " & _
               " join pro_cur pro on rj.JobNo=pro.JobNo " & _
               " left join inv_rj_ty ty on rj.TypeID=ty.TypeID " & _
               " Order By rj.TransactionID DESC"
        End If

        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        Dim sqlcmd As SqlCommand
        Dim da As New SqlDataAdapter
        sqlcmd = New SqlCommand(tempstr, sqlConnection1)
        ' Each text uses the @DateFrom and @DateTill names, so these two parameters are bound the
        ' same way whichever branch was chosen.
        sqlcmd.Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = from
        sqlcmd.Parameters.Add("@DateTill", SqlDbType.DateTime).Value = Till
        sqlcmd.CommandType = CommandType.Text
        da.SelectCommand = sqlcmd
        Try
            da.Fill(ds)
        Catch ex As Exception
            Dim erMsg As String = " PlnReportsDB , Database Error 12 "
            ErrorMsgWrite.WriteMsg(erMsg, ex.Message, False)
            Throw New rem_gen.ServerException(erMsg, ex, 0)
        Finally
            If Not sqlConnection1 Is Nothing Then sqlConnection1.Close()
        End Try
        Return ds
    End Function
    '--129
    Public Shared Function loadPeriodBC(ByVal from As Date, ByVal Till As Date, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim ds As New DataSet
        ' Detail rows from ar_lns_dc in ascending TransactionID order. The inner joins drop any
        ' row whose item has no inv_in match or whose CodeID has no inv_dc_type match. Unit and
        ' UnitCost are returned raw so the caller can price each line.
        Dim tempstr As String = "Select rj.DateRaised as Date,rj.JobNo,ty.Code,rj.ItemNumber,inv.ItemDesc as Description,rj.Qty,rj.Unit,rj.UnitCost " & _
            " from ar_lns_dc rj " & _
            " join inv_in inv on rj.ItemNumber=inv.ItemNumber " & _
            " join inv_dc_type ty on rj.CodeID=ty.TypeID" & _
            " where rj.DateRaised Between @DateFrom and @DateTill " & _
            " Order By rj.TransactionID"
        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        Dim sqlcmd As SqlCommand
        Dim da As New SqlDataAdapter
        sqlcmd = New SqlCommand(tempstr, sqlConnection1)
        sqlcmd.Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = from
        sqlcmd.Parameters.Add("@DateTill", SqlDbType.DateTime).Value = Till
        sqlcmd.CommandType = CommandType.Text
        da.SelectCommand = sqlcmd
        Try
            da.Fill(ds)
        Catch ex As Exception
            Dim erMsg As String = " PlnReportsDB , Database Error 13 "
            ErrorMsgWrite.WriteMsg(erMsg, ex.Message, False)
            Throw New rem_gen.ServerException(erMsg, ex, 0)
        Finally
            If Not sqlConnection1 Is Nothing Then sqlConnection1.Close()
        End Try
        Return ds
    End Function
    '--133
    Public Shared Function loadPeriodBCcode(ByVal from As Date, ByVal Till As Date, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim ds As New DataSet
        ' Amount is the sum of Qty*Unit*UnitCost per code. Rows with Qty 2, Unit 5, UnitCost 1.5
        ' and Qty 1, Unit 1, UnitCost 4 under one code give 15 + 4 = 19. A row with any NULL
        ' factor contributes nothing, and codes with no rows in the range do not appear.
        Dim tempstr As String = "Select ty.Code,ty.TypeDC as CodeDescription,sum(rj.Qty*rj.Unit*rj.UnitCost) as Amount " & _
            " from ar_lns_dc rj " & _
            " join inv_dc_type ty on rj.CodeID=ty.TypeID " & _
            " where rj.DateRaised Between @DateFrom and @DateTill " & _
            " Group By ty.Code,ty.TypeDC " & _
            " Order By ty.Code"
        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        Dim sqlcmd As SqlCommand
        Dim da As New SqlDataAdapter
        sqlcmd = New SqlCommand(tempstr, sqlConnection1)
        sqlcmd.Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = from
        sqlcmd.Parameters.Add("@DateTill", SqlDbType.DateTime).Value = Till
        sqlcmd.CommandType = CommandType.Text
        da.SelectCommand = sqlcmd
        Try
            da.Fill(ds)
        Catch ex As Exception
            Dim erMsg As String = " PlnReportsDB , Database Error 13 "
            ErrorMsgWrite.WriteMsg(erMsg, ex.Message, False)
            Throw New rem_gen.ServerException(erMsg, ex, 0)
        Finally
            If Not sqlConnection1 Is Nothing Then sqlConnection1.Close()
        End Try
        Return ds
    End Function
    '--134
    Public Shared Function RptRawMaterialDemand(ByVal from As Date, ByVal Till As Date, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim Table As New DataTable
        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        Dim sqlcmd As SqlCommand
        Dim da As New SqlDataAdapter
        ' The raw material demand procedure receives only the date range; the result has whatever
        ' columns the procedure returns, read through the first result set.
        sqlcmd = New SqlCommand("pln_pro_rawmat_load", sqlConnection1)
        sqlcmd.Parameters.Add("@fromDate", SqlDbType.DateTime).Value = from
        sqlcmd.Parameters.Add("@tillDate", SqlDbType.DateTime).Value = Till
        sqlcmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = sqlcmd
        Try
            da.Fill(Table)
        Catch ex As Exception
            Dim erMsg As String = " PlnReportsDB , Database Error 14 "
            ErrorMsgWrite.WriteMsg(erMsg, ex.Message, False)
            Throw New rem_gen.ServerException(erMsg, ex, 0)
        Finally
            If Not sqlConnection1 Is Nothing Then sqlConnection1.Close()
        End Try
        Return Table
    End Function

End Class
