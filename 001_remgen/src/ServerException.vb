' Provides a serializable exception that, when given an inner exception, logs the failure through
' a stored procedure before the caller throws it. Settings and a new SqlConnection are set up per
' instance from appSettings. Logging is best effort: a database error goes to the trace output and
' never escapes the constructor. Message joins the caller's text with the inner message.
Imports System.Configuration
Imports System.Data.SqlClient
<Serializable()> Public Class ServerException
    Inherits System.ApplicationException

    Private m_TimeStamp As DateTime
    Private m_MachineName As String
    ''' <summary>
    ''' Field initializers run before each constructor body, so these values and the connection
    ''' exist when logging starts.
    ''' </summary>
    Private database As String = System.Configuration.ConfigurationManager.AppSettings("DatabaseName")
    Private displayErrormessage As String = System.Configuration.ConfigurationManager.AppSettings("DisplayErrormessageBox")
    Private connectionString As String = System.Configuration.ConfigurationManager.AppSettings("ConnectionString")
    Dim pmsConn As New SqlConnection(connectionString)


    Public Sub New()
        MyBase.New()
    End Sub


    Public Sub New(ByVal message As String)
        MyBase.New(message)


    End Sub

    ''' <summary>
    ''' Only this overload logs; ClientUserID falls back to 0 when omitted.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal innerException As Exception, Optional ByVal ClientUserID As Integer = 0)
        MyBase.New(message, innerException)
        m_TimeStamp = DateTime.Now
        m_MachineName = Environment.MachineName

        Try
            Dim cmd As New SqlCommand("error_message_log_insert ", pmsConn)

            cmd.Parameters.Add("@DatabaseName", SqlDbType.VarChar, 50).Value = database
            cmd.Parameters.Add("@Application", SqlDbType.VarChar, 100).Value = "ServerDBbase"
            cmd.Parameters.Add("@MachineName", SqlDbType.VarChar, 50).Value = Environment.MachineName
            cmd.Parameters.Add("@ErrorMessage", SqlDbType.VarChar, 500).Value = message
            cmd.Parameters.Add("@ClientUserID", SqlDbType.Int, 10).Value = ClientUserID
            If innerException Is Nothing Then
                cmd.Parameters.Add("@SystemErrorMessage", SqlDbType.VarChar, 500).Value = ""
            Else
                cmd.Parameters.Add("@SystemErrorMessage", SqlDbType.VarChar, 500).Value = innerException.Message
            End If

            cmd.CommandType = CommandType.StoredProcedure
            pmsConn.Open()
            cmd.ExecuteNonQuery()

        Catch ex As Exception
            ' Swallowing the error keeps construction from failing, and the trace still keeps the
            ' message and the full inner exception text.
            Trace.Write("Unable to save error details - " & message & " - " & If(innerException Is Nothing, "", innerException.ToString))

        Finally
            If pmsConn IsNot Nothing Then
                pmsConn.Close()
            End If

        End Try


    End Sub

    ''' <summary>
    ''' Only base state is written, so the timestamp and machine name are not carried through
    ''' serialization.
    ''' </summary>
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
    End Sub

    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Example: message "Save failed" with inner "Timeout" gives "Save failed  Timeout", with two
    ''' spaces between.
    ''' </summary>
    Public Overrides ReadOnly Property Message() As String
        Get
            Dim msg As String = MyBase.Message
            If InnerException IsNot Nothing Then
                msg += "  " + InnerException.Message
            End If
            Return msg
        End Get
    End Property

End Class
