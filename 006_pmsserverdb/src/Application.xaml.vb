' Handles application-wide WPF failures by logging them through ErrorMsgWrite and marking them
' handled, and exposes assembly information.
Imports System
Imports System.Windows

Partial Public Class Application
    Inherits System.Windows.Application

    ' Application level events, such as Startup, Exit, and DispatcherUnhandledException
    ' can be handled in this file.
    Private Sub Application_NavigationFailed(ByVal sender As Object, ByVal e As System.Windows.Navigation.NavigationFailedEventArgs)
        ' Only the exception's type name is logged, not its message.
        ErrorMsgWrite.WriteMsg("Navigation Failed", e.Exception.GetType.ToString, True)
        e.Handled = True
    End Sub

    Private Sub Application_DispatcherUnhandledException(ByVal sender As Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs)
        ' Marking the exception handled keeps the dispatcher running instead of letting the
        ' process terminate.
        ErrorMsgWrite.WriteMsg("Unhandled Error", e.Exception.GetType.ToString, True)
        e.Handled = True
    End Sub

    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <System.Diagnostics.DebuggerHidden()> _
        Get
            ' A new AssemblyInfo is built on every read.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class 'Application
