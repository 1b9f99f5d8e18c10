' Records goods received. A single call posts every row of a DataTable to the rec_ins procedure
' inside one transaction, combining each row's columns with values fixed for the whole receipt.
Imports System.Data.SqlClient
Imports rem_gen
Imports System.Data


Public Class recDB

    ''' <summary>
    ''' dt must carry the columns PurchaseOrder, ItemNumber, QtyReceived, StoreID, Location and
    ''' LotReference, because the mapped parameters read them by source column name.
    ''' </summary>
    Public Shared Sub insert(ByVal dt As DataTable, ByVal AccountID As Integer, ByVal AdviceNoteNo As String, ByVal TransactionTypeID As Integer, ByVal dropShipRef As String, ByVal UserID As Integer, ByVal userS As String)

        Dim cnnection As New SqlClient.SqlConnection(My.Settings.currentDBStr)
        cnnection.Open()
        Dim sqlTran As SqlTransaction = cnnection.BeginTransaction()
        Try

            dt.AcceptChanges()
            For i As Integer = 0 To dt.Rows.Count - 1
                ' After AcceptChanges, writing each row's first value back onto itself marks the
                ' row Modified. That makes Update below send every row through UpdateCommand, one
                ' rec_ins call per row.
                dt.Rows(i)(0) = dt.Rows(i)(0)
            Next

            Dim sqlDA As New SqlClient.SqlDataAdapter

            Dim sqlComm As New SqlClient.SqlCommand("rec_ins", cnnection, sqlTran)
            sqlComm.Parameters.Add("@JobNo", SqlDbType.VarChar, 50, "PurchaseOrder")
            sqlComm.Parameters.Add("@ItemNumber", SqlDbType.VarChar, 50, "ItemNumber")
            sqlComm.Parameters.Add("@AdviceNoteNo", SqlDbType.VarChar, 50).Value = AdviceNoteNo
            sqlComm.Parameters.Add("@QtyReceived", SqlDbType.Int, 50, "QtyReceived")
            sqlComm.Parameters.Add("@AccountID", SqlDbType.Int, 50).Value = AccountID
            sqlComm.Parameters.Add("@StoreID", SqlDbType.Int, 50, "StoreID")
            sqlComm.Parameters.Add("@StoreLocation", SqlDbType.VarChar, 50, "Location")
            sqlComm.Parameters.Add("@UserID", SqlDbType.Int, 50).Value = UserID
            sqlComm.Parameters.Add("@TransactionTypeID", SqlDbType.Int, 10).Value = TransactionTypeID
            sqlComm.Parameters.Add("@LotReference", SqlDbType.VarChar, 50, "LotReference")
            sqlComm.Parameters.Add("@dropShipRef", SqlDbType.VarChar, 50).Value = dropShipRef
            sqlComm.CommandType = CommandType.StoredProcedure
            sqlDA.UpdateCommand = sqlComm
            ' If rec_ins reports zero affected records for a row, Update raises a concurrency
            ' exception, and the Catch then rolls back the whole receipt.
            sqlDA.Update(dt)
            ' This is reached only when Update succeeds.
            sqlTran.Commit()
        Catch ex As Exception
            sqlTran.Rollback()
            Dim mess As String = "recDB , Database Error  1"
            Call ErrorMsgWrite.WriteMsg(mess, ex.Message, False)
            ' throw server exception
            Throw New ServerException(mess, ex, 0)

        Finally
            If cnnection IsNot Nothing Then
                cnnection.Close()
            End If
        End Try
    End Sub
End Class
