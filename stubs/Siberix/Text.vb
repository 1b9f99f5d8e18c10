' Stand-in for the Siberix PDF library (no registry serves it): a block of text, on a page or in a table
' cell. Its runs are laid out in lines at Width (line breaks at vbCr/vbLf, words wrapped), aligned, and
' drawn through PDFsharp. Only the members the client code calls are here.
Imports Siberix.Drawing.Layout

Namespace Siberix.Drawing.Layout.Text

    Public Class Text
        Private ReadOnly m_runs As New List(Of Run)
        Private ReadOnly m_spacings As New Paddings(0)
        Private m_lines As New List(Of Line)
        Private m_height As Single

        ''' <summary>The style of the content added from now on without one of its own.</summary>
        Public Property Style As Style
        Public Property Alignment As TextAlignment
        ''' <summary>Extra space between lines.</summary>
        Public Property Interval As Single
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single

        ''' <summary>Spacings.Bottom is the space kept under the text.</summary>
        Public ReadOnly Property Spacings As Paddings
            Get
                Return m_spacings
            End Get
        End Property

        Public Sub AddContent(ByVal content As String)
            m_runs.Add(New Run With {.S = content, .Style = Style})
        End Sub

        Public Sub AddContent(ByVal content As String, ByVal runStyle As Style)
            m_runs.Add(New Run With {.S = content, .Style = runStyle})
        End Sub

        Public Sub Measure(ByVal g As Canvas)
            Layout(g.Xg)
        End Sub

        Public Sub Draw(ByVal g As Canvas)
            Layout(g.Xg)
            Dim y As Double = Top
            For Each ln In m_lines
                Dim off As Double = 0
                If Alignment = TextAlignment.Right Then off = Width - ln.Width
                If Alignment = TextAlignment.Center Then off = (Width - ln.Width) / 2
                For Each p In ln.Pieces
                    g.Xg.DrawString(p.S, p.Font, p.Brush, Left + off + p.X, y + ln.Ascent, XStringFormats.BaseLineLeft)
                Next
                y += ln.Height + Interval
            Next
        End Sub

        ''' <summary>The height of the laid-out lines and the bottom spacing.</summary>
        Friend ReadOnly Property Height As Single
            Get
                Return m_height
            End Get
        End Property

        Friend Sub Layout(ByVal g As XGraphics)
            m_lines = New List(Of Line)
            Dim ln As New Line()
            Dim font As XFont = Nothing
            For Each r In m_runs
                ' Content added before any Style was set takes the Style set since.
                Dim st As Style = If(r.Style, Style)
                font = XConvert.ToXFont(st?.Font)
                Dim brush = XConvert.ToXBrush(st?.Brush)
                Dim parts = If(r.S, "").Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(CChar(vbCr))
                For k = 0 To parts.Length - 1
                    If k > 0 Then
                        ln.Close(font)
                        m_lines.Add(ln)
                        ln = New Line()
                    End If
                    For Each m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(parts(k), "\s*\S+\s*|\s+")
                        Dim word = m.Value
                        Dim inkWidth = g.MeasureString(word.TrimEnd(), font).Width
                        If Width > 0 AndAlso ln.Pieces.Count > 0 AndAlso ln.Advance + inkWidth > Width Then
                            ln.Close(font)
                            m_lines.Add(ln)
                            ln = New Line()
                            word = word.TrimStart()
                            inkWidth = g.MeasureString(word.TrimEnd(), font).Width
                        End If
                        ln.Add(word, font, brush, inkWidth, g.MeasureString(word, font).Width)
                    Next
                Next
            Next
            If ln.Pieces.Count > 0 Then
                ln.Close(font)
                m_lines.Add(ln)
            End If
            m_height = m_spacings.Bottom
            For Each l In m_lines
                m_height += l.Height
            Next
            If m_lines.Count > 1 Then m_height += Interval * (m_lines.Count - 1)
        End Sub

        Private Class Run
            Friend S As String
            Friend Style As Style
        End Class

        Private Class Piece
            Friend S As String
            Friend Font As XFont
            Friend Brush As XBrush
            Friend X As Double
        End Class

        ''' <summary>One line: its pieces, the width of its ink, the pen position after it, height and ascent.</summary>
        Private Class Line
            Friend ReadOnly Pieces As New List(Of Piece)
            Friend Width, Advance, Height, Ascent As Double

            Friend Sub Add(ByVal s As String, ByVal font As XFont, ByVal brush As XBrush, ByVal inkWidth As Double, ByVal fullWidth As Double)
                Dim last = If(Pieces.Count > 0, Pieces(Pieces.Count - 1), Nothing)
                If last IsNot Nothing AndAlso last.Font Is font AndAlso last.Brush Is brush Then
                    last.S &= s
                Else
                    Pieces.Add(New Piece With {.S = s, .Font = font, .Brush = brush, .X = Advance})
                End If
                If s.Trim() <> "" Then Width = Advance + inkWidth
                Advance += fullWidth
                Measure(font)
            End Sub

            ''' <summary>Ends the line; an empty line takes the height of the font in force.</summary>
            Friend Sub Close(ByVal font As XFont)
                If Pieces.Count = 0 AndAlso font IsNot Nothing Then Measure(font)
                If Height = 0 Then Measure(XConvert.ToXFont(Nothing))
            End Sub

            Private Sub Measure(ByVal font As XFont)
                Height = Math.Max(Height, font.GetHeight())
                Ascent = Math.Max(Ascent, font.Size * font.CellAscent / font.Metrics.UnitsPerEm)
            End Sub
        End Class
    End Class

End Namespace
