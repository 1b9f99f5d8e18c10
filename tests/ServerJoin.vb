Imports System.IO
Imports System.Runtime.Remoting

''' <summary>
''' The remoting join as the two programs make it, for any test class (IClassFixture(Of ServerJoin)):
''' SrvMgr is registered in this process once per test run from the server's own
''' pms_server_db.exe.config (copied beside the tests), as Window1 does, and proxies are made the way
''' the client makes them, on the client's default locationURI. No SQL Server runs here, so a call
''' that reaches a DB class comes back with that class's error.
''' </summary>
Public Class ServerJoin
    Public Const LocationURI As String = "http://127.0.0.1:40009/SrvMgr"

    Private Shared ReadOnly registered As New Lazy(Of Boolean)(
        Function()
            ' Some DB classes show their error in a message box on the remoting thread. Under Mono
            ' each thread that makes a control is given a WinForms SynchronizationContext and keeps
            ' it; its posts go to the thread that made the first control, which runs no loop, so
            ' later HTTP work on that pool thread waits until the 100 s timeout. So none is given.
            System.Windows.Forms.WindowsFormsSynchronizationContext.AutoInstall = False
            RemotingConfiguration.Configure(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "pms_server_db.exe.config"), False)
            Return True
        End Function)

    Public Sub New()
        Dim done As Boolean = registered.Value
    End Sub

    Public Function Proxy(Of T)() As T
        Return CType(Activator.GetObject(GetType(T), LocationURI), T)
    End Function
End Class
