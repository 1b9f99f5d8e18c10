Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Remoting.Messaging

''' <summary>
''' A second door, on a free port, to the SrvMgr that ServerJoin registers, for the jobs that need
''' rows back from a read that no SQL Server answers here. A call through it that the test has an
''' answer for (Answers, keyed by the interface's full name and the method, as the client's proxy
''' sends them) gets that answer; every other call goes on to SrvMgr and its DB classes. Open points
''' the client's own connection settings at the door until the returned scope is disposed (the
''' client's forms and helpers read them when made). The door speaks tcp, the client's other
''' protocol: Mono's SOAP formatter on http cannot read the Date fields of glExtTransactionsdata.
''' </summary>
Public Class ServerDoor
    Implements IServerChannelSinkProvider, IServerChannelSink

    Public Shared ReadOnly Answers As New Dictionary(Of String, Object)
    ''' <summary>The arguments of the last answered call, by the same key.</summary>
    Public Shared ReadOnly Sent As New Dictionary(Of String, Object())
    Private Shared ReadOnly port As New Lazy(Of Integer)(AddressOf register)
    Private nextProvider As IServerChannelSinkProvider
    Private nextSink As IServerChannelSink

    Private Shared Function register() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim free As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim props As New Hashtable From {{"name", "door"}, {"port", free}}
        Dim formatter As New BinaryServerFormatterSinkProvider With {.TypeFilterLevel = Runtime.Serialization.Formatters.TypeFilterLevel.Full, .Next = New ServerDoor}
        ChannelServices.RegisterChannel(New TcpChannel(props, Nothing, formatter), False)
        Return free
    End Function

    Private Shared ReadOnly Property clientSettings As System.Configuration.ApplicationSettingsBase
        Get
            Dim settings As Type = GetType(pms_inv.Bse).Assembly.GetType("pms_inv.Settings")
            Return CType(settings.GetProperty("Default", BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing, Nothing), System.Configuration.ApplicationSettingsBase)
        End Get
    End Property

    Public Shared Function Open() As IDisposable
        Return New Scope()
    End Function

    Private Class Scope
        Implements IDisposable
        Private ReadOnly protocol As Object = clientSettings("ConnectProtocol")
        Private ReadOnly before As Object = clientSettings("ConnectPort")

        Public Sub New()
            clientSettings("ConnectProtocol") = "tcp"
            clientSettings("ConnectPort") = port.Value
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            clientSettings("ConnectProtocol") = protocol
            clientSettings("ConnectPort") = before
            Answers.Clear()
            Sent.Clear()
        End Sub
    End Class

    Public Function ProcessMessage(ByVal sinkStack As IServerChannelSinkStack, ByVal requestMsg As IMessage, ByVal requestHeaders As ITransportHeaders, ByVal requestStream As Stream, ByRef responseMsg As IMessage, ByRef responseHeaders As ITransportHeaders, ByRef responseStream As Stream) As ServerProcessing Implements IServerChannelSink.ProcessMessage
        Dim mcall As IMethodCallMessage = CType(requestMsg, IMethodCallMessage)
        Dim answer As Object = Nothing
        Dim key As String = mcall.TypeName.Split(","c)(0) & "." & mcall.MethodName
        If Answers.TryGetValue(key, answer) Then
            Sent(key) = mcall.Args
            responseMsg = New ReturnMessage(answer, Nothing, 0, Nothing, mcall)
            Return ServerProcessing.Complete
        End If
        Return nextSink.ProcessMessage(sinkStack, requestMsg, requestHeaders, requestStream, responseMsg, responseHeaders, responseStream)
    End Function

    Public Sub AsyncProcessResponse(ByVal sinkStack As IServerResponseChannelSinkStack, ByVal state As Object, ByVal msg As IMessage, ByVal headers As ITransportHeaders, ByVal stream As Stream) Implements IServerChannelSink.AsyncProcessResponse
        Throw New NotSupportedException()
    End Sub

    Public Function GetResponseStream(ByVal sinkStack As IServerResponseChannelSinkStack, ByVal state As Object, ByVal msg As IMessage, ByVal headers As ITransportHeaders) As Stream Implements IServerChannelSink.GetResponseStream
        Return Nothing
    End Function

    Public ReadOnly Property NextChannelSink As IServerChannelSink Implements IServerChannelSink.NextChannelSink
        Get
            Return nextSink
        End Get
    End Property

    Public ReadOnly Property Properties As IDictionary Implements IChannelSinkBase.Properties
        Get
            Return New Hashtable()
        End Get
    End Property

    Public Sub GetChannelData(ByVal channelData As IChannelDataStore) Implements IServerChannelSinkProvider.GetChannelData
    End Sub

    Public Function CreateSink(ByVal channel As IChannelReceiver) As IServerChannelSink Implements IServerChannelSinkProvider.CreateSink
        nextSink = nextProvider.CreateSink(channel)
        Return Me
    End Function

    Public Property [Next] As IServerChannelSinkProvider Implements IServerChannelSinkProvider.Next
        Get
            Return nextProvider
        End Get
        Set(ByVal value As IServerChannelSinkProvider)
            nextProvider = value
        End Set
    End Property
End Class
