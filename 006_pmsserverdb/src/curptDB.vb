' Builds report tables over sales accounts: a customer account listing, sales totals grouped by a
' chosen attribute, an item sales report and a balance report. Each method fills its result
' through a SqlDataAdapter on a connection built from application settings, then closes the
' connection in Finally. On failure, each method logs the error without a message box and throws
' rem_gen.ServerException with a numbered label that identifies the method.
Imports System.Data.SqlClient
Imports landetor

Public Class curptDB

    ''' <summary>
    ''' Returns one row per account in AccountID order, with names taken from the lookup tables. A
    ''' StatusID of zero or less lists every status. A positive bal adds a Balance column.
    ''' </summary>
    Public Shared Function indexFull(ByVal StatusID As Integer, ByVal bal As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Const pname As String = "curptDB , Database Error  1"
        Dim whereStr As String = "", balance As String = ""

        If StatusID > 0 Then
            whereStr = " where g.CustomerStatusID=@StatusID"
        End If

        If bal > 0 Then
            ' Example: with Prefix 1 and Bal 250 the column reads "Dr 250"; with any other Prefix
            ' it reads "Cr 250".
            balance = ", case (g.Prefix) when 1  then 'Dr' else 'Cr' end+' '+convert(varchar(50),Bal) as Balance "
        End If

        ' The join to cu_st is an inner join, so accounts with no matching status row are left out
        ' even when no status filter is set. The other lookups are left joins that fall back to
        ' 'n.a.' or an empty string.
        Dim sQuery As String = "Select g.AccountID ,g.AccountName,isnull(ct.CustomerType,'n.a.') as [Type] " & _
        ",isnull(cs.CustomerStatus,'') as Status,isnull(r.Region,'') as Region,isnull(sh.ShipMethod,'n.a.') as ShipMethod,g.Discount,g.CreditLimit " + _
            balance + " ,isnull(c.CurrencySymbol,'n.a.') as Currency ,g.CustVatNo as TaxNo," & _
            "isnull(tx.TaxCode,'n.a.') as TaxCode,g.DateRaised  from sl_acc g " & _
            "left join cp_cur c on g.CurrencyID = c.CurrencyID left join cu_ty ct on g.CustomerTypeID=ct.CustomerTypeID join " + _
                  "cu_st cs on g.CustomerStatusID=cs.CustomerStatusID left join sh_methods sh on g.ShipMethodID=sh.ShipMethodID " & _
                  "left join cu_rg r on g.RegionID=r.RegionID left join gl_tx tx on g.TaxCodeID=tx.TaxCodeID " & whereStr & " Order By g.AccountID"

        Dim currTable As New DataTable
        Dim myConnection As New SqlConnection(My.Settings.currentDBStr)
        Dim myAdapter As New SqlDataAdapter
        Dim myCommand As New SqlCommand(sQuery, myConnection)

        ' @StatusID is always added. When StatusID is not positive the query text never refers to
        ' it, and the parameter is passed without effect.
        myCommand.Parameters.Add("@StatusID", SqlDbType.Int, 50).Value = StatusID
        myCommand.CommandType = CommandType.Text
        myAdapter.SelectCommand = myCommand

        Try
            ' Fill opens a closed connection itself and closes it again afterwards, so no explicit
            ' Open is needed.
            myAdapter.Fill(currTable)
        Catch ex As Exception
            Dim pm As String, sm As String
            pm = pname
            sm = ex.Message
            Call ErrorMsgWrite.WriteMsg(pm, sm, False)
            Throw New rem_gen.ServerException(pname, ex, 0)
        Finally
            If Not myConnection Is Nothing Then
                myConnection.Close()
            End If
        End Try
        Return currTable
    End Function

    ''' <summary>
    ''' Picks the query from Attribute. 'cat' and 'retReg' run inline grouped totals, while 'reg',
    ''' 'item_type' and 'username' call report stored procedures. Any other value leaves the command
    ''' text empty, so Fill throws and the error is logged and wrapped like any other failure.
    ''' </summary>
    Public Shared Function loadAttributeSale(ByVal Attribute As String, ByVal from As Date, ByVal Till As Date, ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Const pname As String = "curptDB , Database Error  2"

        Dim sQuery As String = ""
        If Attribute = "cat" Then
            ' Sums Net, Shipping and TotalTax from sj_jr_trn for each customer type. The inner
            ' join to the transactions drops types with no sales in the range. BETWEEN includes
            ' both ends, so a Till value at midnight leaves out transactions later that same day.
            sQuery = "Select ty.CustomerType,isnull(sum(a.Net),0) as NetSales,isnull(sum(a.Shipping),0) as Shipping,isnull(sum(a.TotalTax),0) as Tax  " _
            + "from cu_ty ty " _
            + " left join sl_acc cu on ty.CustomerTypeID = cu.CustomerTypeID  " _
            + "join sj_jr_trn a on cu.AccountID=a.AccountID " _
            + " where a.DateRaised between @DateShippedFrom and @DateShippedTill " _
            + " group by ty.CustomerType  order by ty.customerType"

        ElseIf Attribute = "retReg" Then
            ' Groups by region using sl_pl_jr_rt and counts only rows with DebitCredit = 1. This
            ' query reads a Tax column where the 'cat' query reads TotalTax.
            sQuery = "Select ty.Region,isnull(sum(a.Net),0) as NetSales,isnull(sum(a.Shipping),0) as Shipping,isnull(sum(a.Tax),0) as Tax  " _
            + "from cu_rg ty " _
            + " left join sl_acc cu on ty.RegionID = cu.RegionID  " _
            + "join sl_pl_jr_rt a on cu.AccountID=a.AccountID and a.DebitCredit=1 " _
            + " where a.DateRaised between @DateShippedFrom and @DateShippedTill " _
            + " group by ty.Region  order by ty.Region"

        ElseIf Attribute = "reg" Then
            sQuery = "rpt_sales_reg"

        ElseIf Attribute = "item_type" Then
            sQuery = "rpt_sales_itemty"

        ElseIf Attribute = "username" Then
            sQuery = "rpt_sales_us"
        End If

        Dim currTable As New DataTable
        Dim myConnection As New SqlConnection(My.Settings.currentDBStr)
        Dim myAdapter As New SqlDataAdapter
        Dim myCommand As New SqlCommand(sQuery, myConnection)

        ' All three parameters are added for every attribute. The two inline queries use only the
        ' date pair and never refer to @AccountID.
        myCommand.Parameters.Add("@DateShippedFrom", SqlDbType.DateTime).Value = from
        myCommand.Parameters.Add("@DateShippedTill", SqlDbType.DateTime).Value = Till
        myCommand.Parameters.Add("@AccountID", SqlDbType.Int).Value = AccountID

        ' Only the two inline queries run as text. Every other Attribute value, the unmatched ones
        ' included, sends sQuery as a stored procedure name.
        If Attribute = "cat" Or Attribute = "retReg" Then
            myCommand.CommandType = CommandType.Text
        Else
            myCommand.CommandType = CommandType.StoredProcedure
        End If
        myAdapter.SelectCommand = myCommand

        Try
            myAdapter.Fill(currTable)
        Catch ex As Exception
            Dim pm As String, sm As String
            pm = pname
            sm = ex.Message
            Call ErrorMsgWrite.WriteMsg(pm, sm, False)
            Throw New rem_gen.ServerException(pname, ex, 0)
        Finally
            If Not myConnection Is Nothing Then
                myConnection.Close()
            End If
        End Try
        Return currTable

    End Function

    Public Shared Function rptInv(ByVal from As Date, ByVal Till As Date, ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
        Const pname As String = "curptDB , Database Error  3"

        Dim currTable As New DataTable
        Dim myConnection As New SqlConnection(My.Settings.currentDBStr)
        Dim myAdapter As New SqlDataAdapter
        Dim myCommand As New SqlCommand("rpt_sales_item", myConnection)

        myCommand.Parameters.Add("@fromDate", SqlDbType.DateTime).Value = from
        myCommand.Parameters.Add("@tillDate", SqlDbType.DateTime).Value = Till
        myCommand.Parameters.Add("@AccountID", SqlDbType.Int).Value = AccountID
        myCommand.CommandType = CommandType.StoredProcedure

        myAdapter.SelectCommand = myCommand

        Try
            myAdapter.Fill(currTable)
        Catch ex As Exception
            Dim pm As String, sm As String
            pm = pname
            sm = ex.Message
            Call ErrorMsgWrite.WriteMsg(pm, sm, False)
            Throw New rem_gen.ServerException(pname, ex, 0)
        Finally
            If Not myConnection Is Nothing Then
                myConnection.Close()
            End If
        End Try
        Return currTable
    End Function

#Region "Full Balance"

    ''' <summary>
    ''' Calls cu_rpt_all_bal with a balance and prefix and returns a DataSet. Each result set the
    ''' procedure produces becomes its own table, named Table, Table1 and so on.
    ''' </summary>
    Public Shared Function indexRptByBalance(ByVal Balance As Decimal, ByVal Prefix As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
        Const pname As String = "curptDB , Database Error  4"
        Dim ds As New DataSet
        Dim myConnection As New SqlConnection(My.Settings.currentDBStr)
        Dim myAdapter As New SqlDataAdapter
        Dim myCommand As New SqlCommand("cu_rpt_all_bal", myConnection)

        myCommand.Parameters.Add("@Prefix", SqlDbType.Int, 10).Value = Prefix
        myCommand.Parameters.Add("@Balance", SqlDbType.Decimal, 50).Value = Balance
        myCommand.CommandType = CommandType.StoredProcedure
        myAdapter.SelectCommand = myCommand

        Try
            myAdapter.Fill(ds)
        Catch ex As Exception
            Dim pm As String, sm As String
            pm = pname
            sm = ex.Message
            Call ErrorMsgWrite.WriteMsg(pm, sm, False)
            Throw New rem_gen.ServerException(pname, ex, 0)
        Finally
            If Not myConnection Is Nothing Then
                myConnection.Close()
            End If
        End Try
        Return ds

    End Function

#End Region


End Class
