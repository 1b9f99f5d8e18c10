' Reads journal entries and journal items over a date range, and writes a batch of journal items.
' Each method opens its own connection from My.Settings.currentDBStr and closes it in Finally. The
' reads fill a new DataTable through a SqlDataAdapter. The write forces every row into the
' Modified state and pushes each one through rj_jr_items_insert inside one transaction. Errors
' inside each Try are logged via ErrorMsgWrite.WriteMsg and rethrown as a ServerException.
Imports System.Data.SqlClient
Imports rem_gen
Imports System.Data

Public Class rjDB

    ''' <summary>
    ''' Returns the rows that rj_jr_load gives between from and till, with DebitCredit passed
    ''' through as an integer selector.
    ''' </summary>
    Public Shared Function rjLoad(ByVal from As Date, ByVal till As Date, ByVal DebitCredit As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable

        Dim dt As New DataTable

        Dim cnnection As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        Dim sqlDA As New SqlClient.SqlDataAdapter
        Dim sqlComm As New SqlClient.SqlCommand("rj_jr_load", cnnection)

        sqlComm.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = from
        sqlComm.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = till
        sqlComm.Parameters.Add("@DebitCredit", SqlDbType.Int, 10).Value = DebitCredit
        sqlComm.CommandType = CommandType.StoredProcedure
        sqlDA.SelectCommand = sqlComm

        Try
            sqlDA.Fill(dt)
            Return dt
        Catch ex As Exception
            Dim mess As String = "rjDB , Database Error  1"
            Call ErrorMsgWrite.WriteMsg(mess, ex.Message, False)
            ' throw server exception
            Throw New ServerException(mess, ex, 0)
        Finally
            If cnnection IsNot Nothing Then
                cnnection.Close()
            End If
        End Try

    End Function

	''' <summary>
	''' Writes each row of dt as an item under one Reference. Each row supplies ItemNumber, Qty,
	''' Notes, Warehouse and Location. Reference, AccountID, SupplierCustomer, UserID and
	''' TransactionTypeID are the same for every row.
	''' </summary>
	Public Shared Sub ItemsInsert(ByVal dt As DataTable, ByVal Reference As String, ByVal AccountID As Integer, ByVal SupplierCustomer As Integer, ByVal TransactionTypeID As Integer, ByVal UserID As Integer, ByVal userS As String)

		dt.AcceptChanges()
		For i As Integer = 0 To dt.Rows.Count - 1
			' Reassigning the first column after AcceptChanges marks each row Modified, which is
			' what makes Update call rj_jr_items_insert for it. Without this step, the unchanged
			' rows would be skipped.
			dt.Rows(i)(0) = dt.Rows(i)(0)
		Next

		Dim cnnection As New SqlClient.SqlConnection(My.Settings.currentDBStr)
		' The connection is opened and the transaction begun outside the Try, so an error at this
		' point reaches the caller unlogged and unwrapped.
		cnnection.Open()
		Dim sqlTran As SqlTransaction = cnnection.BeginTransaction()
		Dim sqlDA As New SqlClient.SqlDataAdapter
		Dim sqlComm As New SqlClient.SqlCommand("rj_jr_items_insert", cnnection, sqlTran)

		sqlComm.Parameters.Add("@Reference", SqlDbType.VarChar, 50).Value = Reference
		sqlComm.Parameters.Add("@AccountID", SqlDbType.Int, 10).Value = AccountID
		sqlComm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50, "ItemNumber")
		sqlComm.Parameters.Add("@Qty", SqlDbType.Int, 10, "Qty")
		sqlComm.Parameters.Add("@Notes", SqlDbType.VarChar, 250, "Notes")
		sqlComm.Parameters.Add("@SupplierCustomer", SqlDbType.Int, 10).Value = SupplierCustomer
		sqlComm.Parameters.Add("@StoreName", SqlDbType.VarChar, 50, "Warehouse")
		sqlComm.Parameters.Add("@StoreLocation", SqlDbType.VarChar, 50, "Location")
		sqlComm.Parameters.Add("@UserID", SqlDbType.Int, 50).Value = UserID
		sqlComm.Parameters.Add("@TransactionTypeID", SqlDbType.Int, 50).Value = TransactionTypeID
		sqlComm.CommandType = CommandType.StoredProcedure
		sqlDA.UpdateCommand = sqlComm

		Try
			' Update runs the whole batch on the transaction bound to sqlComm, so a failing row
			' rolls back the rows already inserted.
			sqlDA.Update(dt)
			sqlTran.Commit()
			' Return leaves through Finally, which still closes the connection.
			Return
		Catch ex As Exception
			sqlTran.Rollback()
			Dim mess As String = "rjDB , Database Error  1"
			Call ErrorMsgWrite.WriteMsg(mess, ex.Message, False)
			' throw server exception
			Throw New ServerException(mess, ex, UserID)
		Finally
			If cnnection IsNot Nothing Then
				cnnection.Close()
			End If
		End Try
	End Sub

	''' <summary>
	''' Returns the items that rj_jr_items_load finds for an account between fromDate and tillDate,
	''' with SupplierCustomer passed as a selector.
	''' </summary>
	Public Shared Function ItemsLoad(ByVal AccountID As Integer, ByVal fromDate As Date, ByVal tillDate As Date, ByVal SupplierCustomer As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable

		Dim cnnection As New SqlClient.SqlConnection(My.Settings.currentDBStr)
		Dim dt As New DataTable
		Dim sqlDA As New SqlClient.SqlDataAdapter
		Dim sqlComm As New SqlClient.SqlCommand("rj_jr_items_load", cnnection)
		sqlComm.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
		sqlComm.Parameters.Add("@fromDate", SqlDbType.DateTime, 50).Value = fromDate
		sqlComm.Parameters.Add("@tillDate", SqlDbType.DateTime, 50).Value = tillDate
		sqlComm.Parameters.Add("@SupplierCustomer", SqlDbType.Int, 10).Value = SupplierCustomer

		sqlComm.CommandType = CommandType.StoredProcedure
		sqlDA.SelectCommand = sqlComm

		Try
			sqlDA.Fill(dt)
			Return dt
		Catch ex As Exception
			Dim mess As String = "ReturnsJournalDB , Database Error  - unable to load return journal items "
			Call ErrorMsgWrite.WriteMsg(mess, ex.Message, False)
			' throw server exception
			Throw New ServerException(mess, ex, 0)
		Finally
			If cnnection IsNot Nothing Then
				cnnection.Close()
			End If
		End Try

	End Function

End Class
