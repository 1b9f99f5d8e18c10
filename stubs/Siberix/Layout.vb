' Stand-in for the Siberix PDF library (no registry serves it): the values the text and table layout
' is given (styles, borders, paddings, alignments). Only the members the client code calls are here.
Namespace Siberix.Drawing.Layout

    ''' <summary>The font and brush a run of text is drawn with.</summary>
    Public Class Style
        Public Property Font As System.Drawing.Font
        Public Property Brush As System.Drawing.Brush
    End Class

    ''' <summary>A line round a table or round each of its cells.</summary>
    Public Class Borders
        Friend ReadOnly Pen As XPen

        Public Sub New(ByVal width As Single, ByVal color As System.Drawing.Color)
            Me.New(width, color, System.Drawing.Drawing2D.DashStyle.Solid)
        End Sub

        Public Sub New(ByVal width As Single, ByVal color As System.Drawing.Color, ByVal dashStyle As System.Drawing.Drawing2D.DashStyle)
            Pen = XConvert.MakePen(width, color, dashStyle)
        End Sub
    End Class

    ''' <summary>Space kept inside a cell (CellPaddings) or under a text (Spacings).</summary>
    Public Class Paddings
        Friend Left, Top, Right As Single

        Public Sub New(ByVal all As Single)
            Left = all
            Top = all
            Right = all
            Bottom = all
        End Sub

        Public Property Bottom As Single
    End Class

    Public Enum TextAlignment
        Left
        Near
        Center
        Right
    End Enum

    ''' <summary>Middle and Center both centre a cell's text vertically; unset (0), it sits at the top.</summary>
    Public Enum VerticalAlignment
        Center = 1
        Middle = 2
    End Enum

End Namespace
