''' <summary>
''' Runs accounting report queries against the database named by My.Settings.currentDBStr and
''' returns the raw rows as a DataSet or a DataTable. Every method follows the same pattern: create
''' a connection and a command, bind dates, account, plant, tax code or flag values as typed
''' parameters, let a SqlDataAdapter fill the result, and close the connection in Finally. All
''' methods except rptTxDetail call a named stored procedure; rptTxDetail builds its SQL text from
''' fixed fragments chosen by its journal, region and input/output arguments. Nothing is kept
''' between calls, so the methods can be called in any order. A failed fill is logged through
''' ErrorMsgWrite and rethrown as rem_gen.ServerException with a numbered message and the original
''' exception attached.
''' </summary>
Public Class accRptDB
    ''' <summary>
    ''' Runs gl_rpt_gl_load for the from/till range and the ShowAll flag. Filling a DataSet keeps
    ''' every result set the procedure returns, each in its own table named Table, Table1 and so on,
    ''' so callers must pick tables by position.
    ''' </summary>
    Public Shared Function glStatus(ByVal from As Date, ByVal till As Date, ByVal ShowAll As Integer _
                                    , ByVal UserID As Integer, ByVal userS As String) As DataSet
        ' The connection is created closed. Fill opens it for the query and closes it again, and
        ' the Close in Finally makes sure it is also shut when the fill throws.
        Dim cnAccountsRptLoad As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim daFilterAccountsLoad As New SqlClient.SqlDataAdapter
        Dim cmdFilterAccountsLoad As New SqlClient.SqlCommand("gl_rpt_gl_load", cnAccountsRptLoad)


        ' For fixed-size types such as DateTime and Int, the size argument has no effect; only the
        ' type and the value reach the server. The same holds for every DateTime and Int parameter
        ' in this class.
        cmdFilterAccountsLoad.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = from
        cmdFilterAccountsLoad.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = till
        cmdFilterAccountsLoad.Parameters.Add("@ShowAll", SqlDbType.Int, 50).Value = ShowAll

        cmdFilterAccountsLoad.CommandType = CommandType.StoredProcedure
        daFilterAccountsLoad.SelectCommand = cmdFilterAccountsLoad
        Dim dsGLRptLoad As New DataSet

        Try
            daFilterAccountsLoad.Fill(dsGLRptLoad)
        Catch ex As Exception
            ' Each method has its own numbered message, so the log shows which report failed. The
            ' database detail goes to ErrorMsgWrite, and the original exception is kept as the
            ' inner exception of the ServerException that the caller receives.
            Dim msg As String = "accRptDB , Database error 1"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            ' The variable is assigned when it is declared, so this bare Close acts the same as
            ' the null-checked Close used in the other methods.
            cnAccountsRptLoad.Close()
        End Try
        Return dsGLRptLoad
    End Function

    ''' <summary>
    ''' Runs gl_rpt_trialb_load with no parameters, so the result never depends on the arguments
    ''' passed in. All of its result sets are returned as tables of the DataSet.
    ''' </summary>
    Public Shared Function trialBalSheet(ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim cnTrialBalSheet As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim daTrialBalSheet As New SqlClient.SqlDataAdapter
        Dim cmdTrialBalSheet As New SqlClient.SqlCommand("gl_rpt_trialb_load", cnTrialBalSheet)

        cmdTrialBalSheet.CommandType = CommandType.StoredProcedure
        daTrialBalSheet.SelectCommand = cmdTrialBalSheet
        Dim dsGLTrialBalSheet As New DataSet

        Try
            daTrialBalSheet.Fill(dsGLTrialBalSheet)
        Catch ex As Exception
            Dim msg As String = "accRptDB , Database error 2"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            If cnTrialBalSheet IsNot Nothing Then cnTrialBalSheet.Close()
        End Try

        Return dsGLTrialBalSheet
    End Function

    ''' <summary>
    ''' Same shape as trialBalSheet, but it runs gl_rpt_ledgerpost_rpt, again without parameters,
    ''' and returns every result set it produces.
    ''' </summary>
    Public Shared Function trialBalSheetLedgerPost(ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim cnTrialBalSheet As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim daTrialBalSheet As New SqlClient.SqlDataAdapter
        Dim cmdTrialBalSheet As New SqlClient.SqlCommand("gl_rpt_ledgerpost_rpt", cnTrialBalSheet)

        cmdTrialBalSheet.CommandType = CommandType.StoredProcedure
        daTrialBalSheet.SelectCommand = cmdTrialBalSheet
        Dim dsGLTrialBalSheet As New DataSet

        Try
            daTrialBalSheet.Fill(dsGLTrialBalSheet)
        Catch ex As Exception
            Dim msg As String = "accRptDB , Database error 2"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            If cnTrialBalSheet IsNot Nothing Then cnTrialBalSheet.Close()
        End Try

        Return dsGLTrialBalSheet
    End Function

    ''' <summary>
    ''' Runs gl_rpt_prls_load with no parameters and returns all of its result sets in one DataSet.
    ''' </summary>
    Public Shared Function prlPreviewload(ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim cnPrlPreviewLoad As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim daPrlPreviewLoad As New SqlClient.SqlDataAdapter
        Dim cmdPrlPreviewLoad As New SqlClient.SqlCommand("gl_rpt_prls_load", cnPrlPreviewLoad)

        cmdPrlPreviewLoad.CommandType = CommandType.StoredProcedure
        daPrlPreviewLoad.SelectCommand = cmdPrlPreviewLoad
        Dim dsPrlView As New DataSet
        Try
            daPrlPreviewLoad.Fill(dsPrlView)
        Catch ex As Exception
            Dim msg As String = "accRptDB , Database error 3"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            If cnPrlPreviewLoad IsNot Nothing Then cnPrlPreviewLoad.Close()
        End Try
        Return dsPrlView
    End Function

    ''' <summary>
    ''' Returns the rows gl_rpt_bal produces for one account. Filling a DataTable rather than a
    ''' DataSet means only the first result set of the procedure is loaded.
    ''' </summary>
    Public Shared Function rptBal(ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim cnBal As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim daBal As New SqlClient.SqlDataAdapter
        Dim cmdBal As New SqlClient.SqlCommand("gl_rpt_bal", cnBal)

        cmdBal.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID

        cmdBal.CommandType = CommandType.StoredProcedure

        Dim dt As New DataTable
        Try
            ' Here the SelectCommand is set inside the Try. The assignment does not touch the
            ' database, so either placement gives the same behaviour.
            daBal.SelectCommand = cmdBal
            daBal.Fill(dt)
        Catch ex As Exception
            Dim msg As String = "accRptDB , Database error 4"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            If cnBal IsNot Nothing Then cnBal.Close()
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Loads trend rows for a date range, a who value and an account. The days argument picks which
    ''' procedure runs, and only the first result set is kept because the target is a DataTable.
    ''' </summary>
    Public Shared Function trends(ByVal from As Date, ByVal till As Date _
                                  , ByVal who As String, ByVal AccountID As Integer, ByVal days As Integer _
                                  , ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim query As String = ""
        ' With days = 0 the query is gl_rpt_trends, and with days = 1 it is gl_rpt_trends_days.
        ' Both procedures receive the same four parameters, so changing the choice needs no change
        ' to the bindings below.
        If days = 0 Then
            query = "gl_rpt_trends"
        ElseIf days = 1 Then
            query = "gl_rpt_trends_days"
        End If

        Dim cnTrends As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim daTrends As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim cmdTrends As New SqlClient.SqlCommand(query, cnTrends)
        cmdTrends.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = from
        cmdTrends.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = till
        ' who is sent as VarChar with size 50. For a variable-length input parameter, a value
        ' longer than the declared size is cut to that size before it is sent.
        cmdTrends.Parameters.Add("@who", SqlDbType.VarChar, 50).Value = who
        cmdTrends.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID

        cmdTrends.CommandType = CommandType.StoredProcedure
        daTrends.SelectCommand = cmdTrends
        Try
            daTrends.Fill(dt)
        Catch ex As Exception
            Dim msg As String = "accRptDB , Database error 5"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            If cnTrends IsNot Nothing Then cnTrends.Close()
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Calls gl_rpt_accountid_trends with the same three parameters as accountTrend. For equal
    ''' arguments the two methods send the same request and differ only in their error number.
    ''' </summary>
    Public Shared Function glAccountsTrends(ByVal from As Date, ByVal till As Date _
                                , ByVal AccountID As Integer, ByVal UserID As Integer _
                                , ByVal userS As String) As DataSet
        Dim cnRpt As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim daRpt As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet
        Dim cmdRpt As New SqlClient.SqlCommand("gl_rpt_accountid_trends", cnRpt)
        cmdRpt.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = from
        cmdRpt.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = till
        cmdRpt.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID

        cmdRpt.CommandType = CommandType.StoredProcedure
        daRpt.SelectCommand = cmdRpt
        Try
            daRpt.Fill(ds)
        Catch ex As Exception
            Dim msg As String = "accRptDB , Database error 6"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            If cnRpt IsNot Nothing Then cnRpt.Close()
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Returns Jobcosts account codes
    ''' </summary>
    Public Shared Function PlantDirectCostsLoad(ByVal PlantID As Integer, ByVal from As Date, ByVal till As Date, ByVal UserID As Integer, ByVal userS As String) As DataTable
        ' Runs accounts_rpt_plant_jobcosts_load for one PlantID and date range. Filling a
        ' DataTable keeps only the first result set of the procedure.
        Dim cn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim da As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim cmd As New SqlClient.SqlCommand("accounts_rpt_plant_jobcosts_load", cn)
        cmd.Parameters.Add("@PlantID", SqlDbType.Int, 10).Value = PlantID
        cmd.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = from
        cmd.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = till

        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd
        Try
            da.Fill(dt)
        Catch ex As Exception
            Dim msg As String = "accRptDB , Database error 7"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            If cn IsNot Nothing Then cn.Close()
        End Try
        Return dt
    End Function

    ''' <summary>
    ''' Shares its procedure and parameter list with glAccountsTrends and returns every result set
    ''' as a DataSet table.
    ''' </summary>
    Public Shared Function accountTrend(ByVal from As Date, ByVal till As Date _
                                    , ByVal AccountID As Integer, ByVal UserID As Integer _
                                    , ByVal userS As String) As DataSet
        Dim cnAccsTrend As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim daAccsTrend As New SqlClient.SqlDataAdapter
        Dim dsAccsTrend As New DataSet
        Dim cmdAccsTrend As New SqlClient.SqlCommand("gl_rpt_accountid_trends", cnAccsTrend)
        cmdAccsTrend.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = from
        cmdAccsTrend.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = till
        cmdAccsTrend.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID

        cmdAccsTrend.CommandType = CommandType.StoredProcedure
        daAccsTrend.SelectCommand = cmdAccsTrend
        Try
            daAccsTrend.Fill(dsAccsTrend)
        Catch ex As Exception
            Dim msg As String = "accRptDB , Database error 8"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            If cnAccsTrend IsNot Nothing Then cnAccsTrend.Close()
        End Try
        Return dsAccsTrend
    End Function

    ''' <summary>
    ''' Runs gl_sl_pl_bk_amounts for a date range and a ledger code passed as text. Which ledger
    ''' codes give rows is decided inside the procedure, not here.
    ''' </summary>
    Public Shared Function cjTransLoad(ByVal ledger As String, ByVal from As Date, ByVal till As Date _
                                       , ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim cnCjTransLoad As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim daCjTransLoad As New SqlClient.SqlDataAdapter
        Dim dsCjTransLoad As New DataSet
        Dim cmdCjTransLoad As New SqlClient.SqlCommand("gl_sl_pl_bk_amounts", cnCjTransLoad)
        cmdCjTransLoad.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = from
        cmdCjTransLoad.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = till
        ' Like who in trends, the ledger text is sent as VarChar(50), so anything past 50
        ' characters does not reach the procedure.
        cmdCjTransLoad.Parameters.Add("@Ledger", SqlDbType.VarChar, 50).Value = ledger

        cmdCjTransLoad.CommandType = CommandType.StoredProcedure
        daCjTransLoad.SelectCommand = cmdCjTransLoad
        Try
            daCjTransLoad.Fill(dsCjTransLoad)
        Catch ex As Exception
            Dim msg As String = "accRptDB , Database error 9"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            If cnCjTransLoad IsNot Nothing Then cnCjTransLoad.Close()
        End Try
        Return dsCjTransLoad
    End Function

    ''' <summary>
    ''' Runs gl_rpt_bd for the fromDate/tillDate range and returns all of its result sets in one
    ''' DataSet.
    ''' </summary>
    Public Shared Function rptBD(ByVal fromDate As Date, ByVal tillDate As Date, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim cnInvRpt As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim daInvRpt As New SqlClient.SqlDataAdapter
        Dim cmdInvRpt As New SqlClient.SqlCommand("gl_rpt_bd", cnInvRpt)
        cmdInvRpt.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        cmdInvRpt.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate

        cmdInvRpt.CommandType = CommandType.StoredProcedure
        daInvRpt.SelectCommand = cmdInvRpt

        Dim ds As New DataSet
        Try
            daInvRpt.Fill(ds)
        Catch ex As Exception
            Dim msg As String = "accRptDB , Database error 10"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            If cnInvRpt IsNot Nothing Then cnInvRpt.Close()
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Runs gl_rpt_tx for a date range and the InputOutput flag. The same flag is compared with
    ''' g.InputOutPut in rptTxDetail, where 1 pairs with sl_acc and 0 with pl_acc. Only the first
    ''' result set is returned.
    ''' </summary>
    Public Shared Function rptTx(ByVal fromDate As Date, ByVal tillDate As Date _
                                 , ByVal InputOutput As Integer, ByVal UserID As Integer _
                                 , ByVal userS As String) As DataTable
        Dim cnTx As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim daTx As New SqlClient.SqlDataAdapter
        Dim cmdTx As New SqlClient.SqlCommand("gl_rpt_tx", cnTx)
        cmdTx.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        cmdTx.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate
        cmdTx.Parameters.Add("@InputOutput", SqlDbType.Int, 50).Value = InputOutput

        cmdTx.CommandType = CommandType.StoredProcedure
        daTx.SelectCommand = cmdTx

        Dim dtRptHeadings As New DataTable
        Try
            daTx.Fill(dtRptHeadings)
        Catch ex As Exception
            Dim msg As String = "accRptDB , Database error 11"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            If cnTx IsNot Nothing Then cnTx.Close()
        End Try
        Return dtRptHeadings
    End Function

    ''' <summary>
    ''' Runs gl_rpt_txInv for a single TaxCodeID with no date range, and returns the first result
    ''' set as a DataTable.
    ''' </summary>
    Public Shared Function rptTxInv(ByVal TaxCodeID As Integer, ByVal UserID As Integer _
                                 , ByVal userS As String) As DataTable
        Dim cnTx As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim daTx As New SqlClient.SqlDataAdapter
        Dim cmdTx As New SqlClient.SqlCommand("gl_rpt_txInv", cnTx)
        cmdTx.Parameters.Add("@TaxCodeID", SqlDbType.Int, 50).Value = TaxCodeID

        cmdTx.CommandType = CommandType.StoredProcedure
        daTx.SelectCommand = cmdTx

        Dim dtRptHeadings As New DataTable
        Try
            daTx.Fill(dtRptHeadings)
        Catch ex As Exception
            Dim msg As String = "accRptDB , Database error 12"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            If cnTx IsNot Nothing Then cnTx.Close()
        End Try
        Return dtRptHeadings
    End Function

    ''' <summary>
    ''' Runs gl_rpt_balsh_load with no parameters and returns all of its result sets.
    ''' </summary>
    Public Shared Function loadBalSheet(ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim cnBalSheetLoad As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim daBalSheetLoad As New SqlClient.SqlDataAdapter
        Dim cmdBalSheetLoad As New SqlClient.SqlCommand("gl_rpt_balsh_load", cnBalSheetLoad)

        cmdBalSheetLoad.CommandType = CommandType.StoredProcedure
        daBalSheetLoad.SelectCommand = cmdBalSheetLoad
        Dim dsBalSheet As New DataSet
        Try
            daBalSheetLoad.Fill(dsBalSheet)
        Catch ex As Exception
            Dim msg As String = "accRptDB , Database error 13"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            If cnBalSheetLoad IsNot Nothing Then cnBalSheetLoad.Close()
        End Try
        Return dsBalSheet
    End Function

    ''' <summary>
    ''' Runs gl_rpt_trading_load with no parameters and returns all of its result sets in one
    ''' DataSet.
    ''' </summary>
    Public Shared Function tradingPreviewLoad(ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim cnTradingPreviewLoad As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim daTradingPreviewLoad As New SqlClient.SqlDataAdapter
        Dim cmdTradingPreviewLoad As New SqlClient.SqlCommand("gl_rpt_trading_load", cnTradingPreviewLoad)
        cmdTradingPreviewLoad.CommandType = CommandType.StoredProcedure
        daTradingPreviewLoad.SelectCommand = cmdTradingPreviewLoad
        Dim dsTradingPreview As New DataSet
        Try
            daTradingPreviewLoad.Fill(dsTradingPreview)
        Catch ex As Exception
            Dim msg As String = "accRptDB , Database error 14"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            If cnTradingPreviewLoad IsNot Nothing Then cnTradingPreviewLoad.Close()
        End Try
        Return dsTradingPreview
    End Function

    ''' <summary>
    ''' Runs gl_rpt_stat for a date range and an account type. It also sends a start-of-year date,
    ''' so the procedure can work from the beginning of the year in which the range starts.
    ''' </summary>
    Public Shared Function glTypeStatus(ByVal from As Date, ByVal till As Date _
                                        , ByVal AccountTypeID As Integer _
                                        , ByVal UserID As Integer, ByVal userS As String) As DataSet
        Dim cnAccountsRptLoad As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim daFilterAccountsLoad As New SqlClient.SqlDataAdapter
        Dim cmdFilterAccountsLoad As New SqlClient.SqlCommand("gl_rpt_stat", cnAccountsRptLoad)


        cmdFilterAccountsLoad.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = from
        cmdFilterAccountsLoad.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = till
        ' yrStart is 1 January of from's year at 01:01:01, not at midnight. For example, a from
        ' date in March of year Y gives 1 January Y 01:01:01, and a from date in December of Y
        ' gives the same value.
        cmdFilterAccountsLoad.Parameters.Add("@yrStart", SqlDbType.DateTime, 50).Value = New Date(from.Year, 1, 1, 1, 1, 1)
        cmdFilterAccountsLoad.Parameters.Add("@AccountTypeID", SqlDbType.Int, 50).Value = AccountTypeID

        cmdFilterAccountsLoad.CommandType = CommandType.StoredProcedure
        daFilterAccountsLoad.SelectCommand = cmdFilterAccountsLoad
        Dim dsGLRptLoad As New DataSet

        Try
            daFilterAccountsLoad.Fill(dsGLRptLoad)
        Catch ex As Exception
            Dim msg As String = "accRptDB , Database error 15"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            cnAccountsRptLoad.Close()
        End Try
        Return dsGLRptLoad
    End Function

    ''' <summary>
    ''' Builds ad-hoc SQL listing tax transactions from gl_tx_trn joined to gl_tx for a date range
    ''' and input/output flag. The journal argument can add invoice values, and RegionID can limit
    ''' the rows to accounts of one region. Only fixed text fragments are joined together; every
    ''' caller-supplied value goes in as a parameter.
    ''' </summary>
    Public Shared Function rptTxDetail(ByVal fromDate As Date, ByVal tillDate As Date, ByVal InputOutput As Integer _
                                       , ByVal journal As String, ByVal RegionID As Integer _
                                       , ByVal UserID As Integer _
                                       , ByVal userS As String) As DataTable
        ' Turning Nothing into an empty string lets the comparisons below run without a null
        ' check. An empty or unrecognised journal adds no join and no extra columns, so the result
        ' then holds only the six base columns.
        If journal Is Nothing Then : journal = "" : End If
        Dim joinDebt As String = ""
        Dim lineadd As String = ""
        ' For "sj", sales invoices are left-joined by Reference = InvoiceNo. OriginalValue is Net
        ' + Shipping + TotalTax with each missing part taken as 0. For example, Net 100, Shipping
        ' 10 and TotalTax 16.5 give 126.5, and a row with no matching invoice gives OriginalValue
        ' 0 and Remaining 0.
        If journal = "sj" Then
            joinDebt = " left join sj_jr_trn sj on g.Reference=sj.InvoiceNo "
            lineadd = " ,isnull(sj.Net,0)+isnull(sj.Shipping,0)+isnull(sj.TotalTax,0) as OriginalValue,isnull(sj.Remaining,0) as Remaining "
        ElseIf journal = "pj" Then
            ' The "pj" branch joins purchase invoices under the same alias sj, so both lineadd
            ' strings can refer to sj. Here the tax part of OriginalValue comes from InputTax
            ' instead of TotalTax.
            joinDebt = " left join pj_jr_trn sj on g.Reference=sj.InvoiceNo "
            lineadd = " ,isnull(sj.Net,0)+isnull(sj.Shipping,0)+isnull(sj.InputTax,0) as OriginalValue,isnull(sj.Remaining,0) as Remaining "
        End If
        ' These six base columns are always returned. An AccountID that is null comes back as '0',
        ' and lineadd adds its columns after Tax. joinDebt is appended after the gl_tx join, so
        ' the invoice join comes before any region join.
        Dim Qry As String = "Select isnull(g.AccountID,'0') as AccountID,g.Reference as InvoiceNo,tx.TaxCode,tx.TaxRate,g.DebitCredit,g.Tax " _
        & lineadd _
        & " from gl_tx_trn g  join gl_tx tx on g.TaxCodeID=tx.TaxCodeID " & joinDebt
        Dim addCond As String = ""
        ' When RegionID is 0, no region join is added and rows from every region are returned.
        If RegionID = 0 Then : addCond = ""
        Else
            ' When a region is given, an inner join keeps only rows whose account exists in the
            ' chosen ledger with that RegionID. InputOutput 1 uses sl_acc and 0 uses pl_acc. Any
            ' other InputOutput value adds no join, so the region is ignored.
            If InputOutput = 1 Then : addCond = " join sl_acc sl on g.AccountID=sl.AccountID and sl.RegionID=@RegionID "
            ElseIf InputOutput = 0 Then : addCond = " join pl_acc sl on g.AccountID=sl.AccountID and sl.RegionID=@RegionID "
            End If
        End If
        ' BETWEEN includes both ends, so transactions raised exactly at fromDate or tillDate are
        ' returned. Rows come back in TransactionID order.
        Qry = Qry & addCond & " where g.DateRaised between @fromDate and @tillDate and g.InputOutPut=@InputOutput  " & " Order by g.TransactionID"
        Dim cnTx As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim daTx As New SqlClient.SqlDataAdapter
        Dim cmdTx As New SqlClient.SqlCommand(Qry, cnTx)
        cmdTx.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        cmdTx.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate
        cmdTx.Parameters.Add("@InputOutput", SqlDbType.Int, 50).Value = InputOutput
        ' @RegionID is bound on every call, so the command has all its parameters whichever branch
        ' produced the text, including the case where the text never uses it.
        cmdTx.Parameters.Add("@RegionID", SqlDbType.Int, 50).Value = RegionID

        ' The SQL is plain text here, unlike the stored-procedure calls in every other method, so
        ' the whole query lives in the strings built above.
        cmdTx.CommandType = CommandType.Text
        daTx.SelectCommand = cmdTx

        Dim dtRptHeadings As New DataTable
        Try
            daTx.Fill(dtRptHeadings)
        Catch ex As Exception
            Dim msg As String = "accRptDB , Database error 16"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            If cnTx IsNot Nothing Then cnTx.Close()
        End Try
        Return dtRptHeadings
    End Function

    'Age Analysis invoices
    Public Shared Function AgeingInvoicesLoad(ByVal AccountID As Integer _
                                              , ByVal Journal As Integer _
                                              , ByVal UserID As Integer _
                                              , ByVal userS As String) As DataTable
        ' Runs gl_rpt_age_invoices for one account and returns the first result set as a
        ' DataTable.
        Dim cnPayLoad As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim daPayLoad As New SqlClient.SqlDataAdapter
        Dim cmdPayLoad As New SqlClient.SqlCommand("gl_rpt_age_invoices", cnPayLoad)
        cmdPayLoad.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        ' Journal is bound as an Int here, unlike the journal string in rptTxDetail. The procedure
        ' decides what each number selects.
        cmdPayLoad.Parameters.Add("@journal", SqlDbType.Int, 10).Value = Journal

        cmdPayLoad.CommandType = CommandType.StoredProcedure

        Dim dt As New DataTable
        Try
            ' As in rptBal, the adapter gets its command inside the Try; Fill is still the only
            ' step that opens the connection.
            daPayLoad.SelectCommand = cmdPayLoad
            daPayLoad.Fill(dt)
        Catch ex As Exception
            Dim msg As String = "accRptDB , Database error 17"
            ErrorMsgWrite.WriteMsg(msg, ex.Message, False)
            Throw New rem_gen.ServerException(msg, ex, 0)
        Finally
            If cnPayLoad IsNot Nothing Then cnPayLoad.Close()
        End Try
        Return dt
    End Function
End Class
