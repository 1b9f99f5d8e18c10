' Inserts, deletes and updates currency rows using the connection string from application
' settings. Each method builds its own connection and command and closes the connection in
' Finally. Any database failure is first written to the log without a message box. It is then
' thrown to the caller as rem_gen.ServerException, carrying a fixed label that tells the three
' methods apart.
Imports System.Data.SqlClient

Public Class curDB

    ''' <summary>
    ''' Runs the cur_insert stored procedure and returns the first column of its first row as an
    ''' Integer. If the procedure returns no row, CInt of Nothing gives 0. A NULL value makes CInt
    ''' throw, and that error goes through the same log-and-wrap path as a database error.
    ''' </summary>
    Public Shared Function Insert(ByVal Currency As String, ByVal CurrencySymbol As String, ByVal BaseCurrency As String, ByVal ConversionRate As String, ByVal UserID As Integer, ByVal userS As String) As Integer
        Dim retResult As Integer
        Const pname As String = "curDB , Database Error 1"

        Dim myConnection As New SqlConnection(My.Settings.currentDBStr)
        Dim myCommand As New SqlCommand("cur_insert", myConnection)

        ' All four values, the conversion rate included, are sent as VarChar of up to 50
        ' characters, so the procedure receives the rate as text.
        myCommand.Parameters.Add("@Currency", SqlDbType.VarChar, 50).Value = Currency
        myCommand.Parameters.Add("@CurrencySymbol", SqlDbType.VarChar, 50).Value = CurrencySymbol
        myCommand.Parameters.Add("@BaseCurrency", SqlDbType.VarChar, 50).Value = BaseCurrency
        myCommand.Parameters.Add("@ConversionRate", SqlDbType.VarChar, 50).Value = ConversionRate
        myCommand.CommandType = CommandType.StoredProcedure

        Try
            myConnection.Open()
            retResult = CInt(myCommand.ExecuteScalar)
            myConnection.Close()
        Catch ex As Exception
            Dim pm As String, sm As String
            pm = pname
            sm = ex.Message
            ' Passing False keeps the server from opening a message box. The caller learns of the
            ' failure only through the exception thrown next.
            Call ErrorMsgWrite.WriteMsg(pm, sm, False)
            Throw New rem_gen.ServerException(pname, ex, 0)
        Finally
            If Not myConnection Is Nothing Then
                myConnection.Close()
            End If
        End Try
        Return retResult
    End Function

    ''' <summary>
    ''' Deletes the cp_cur row with the given CurrencyID through a parameterized text command rather
    ''' than a stored procedure. An ID that matches no row deletes nothing and raises no error.
    ''' </summary>
    Public Shared Sub Delete(ByVal currencyID As Integer, ByVal UserID As Integer, ByVal userS As String)
        Const pname As String = "curDB , Database Error 2"

        Dim myDelConnection As New SqlConnection(My.Settings.currentDBStr)
        Dim myDelCmd As New SqlCommand("Delete cp_cur where CurrencyID=@CurrencyID", myDelConnection)

        myDelCmd.Parameters.Add("@CurrencyID", SqlDbType.Int, 50).Value = currencyID
        myDelCmd.CommandType = CommandType.Text
        Try
            myDelConnection.Open()
            myDelCmd.ExecuteNonQuery()
        Catch ex As Exception
            Dim pm As String, sm As String
            pm = pname
            sm = ex.Message
            Call ErrorMsgWrite.WriteMsg(pm, sm, False)
            Throw New rem_gen.ServerException(pname, ex, 0)
        Finally
            If Not myDelConnection Is Nothing Then
                myDelConnection.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Sends the new values to cur_update. The parameters are added in a different order from the
    ''' arguments, but SqlClient binds stored procedure parameters by name, so only the names have
    ''' to match the procedure.
    ''' </summary>
    Public Shared Sub Update(ByVal CurrencyID As Integer, ByVal CurrencySymbol As String, ByVal Currency As String, ByVal ConversionRate As String, ByVal BaseCurrency As String, ByVal UserID As Integer, ByVal userS As String)
        Const pname As String = "curDB , Database Error 3"

        Dim myConnection As New SqlConnection(My.Settings.currentDBStr)
        Dim myCommand As New SqlCommand("cur_update", myConnection)

        myCommand.Parameters.Add("@CurrencyID", SqlDbType.Int, 50).Value = CurrencyID
        myCommand.Parameters.Add("@CurrencySymbol", SqlDbType.VarChar, 50).Value = CurrencySymbol
        myCommand.Parameters.Add("@Currency", SqlDbType.VarChar, 50).Value = Currency
        myCommand.Parameters.Add("@ConversionRate", SqlDbType.VarChar, 50).Value = ConversionRate
        myCommand.Parameters.Add("@BaseCurrency", SqlDbType.VarChar, 50).Value = BaseCurrency
        myCommand.CommandType = CommandType.StoredProcedure

        Try
            myConnection.Open()
            myCommand.ExecuteNonQuery()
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

    End Sub

End Class
