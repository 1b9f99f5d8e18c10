' Stand-in for Manco.Chart.Layouts: the layout object model of a chart (titles, fills, borders,
' labels, legend, scale and grid). Each part keeps what the client sets on it; nothing is drawn.
Imports System.Windows.Media

Namespace Layouts

    Public Enum LegendPlacement
        Left
        TopRightInside
        Right
        Below
    End Enum

    Public Enum ShapeType
        Rectangle
        RoundedRectangle
        Round
        DiamondUp
    End Enum

    Public Class BaseLayoutComponent
    End Class

    Public Class StyledLayoutComponent
        Inherits BaseLayoutComponent
        Public ReadOnly Property Style As New TextStyle
    End Class

    Public Class ShapedLayoutComponent
        Inherits StyledLayoutComponent
        Public ReadOnly Property ShapeDefinition As New ShapeDefinition
    End Class

    Public Class ShapeDefinition
        Public Property ShapeType As ShapeType
        Public Property RadiusX As Double
        Public Property RadiusY As Double
    End Class

    Public Class TextStyle
        Public ReadOnly Property Brush As New SolidColorBrush(Colors.Black)
        Public Property FontSize As Double = 12
        Public ReadOnly Property Typeface As New Typeface
        Public ReadOnly Property Fill As New Fill
    End Class

    Public Class Typeface
        Public Property FontFamily As String
        Public Property FontWeight As FontWeight = FontWeights.Normal
    End Class

    Public Class Fill
        Inherits BaseLayoutComponent
        Public ReadOnly Property Brush As New SolidColorBrush(Colors.Transparent)
        Public ReadOnly Property Border As New Border
        Public Property ShowBorder As Boolean
    End Class

    Public Class Border
        Public ReadOnly Property Brush As New SolidColorBrush(Colors.Black)
        Public Property Width As Double = 1
    End Class

    Public Class TextBlock
        Inherits ShapedLayoutComponent
        Public Property Text As String
        Public Property TextAlignment As TextAlignment
    End Class

    Public Class Label
        Inherits ShapedLayoutComponent
        Public Property Format As String
        Public Property Rotation As Double
    End Class

    Public Class Legend
        Inherits ShapedLayoutComponent
        Public Property Placement As LegendPlacement
        Public Property Columns As Integer
        Public Property Rows As Integer
    End Class

    Public Class Tooltip
        Public Property Format As String
    End Class

    Public Class DimensionDecoration
        Inherits ShapedLayoutComponent
        Public ReadOnly Property Tooltip As New Tooltip
    End Class

    ' The categories, values and series of a chart: each has a title and labels.
    Public Class AxisDecoration
        Inherits DimensionDecoration
        Public ReadOnly Property Title As New TextBlock
        Public ReadOnly Property Label As New Label
    End Class

    ' The titles (or footers) of a control: CreateTitle adds one.
    Public Class Titles
        Inherits BaseLayoutComponent
        Private ReadOnly items As New List(Of TextBlock)
        Public Property Location As Integer

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As TextBlock
            Get
                Return items(index)
            End Get
        End Property

        Public Function CreateTitle() As TextBlock
            Dim title As New TextBlock
            items.Add(title)
            Return title
        End Function
    End Class

    Public Class ControlLayout
        Public Property RadiusX As Double
        Public Property RadiusY As Double
        Public ReadOnly Property Fill As New Fill
        Public ReadOnly Property Titles As New Titles
        Public ReadOnly Property Footers As New Titles
    End Class

    ' The bars (or points) of a chart.
    Public Class Element
        Inherits ShapedLayoutComponent
        Public ReadOnly Property Border As New Border
        Public ReadOnly Property ElementLabel As New Label
        Public Property ShowShadow As Boolean
        Public Property ShowValues As Boolean
        Public Property UseBevelEffect As Boolean
        Public Property UseSeriesColor As Boolean
    End Class

    Public Class Scale
        Public Property Min As Double
    End Class

    Public Class Grid
        Public Property ValueMajor As Boolean
        Public Property ValueMajorColor As Color
    End Class

    Public Class ScaleAndGrid
        Public ReadOnly Property Scale As New Scale
        Public ReadOnly Property Grid As New Grid
    End Class

    Public Class ChartLayout
        Public ReadOnly Property Categories As New AxisDecoration
        Public ReadOnly Property Values As New AxisDecoration
        Public ReadOnly Property SeriesList As New AxisDecoration
        Public ReadOnly Property Element As New Element
        Public ReadOnly Property Legend As New Legend
        Public ReadOnly Property ScaleAndGrid As New ScaleAndGrid
    End Class

End Namespace
