' Runs report queries against the SQL Server database named by the currentDBStr setting and
' returns the rows as a DataTable or DataSet. Each shared function opens its own connection,
' builds a command and lets SqlDataAdapter.Fill run it. A failure is logged through WriteMsg with
' a numbered message, then rethrown as a ServerException that wraps the original exception. The
' connection is closed in Finally, and no state is kept between calls.
Imports rem_gen
Imports System.Data.SqlClient


Public Class suRptDB


    Public Shared Function loadIndexFull(ByVal StatusID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Dim resultsTable As New DataTable
        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlCommand
        Dim da As New SqlDataAdapter

        cmd = New SqlCommand("pl_index_full", sqlConnection1)
        ' The procedure receives only the status filter.
        cmd.Parameters.Add("StatusID", SqlDbType.Int, 50).Value = StatusID
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd

        Try
            ' Fill opens the closed connection itself, so no explicit Open is needed before it.
            da.Fill(resultsTable)
        Catch ex As Exception
            Dim msg = "suRptDB , Database Error 1"
            WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If sqlConnection1 IsNot Nothing Then
                sqlConnection1.Close()
            End If
        End Try

        Return resultsTable

    End Function
    Public Shared Function rptByAttribute(ByVal Attribute As String, ByVal from As DateTime, ByVal Till As DateTime,
                                          ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        ' An Attribute other than the three handled values leaves the command without text. Fill
        ' then fails, and the caller gets a ServerException with "Database Error 2".
        Dim sp As String = ""
        If Attribute = "reg" Then
            sp = "rpt_purchases_reg"
        ElseIf Attribute = "item_type" Then
            sp = "rpt_purchases_itemty"
        ElseIf Attribute = "retReg" Then
            ' Sums net, shipping and tax per region for journal rows with DebitCredit = 0 raised
            ' between the two dates. The inner join and the date filter drop any region with no
            ' matching rows.
            sp = "Select ty.Region,isnull(sum(a.Net),0) as NetPurchases,isnull(sum(a.Shipping),0) as Shipping,isnull(sum(a.Tax),0) as Tax " &
                 " from cu_rg ty " &
                 " left join pl_acc cu on ty.RegionID = cu.RegionID " &
                 " join sl_pl_jr_rt a on cu.AccountID=a.AccountID and a.DebitCredit=0 " &
                 " where a.DateRaised between @DateFrom and @DateTill " &
                 " group by ty.Region " &
                 " order by ty.Region"
        End If

        Dim resultsTable As New DataTable
        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlCommand
        Dim da As New SqlDataAdapter

        cmd = New SqlCommand(sp, sqlConnection1)
        ' The same three parameters are added for every attribute, but the inline query does not
        ' reference @AccountID.
        cmd.Parameters.Add("@DateFrom", SqlDbType.DateTime).Value = from
        cmd.Parameters.Add("@DateTill", SqlDbType.DateTime).Value = Till
        cmd.Parameters.Add("@AccountID", SqlDbType.Int).Value = AccountID
        ' Only retReg is inline SQL text. The other attributes name stored procedures.
        If Attribute = "retReg" Then
            cmd.CommandType = CommandType.Text
        Else
            cmd.CommandType = CommandType.StoredProcedure
        End If

        da.SelectCommand = cmd

        Try
            da.Fill(resultsTable)
        Catch ex As Exception
            Dim msg = "suRptDB , Database Error 2"
            WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            If sqlConnection1 IsNot Nothing Then
                sqlConnection1.Close()
            End If
        End Try

        Return resultsTable

    End Function

    Public Shared Function indexRptByBalance(ByVal Balance As Decimal, ByVal Prefix As Integer,
                                             ByVal UserID As Integer, ByVal userS As String) As DataSet
        ' A DataSet is used so that each result set the procedure returns is filled into its own
        ' table.
        Dim resultsset As New DataSet
        Dim sqlConnection1 As New SqlConnection(My.Settings.currentDBStr)
        Dim cmd As SqlCommand
        Dim da As New SqlDataAdapter

        cmd = New SqlCommand("su_rpt_all_bal", sqlConnection1)
        cmd.Parameters.Add("@Prefix", SqlDbType.Int, 10).Value = Prefix
        cmd.Parameters.Add("@Balance", SqlDbType.Decimal, 50).Value = Balance
        cmd.CommandType = CommandType.StoredProcedure
        da.SelectCommand = cmd

        Try
            da.Fill(resultsset)
        Catch ex As Exception
            Dim msg = "surptDB , Database Error  3"
            WriteMsg(msg, ex.Message, False)
            Throw New ServerException(msg, ex, 0)
        Finally
            ' Closing here also covers the error path, after the exception has been logged and
            ' wrapped.
            If sqlConnection1 IsNot Nothing Then
                sqlConnection1.Close()
            End If
        End Try

        Return resultsset

    End Function

End Class
