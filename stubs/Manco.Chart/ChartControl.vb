' Stand-in for the Manco.Chart WPF chart control: a renderer that can't be had here. ChartControl is
' the element the pages' XAML places; it keeps the layout the code sets and the data each chart is
' given, and draws nothing. Only the members the client calls are here.
Public Class ChartControl
    Inherits FrameworkElement

    Public ReadOnly Property Charts As New ChartCollection
    Public Property UnlockKey As String

    ' Nothing is drawn, so there is no layout to hold back or to redo.
    Public Sub SuspendChartLayout()
    End Sub

    Public Sub ResumeChartLayout(ByVal performLayout As Boolean)
    End Sub

    Public Sub Draw()
    End Sub
End Class

' The charts of one control (the client uses the first) and the layout of the control around them.
Public Class ChartCollection
    Inherits List(Of ChartArea)

    Public ReadOnly Property ControlLayout As New Layouts.ControlLayout

    Public Sub New()
        Add(New ChartArea)
    End Sub
End Class

' One chart: its layout and the data it was last loaded with.
Public Class ChartArea
    Public ReadOnly Property Layout As New Layouts.ChartLayout
    Public ReadOnly Property DataSource As Data.IChartDataSource

    ' The two flags (the client passes False, True) only steer how the chart is redrawn.
    Public Sub LoadData(ByVal source As Data.IChartDataSource, ByVal firstFlag As Boolean, ByVal secondFlag As Boolean)
        _DataSource = source
    End Sub
End Class

' The library's editing, printing and picture-saving windows work on the drawn chart; with nothing
' drawn they have nothing to show, print or save.
Public NotInheritable Class ChartUtilities
    Public Shared Sub EditLayoutComponent(ByVal component As Object, ByVal location As WindowStartupLocation, ByVal owner As Window)
    End Sub

    Public Shared Sub Print(ByVal control As ChartControl)
    End Sub

    Public Shared Sub SaveImageToFile(ByVal control As ChartControl)
    End Sub
End Class
