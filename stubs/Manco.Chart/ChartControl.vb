' Stand-in for the Manco.Chart WPF chart control: a renderer that can't be had here. It keeps what
' the code sets and draws nothing.
Public Class ChartControl
    Inherits FrameworkElement
End Class
