''' <summary>
''' Holds application-wide state for the selected bank account, and handles unhandled dispatcher
''' exceptions and failed navigations by logging the exception type through ErrorMsgWrite and
''' marking them handled.
''' </summary>
Class Application

    ' Application-level events, such as Startup, Exit, and DispatcherUnhandledException
    ' can be handled in this file.


    Public selectedBankAccountID As Integer
    Public selectedBankAccountIDName As String

    Private Sub Application_DispatcherUnhandledException(ByVal sender As Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs)
        ErrorMsgWrite.WriteMsg("Unhandled Error", e.Exception.GetType.ToString, True)
        ' Setting Handled keeps the application running instead of terminating on the unhandled
        ' exception.
        e.Handled = True
    End Sub

    Private Sub Application_NavigationFailed(ByVal sender As Object, ByVal e As System.Windows.Navigation.NavigationFailedEventArgs)
        ErrorMsgWrite.WriteMsg("Navigation Failed", e.Exception.GetType.ToString, True)
        e.Handled = True
    End Sub

    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            ' Builds a new AssemblyInfo on each access.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property


End Class
