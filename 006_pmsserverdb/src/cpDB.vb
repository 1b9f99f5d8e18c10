' Data access for company settings, tax codes, branches, numbering starts, a daily activity
' summary and a document log, all against the database in My.Settings.currentDBStr. Every method
' creates its own connection and command, binds any parameters, and runs either a stored procedure
' or inline SQL. Each then returns a DataTable, a DataSet, a new ID or nothing. No state is kept
' between calls; methods are linked only through shared columns, for instance cp_dt.slStart is
' both the customer start number written by updateExtAccsStart and the counter insertBrName takes
' branch IDs from. Failures inside each Try are logged through WriteMsg and rethrown as
' ServerException wrapping the original exception.
Imports System.Data.SqlTypes
Imports rem_gen
Imports pms_server_db.ErrorMsgWrite
Imports landetor
Imports System.Runtime.Serialization.Formatters.Binary
Imports Microsoft.SqlServer.Management.Smo
Imports System.Data.SqlClient

Public Class cpDB
    ''' <summary>
    ''' Returns the rows produced by cp_details_load. The adapter is built from a plain string, so
    ''' the command type stays Text; SQL Server still runs a lone procedure name as a call because
    ''' it is the first statement of the batch. Fill opens the closed connection itself and closes
    ''' it again when done.
    ''' </summary>
    Public Shared Function details(UserID As Integer, ByVal userS As String) As DataTable
        Dim dt As New DataTable
        Try
            Dim dad As SqlClient.SqlDataAdapter
            Dim cn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
            dad = New SqlClient.SqlDataAdapter("cp_details_load", cn)
            dad.Fill(dt)
        Catch ex As Exception
            ' The number in each message, 1 to 21, is unique per method, so a logged line
            ' identifies the call that failed, while the original exception travels inside
            ' ServerException as the inner exception.
            Dim msg As String = "cpDB , Database Error 1"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Creates the company record through cp_ins and returns the first column of the first row the
    ''' procedure selects. Only the seven setting parameters are sent; the size 50 given to Int
    ''' parameters has no effect, since size is ignored for fixed-length types.
    ''' </summary>
    Public Shared Function insertFirstTime(shStart As Integer, shPrefix As String, oeStart As Integer, oePrefix As String, AccountName As String, curSymb As String, curName As String, UserID As Integer, UserS As String) As Integer
        Dim strC As String = My.Settings.currentDBStr
        Dim cn As New SqlClient.SqlConnection(strC)
        Dim cmdIns As New SqlClient.SqlCommand("cp_ins", cn)
        cmdIns.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = AccountName
        cmdIns.Parameters.Add("@shStart", SqlDbType.Int, 50).Value = shStart
        cmdIns.Parameters.Add("@shPrefix", SqlDbType.VarChar, 50).Value = shPrefix
        cmdIns.Parameters.Add("@oeStart", SqlDbType.Int, 50).Value = oeStart
        cmdIns.Parameters.Add("@oePrefix", SqlDbType.VarChar, 50).Value = oePrefix
        cmdIns.Parameters.Add("@curSymb", SqlDbType.VarChar, 50).Value = curSymb
        cmdIns.Parameters.Add("@curName", SqlDbType.VarChar, 50).Value = curName
        cmdIns.CommandType = CommandType.StoredProcedure
        Try
            cn.Open()
            ' Returning from inside Try still runs Finally, so the connection closes on success
            ' too. If the procedure selects no row, ExecuteScalar yields Nothing and CInt turns it
            ' into 0; a DBNull value makes CInt throw, which is caught and wrapped as Error 2.
            Return CInt(cmdIns.ExecuteScalar())
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 2"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Overwrites the editable company settings of one AccountID via cp_update. Strings longer than
    ''' a parameter's declared size (50, or 100 for CatalogImagePath) are cut to that size before
    ''' they are sent.
    ''' </summary>
    Public Shared Sub update(AccountID As Integer, AccountName As String, RegistrationNo As String, VatNo As String, AccountYearStart As Date, ValMethod As String, UseLogo As Integer, CatalogImagePath As String, MailServer As String, OePrefix As String, shPrefix As String, UserID As Integer, ByVal userS As String)
        Dim strC As String = My.Settings.currentDBStr
        Dim cn As New SqlClient.SqlConnection(strC)
        Dim cmd As New SqlClient.SqlCommand("cp_update", cn)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        cmd.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = AccountName
        cmd.Parameters.Add("@RegistrationNo", SqlDbType.VarChar, 50).Value = RegistrationNo
        cmd.Parameters.Add("@VatNo", SqlDbType.VarChar, 50).Value = VatNo
        cmd.Parameters.Add("@AccountYearStart", SqlDbType.DateTime, 50).Value = AccountYearStart
        cmd.Parameters.Add("@ValMethod", SqlDbType.VarChar, 50).Value = ValMethod
        cmd.Parameters.Add("@UseLogo", SqlDbType.Int, 10).Value = UseLogo
        cmd.Parameters.Add("@CatalogImagePath", SqlDbType.VarChar, 100).Value = CatalogImagePath
        cmd.Parameters.Add("@MailServer", SqlDbType.VarChar, 50).Value = MailServer
        cmd.Parameters.Add("@OePrefix", SqlDbType.VarChar, 50).Value = OePrefix
        cmd.Parameters.Add("@shPrefix", SqlDbType.VarChar, 50).Value = shPrefix
        cmd.CommandType = CommandType.StoredProcedure
        Try
            cn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 3"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Saves the five quotation, sales invoice and purchase order text fields of one account
    ''' through cp_quotext_update; QuotationText1 allows 500 characters and the other four 250, and
    ''' longer input is cut to those sizes by the parameters.
    ''' </summary>
    Public Shared Sub quoTextUpdate(AccountID As Integer, QuotationText1 As String, SalesInvoiceText As String, SalesInvoiceText2 As String, PurchaseOrderText As String, PurchaseOrderText2 As String, UserID As Integer, ByVal userS As String)
        Dim strC As String = My.Settings.currentDBStr
        Dim cn As New SqlClient.SqlConnection(strC)
        Dim cmd As New SqlClient.SqlCommand("cp_quotext_update", cn)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        cmd.Parameters.Add("@QuotationText1", SqlDbType.VarChar, 500).Value = QuotationText1
        cmd.Parameters.Add("@SalesInvoiceText", SqlDbType.VarChar, 250).Value = SalesInvoiceText
        cmd.Parameters.Add("@SalesInvoiceText2", SqlDbType.VarChar, 250).Value = SalesInvoiceText2
        cmd.Parameters.Add("@PurchaseOrderText", SqlDbType.VarChar, 250).Value = PurchaseOrderText
        cmd.Parameters.Add("@PurchaseOrderText2", SqlDbType.VarChar, 250).Value = PurchaseOrderText2
        cmd.CommandType = CommandType.StoredProcedure
        Try
            cn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 4"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Returns whatever rows cp_logo gives for one AccountID. Fill opens and closes the connection
    ''' on its own, so the Close in Finally only acts if the connection was left open.
    ''' </summary>
    Public Shared Function Logo(AccountID As Integer, UserID As Integer, ByVal userS As String) As DataTable
        Dim strC As String = My.Settings.currentDBStr
        Dim cn As New SqlClient.SqlConnection(strC)
        Dim dad As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim cmd As New SqlClient.SqlCommand("cp_logo", cn)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        cmd.CommandType = CommandType.StoredProcedure
        dad.SelectCommand = cmd
        Try
            dad.Fill(dt)
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 5"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
        Return dt
    End Function
    ''' <summary>
    ''' Clears the logo by setting the Logo column to NULL rather than deleting the cp_dt row, so
    ''' the other company settings stay. An AccountID with no row updates nothing and raises no
    ''' error.
    ''' </summary>
    Public Shared Sub deleteLogo(AccountID As Integer, UserID As Integer, ByVal userS As String)
        Dim strC As String = My.Settings.currentDBStr
        Dim cn As New SqlClient.SqlConnection(strC)
        Dim cmd As New SqlClient.SqlCommand("update cp_dt set Logo= Null where AccountID=@AccountID", cn)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        cmd.CommandType = CommandType.Text
        Try
            cn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 6"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Stores image bytes for one account through cp_logo_insert. fileSize becomes the Binary
    ''' parameter size, which caps how many bytes are sent: with fileSize 1000 and a 1200-byte array
    ''' only 1000 bytes reach the server, so the stored image matches the array only when fileSize
    ''' equals CompLogo.Length.
    ''' </summary>
    Public Shared Sub insertLogo(AccountID As Integer, CompLogo As Byte(), fileSize As Long, UserID As Integer, ByVal userS As String)
        Dim strC As String = My.Settings.currentDBStr
        Dim cn As New SqlClient.SqlConnection(strC)
        Dim cmd As New SqlClient.SqlCommand("cp_logo_insert", cn)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        ' CInt runs before the Try, so a fileSize above Integer.MaxValue raises OverflowException
        ' without being logged or wrapped.
        cmd.Parameters.Add("@CompLogo", SqlDbType.Binary, CInt(fileSize)).Value = CompLogo
        cmd.CommandType = CommandType.StoredProcedure
        Try
            cn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 7"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
    End Sub
#Region "tax codes"
    Public Shared Sub insertTaxCode(TaxCode As String, TaxRate As Decimal, TaxDescription As String, TaxType As Integer, TaxShipping As Integer, accum As Integer, UserID As Integer, ByVal userS As String)
        ' The new TaxCodeID is the current maximum plus one, worked out in the same statement as
        ' the insert. An aggregate without GROUP BY always yields one row, so an empty table gives
        ' isnull(NULL,0)+1 = 1, and a table whose highest ID is 7 gives 8. updlock with holdlock
        ' keeps the range locked until the statement ends, so a concurrent insert waits instead of
        ' reading the same maximum.
        Dim inst As String = "insert gl_tx(TaxCodeID,TaxCode, TaxRate, Description, LastUpdated, TaxType,TaxShipping,Accum) Select isnull(max(TaxCodeID),0)+1,@TaxCode,@TaxRate,@TaxDescription,getdate(),@TaxType,@TaxShipping,@Accum from gl_tx with (updlock, holdlock)"
        Dim cn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim cmd As New SqlClient.SqlCommand(inst, cn)
        cmd.Parameters.Add("@TaxCode", SqlDbType.VarChar, 50).Value = TaxCode
        cmd.Parameters.Add("@TaxRate", SqlDbType.Decimal, 50).Value = TaxRate
        cmd.Parameters.Add("@TaxDescription", SqlDbType.VarChar, 100).Value = TaxDescription
        cmd.Parameters.Add("@TaxType", SqlDbType.Int, 50).Value = TaxType
        cmd.Parameters.Add("@TaxShipping", SqlDbType.Int, 50).Value = TaxShipping
        cmd.Parameters.Add("@Accum", SqlDbType.Int, 50).Value = accum
        cmd.CommandType = CommandType.Text
        Try
            cn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 8"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites every field of the tax code with the given TaxCodeID and stamps LastUpdated with
    ''' the server time; an ID that matches no row changes nothing and raises no error.
    ''' </summary>
    Public Shared Sub updateTaxCode(TaxCodeID As Integer, TaxCode As String, TaxRate As Decimal, TaxDescription As String, TaxType As Integer, TaxShipping As Integer, accum As Integer, UserID As Integer, ByVal userS As String)
        Dim cn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim cmd As New SqlClient.SqlCommand("Update gl_tx set TaxCode=@TaxCode,TaxRate=@TaxRate,Description=@TaxDescription,LastUpdated=getdate(),TaxType=@TaxType,TaxShipping=@TaxShipping,Accum=@Accum where TaxCodeID=@TaxCodeID", cn)
        cmd.Parameters.Add("@TaxCodeID", SqlDbType.Int, 50).Value = TaxCodeID
        cmd.Parameters.Add("@TaxCode", SqlDbType.VarChar, 50).Value = TaxCode
        cmd.Parameters.Add("@TaxRate", SqlDbType.Decimal, 50).Value = TaxRate
        cmd.Parameters.Add("@TaxDescription", SqlDbType.VarChar, 100).Value = TaxDescription
        cmd.Parameters.Add("@TaxType", SqlDbType.Int, 10).Value = TaxType
        cmd.Parameters.Add("@TaxShipping", SqlDbType.Int, 10).Value = TaxShipping
        cmd.Parameters.Add("@Accum", SqlDbType.Int, 50).Value = accum
        cmd.CommandType = CommandType.Text
        Try
            cn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 9"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Removes only the gl_tx row with this ID; inv_in rows whose ItemTaxCodeID holds it are not
    ''' touched by this statement and keep the old value.
    ''' </summary>
    Public Shared Sub deleteTaxCode(TaxCodeID As Integer, UserID As Integer, ByVal userS As String)
        Dim cn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim cmd As New SqlClient.SqlCommand("delete gl_tx where TaxCodeID=@TaxCodeID", cn)
        cmd.Parameters.Add("@TaxCodeID", SqlDbType.Int, 50).Value = TaxCodeID
        cmd.CommandType = CommandType.Text
        Try
            cn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 10"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Sets the tax code on every inv_in row whose ItemNumber matches, so all rows sharing that
    ''' item number change together; no match means no change and no error.
    ''' </summary>
    Public Shared Sub updateTxCdInv(ItemNumber As String, TaxCodeID As Integer, UserID As Integer, ByVal userS As String)
        Dim cn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim cmd As New SqlClient.SqlCommand("Update inv_in set ItemTaxCodeID=@TaxCodeID where ItemNumber=@ItemNumber", cn)
        cmd.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50).Value = ItemNumber
        cmd.Parameters.Add("@TaxCodeID", SqlDbType.Int, 50).Value = TaxCodeID
        cmd.CommandType = CommandType.Text
        Try
            cn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 11"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
    End Sub
    Public Shared Function loadTxCodes(UserID As Integer, ByVal userS As String) As DataTable
        ' isnull turns missing TaxShipping and Accum into 0, so callers read integers rather than
        ' DBNull; rows come back sorted by TaxCode, not by TaxCodeID.
        Dim query As String = "Select TaxCodeID,TaxCode,TaxRate,Description,isnull(TaxShipping,0) as TaxShipping,isnull(Accum,0) as Accum,LastUpdated,TaxType from gl_tx order by TaxCode"
        Dim cn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim dad As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim cmd As New SqlClient.SqlCommand(query, cn)
        cmd.CommandType = CommandType.Text
        dad.SelectCommand = cmd
        Try
            dad.Fill(dt)
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 12"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
        Return dt
    End Function
#End Region
#Region "Branches"
    ''' <summary>
    ''' Creates a branch and returns its ID. The ID comes from cp_dt.slStart, not from br_dt: the
    ''' highest slStart plus one, so 40 gives branch 41. The update has no WHERE, so every cp_dt row
    ''' then holds slStart 41, and the customer start number moves on together with the branch
    ''' counter.
    ''' </summary>
    Public Shared Function insertBrName(AccountName As String, UserID As Integer, UserS As String) As Integer
        Dim inst As String = " Declare @ID int " & _
                            " set @ID=isnull((Select max(slStart) from cp_dt),0) " & _
                            " update cp_dt set slStart=@ID+1 " & _
                            " Insert br_dt(AccountID,AccountName,LastUpdated) " & _
                            " Values(@ID+1,@AccountName,getdate()) " & _
                            " Select @ID+1"
        Dim cn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        ' The connection is opened before the Try so that the transaction can be started on it; a
        ' failure while opening therefore reaches the caller as the raw exception, neither logged
        ' nor wrapped.
        cn.Open()
        ' The transaction ties the counter update and the branch insert together: if either fails,
        ' Rollback undoes both, so slStart does not advance without a matching br_dt row.
        Dim tran As SqlClient.SqlTransaction = cn.BeginTransaction
        Dim cmd As New SqlClient.SqlCommand(inst, cn, tran)
        cmd.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = AccountName
        cmd.CommandType = CommandType.Text
        Try
            Dim ID As Integer = CInt(cmd.ExecuteScalar())
            tran.Commit()
            Return ID
        Catch ex As Exception
            tran.Rollback()
            Dim msg As String = "cpDB , Database Error 13"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
    End Function
    ''' <summary>
    ''' task 1 renames the branch; task 2 deletes it and moves its inv_sf_br_mov rows to BranchID 0
    ''' in the same batch. Any other task leaves the command text empty, so ExecuteNonQuery throws
    ''' InvalidOperationException, which is logged and wrapped as Error 14.
    ''' </summary>
    Public Shared Sub updateBR(accountID As String, AccountName As String, task As Integer, UserID As Integer, ByVal userS As String)
        Dim inst As String = ""
        If task = 1 Then
            inst = "update br_dt set AccountName=@AccountName, LastUpdated=getdate() where AccountID=@AccountID"
        ElseIf task = 2 Then
            inst = "Delete br_dt where AccountID=@AccountID" & _
                   " Update inv_sf_br_mov set BranchID=0 where BranchID=@AccountID"
        End If
        Dim cn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim cmd As New SqlClient.SqlCommand(inst, cn)
        ' accountID arrives as a String but is bound to an Int parameter; the conversion happens
        ' when the command runs, so text such as "12" works and non-numeric text fails inside the
        ' Try.
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = accountID
        ' @AccountName is bound for both tasks; the delete batch simply does not refer to it.
        cmd.Parameters.Add("@AccountName", SqlDbType.VarChar, 50).Value = AccountName
        cmd.CommandType = CommandType.Text
        Try
            cn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 14"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Lists all branches sorted by name, carrying the same AccountID values that insertBrName
    ''' returned.
    ''' </summary>
    Public Shared Function loadBranchIndex(UserID As Integer, ByVal userS As String) As DataTable
        Dim query As String = "Select AccountID,AccountName,LastUpdated from br_dt order by AccountName"
        Dim cn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim dad As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim cmd As New SqlClient.SqlCommand(query, cn)
        cmd.CommandType = CommandType.Text
        dad.SelectCommand = cmd
        Try
            dad.Fill(dt)
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 15"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
        Return dt
    End Function
#End Region
#Region "Changing Starting no's-directly on db"
    ''' <summary>
    ''' Writes StartNo into both oeStart and oeIDS of one account, so afterwards the two columns
    ''' hold the same number; an AccountID with no row changes nothing.
    ''' </summary>
    Public Shared Sub updateOEStart(AccountID As Integer, StartNo As Integer, UserID As Integer, ByVal userS As String)
        Dim cn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim cmd As New SqlClient.SqlCommand("Update cp_dt set oeStart=@StartNo,oeIDS=@StartNo where AccountId=@AccountID", cn)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        cmd.Parameters.Add("@StartNo", SqlDbType.Int, 50).Value = StartNo
        cmd.CommandType = CommandType.Text
        Try
            cn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 16"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as updateOEStart for the sh columns: shStart and shIDS both receive StartNo for
    ''' the matching account.
    ''' </summary>
    Public Shared Sub updateSHStart(AccountID As Integer, StartNo As Integer, UserID As Integer, ByVal userS As String)
        Dim cn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim cmd As New SqlClient.SqlCommand("Update cp_dt set shStart=@StartNo,shIDS=@StartNo where AccountId=@AccountID", cn)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        cmd.Parameters.Add("@StartNo", SqlDbType.Int, 50).Value = StartNo
        cmd.CommandType = CommandType.Text
        Try
            cn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 17"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Sets the customer and supplier start numbers of one account. Because insertBrName takes
    ''' branch IDs from the highest slStart, this also moves the branch counter: setting
    ''' customerStart to 10 on the row with the highest slStart makes the next new branch ID 11.
    ''' </summary>
    Public Shared Sub updateExtAccsStart(AccountID As Integer, customerStart As Integer, SupplierStart As Integer, UserID As Integer, ByVal userS As String)
        Dim cn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim cmd As New SqlClient.SqlCommand("Update cp_dt set slStart=@slStart,plStart=@plStart where AccountId=@AccountID", cn)
        cmd.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
        cmd.Parameters.Add("@slStart", SqlDbType.Int, 50).Value = customerStart
        cmd.Parameters.Add("@plStart", SqlDbType.Int, 50).Value = SupplierStart
        cmd.CommandType = CommandType.Text
        Try
            cn.Open()
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 18"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
    End Sub
#End Region
#Region "Activity delivery summary"
    ''' <summary>
    ''' Works out three time limits from the local clock and passes them with ShippingWindow to
    ''' cp_act_sum; the DataSet receives one table per result set the procedure returns. At 10:30 on
    ''' day D, todayFrom is D 00:00:00, yesterdayFrom is D-1 00:00:00 and yesterdayTill is D-1
    ''' 23:59:59.
    ''' </summary>
    Public Shared Function activitySummary(AccountID As Integer, ShippingWindow As Integer, UserID As Integer, ByVal userS As String) As DataSet
        Dim ds As New DataSet
        Try
            Dim todayFrom As New Date(Now.Year, Now.Month, Now.Day, 0, 0, 0)
            Dim yesterday As Date = Now.AddDays(-1)
            Dim yesterdayFrom As New Date(yesterday.Year, yesterday.Month, yesterday.Day, 0, 0, 0)
            Dim yesterdayTill As New Date(yesterday.Year, yesterday.Month, yesterday.Day, 23, 59, 59)
            ' The connection is created inside the Try with no Finally; Fill opens it and closes
            ' it again by itself, also when it throws.
            Dim cn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
            Dim dad As New SqlClient.SqlDataAdapter
            Dim cmd As New SqlClient.SqlCommand("cp_act_sum", cn)
            cmd.Parameters.Add("@ShippingWindow", SqlDbType.Int, 50).Value = ShippingWindow
            cmd.Parameters.Add("@todayFrom", SqlDbType.DateTime, 50).Value = todayFrom
            cmd.Parameters.Add("@yesterdayFrom", SqlDbType.DateTime, 50).Value = yesterdayFrom
            cmd.Parameters.Add("@yesterdayTill", SqlDbType.DateTime, 50).Value = yesterdayTill
            cmd.CommandType = CommandType.StoredProcedure
            dad.SelectCommand = cmd
            dad.Fill(ds)
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 19"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        End Try
        Return ds
    End Function
#End Region
#Region "Document log"
    ''' <summary>
    ''' Adds one doc_log row stamped with the server time, tagged with a numeric source code that
    ''' loadDocsSent later filters on.
    ''' </summary>
    Public Shared Sub documentLogInsert(docName As String, filepath As String, sourceID As String, UserID As Integer, MachineName As String, docType As String)
        ' Mapping from the source text to the stored code: stock_dc 2, shipping 3, quote_nc and
        ' quote both 4, pur 6, salesinvoice 7. Any other text, or Nothing, leaves the Integer at
        ' its default 0.
        Dim SourceIDInteger As Integer
        If sourceID = "stock_dc" Then
            SourceIDInteger = 2
        ElseIf sourceID = "shipping" Then
            SourceIDInteger = 3
        ElseIf sourceID = "quote_nc" Then
            SourceIDInteger = 4
        ElseIf sourceID = "quote" Then
            SourceIDInteger = 4
        ElseIf sourceID = "pur" Then
            SourceIDInteger = 6
        ElseIf sourceID = "salesinvoice" Then
            SourceIDInteger = 7
        End If
        Dim inst As String = "Insert doc_log(DateRaised,DocumentName,FilePath,SourceID,UserID,MachineName,DocType) " & _
                             " Values(getdate(),@docName,@filepath,@SourceID,@UserID,@MachineName,@docType)"
        Dim cn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        ' Opened before the Try, so a failure to connect skips WriteMsg and reaches the caller
        ' unwrapped.
        cn.Open()
        Dim cmd As New SqlClient.SqlCommand(inst, cn)
        cmd.Parameters.Add("@docName", SqlDbType.VarChar, 50).Value = docName
        cmd.Parameters.Add("@filepath", SqlDbType.VarChar, 255).Value = filepath
        cmd.Parameters.Add("@SourceID", SqlDbType.Int, 50).Value = SourceIDInteger
        ' UserID is bound as VarChar, so the integer is sent as its text form; this is the column
        ' loadDocsSent joins to us_users.UserID.
        cmd.Parameters.Add("@UserID", SqlDbType.VarChar, 50).Value = UserID
        cmd.Parameters.Add("@MachineName", SqlDbType.VarChar, 50).Value = MachineName
        cmd.Parameters.Add("@docType", SqlDbType.VarChar, 50).Value = docType
        cmd.CommandType = CommandType.Text
        Try
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 20"
            WriteMsg(msg, ex.Message)
            ' Unlike the other methods, this one also hands UserID to the ServerException.
            Throw New ServerException(msg, ex, UserID)
        Finally
            If Not (cn Is Nothing) Then
                cn.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Lists doc_log entries with one source code (the integers from documentLogInsert, such as 7
    ''' for salesinvoice) raised in the period, newest TransactionID first. Between includes both
    ''' ends, so a tillDate at midnight includes that instant but none of the rest of that day.
    ''' </summary>
    Public Shared Function loadDocsSent(fromDate As Date, tillDate As Date, filterID As Integer, sourceID As Integer, UserID As Integer, ByVal userS As String) As DataTable
        ' Rows whose DocType is 'print' show 'Printed' in place of a path; the left join keeps
        ' entries whose UserID matches no user, with UserName NULL.
        Dim docq As String = "Select dc.DateRaised as Date,dc.DocumentName,dc.MachineName as Computer,case (dc.DocType) when 'print' then 'Printed' else dc.FilePath end as FilePath,us.UserName " & _
                            " from doc_log dc " & _
                            " left join us_users us on dc.UserID=us.UserID " & _
                            " where dc.DateRaised Between @fromDate and @tillDate and SourceID=@SourceID " & _
                            " Order By dc.TransactionID DESC"
        Dim dtd As New DataTable
        Dim dcn As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim ddad As New SqlClient.SqlDataAdapter
        Dim dcmd As New SqlClient.SqlCommand(docq, dcn)
        dcmd.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
        dcmd.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate
        dcmd.Parameters.Add("@SourceID", SqlDbType.Int, 50).Value = sourceID
        dcmd.CommandType = CommandType.Text
        ddad.SelectCommand = dcmd
        Try
            ddad.Fill(dtd)
        Catch ex As Exception
            Dim msg As String = "cpDB , Database Error 21"
            WriteMsg(msg, ex.Message)
            Throw New ServerException(msg, ex)
        Finally
            If Not (dcn Is Nothing) Then
                dcn.Close()
            End If
        End Try
        Return dtd
    End Function
#End Region

End Class
