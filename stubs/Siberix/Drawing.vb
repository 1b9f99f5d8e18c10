' Stand-in for the Siberix PDF library (no registry serves it): the drawing surface of a page. It hands
' every string, rounded box and image straight on to the page's PDFsharp XGraphics, with the
' System.Drawing font, brush and pen the client sets. Only the members the client code calls are here.
Imports PdfSharp.Fonts

Namespace Siberix.Drawing

    ''' <summary>How DrawRoundRect paints: Fill fills only, Frame strokes only, every other mode does both.</summary>
    Public Enum PaintMode
        Fill
        Frame
        FillAndStroke
        Both
        FillStroke
        StrokeAndFill
        FillWithBorder
        CLEARDRAW
    End Enum

    Public Class Arena
        Private ReadOnly m_canvas As Canvas

        Friend Sub New(ByVal g As XGraphics)
            m_canvas = New Canvas(g)
        End Sub

        Public ReadOnly Property Graphics As Canvas
            Get
                Return m_canvas
            End Get
        End Property
    End Class

    Public Class Canvas
        Friend ReadOnly Xg As XGraphics

        Friend Sub New(ByVal g As XGraphics)
            Xg = g
        End Sub

        Public Property Font As System.Drawing.Font
        Public Property Brush As System.Drawing.Brush
        Public Property Pen As System.Drawing.Pen

        ' Until the client sets them, the font is Arial 10 and brush and pen are black.
        ''' <summary>Draws s with the current Font and Brush, its top left corner at (x, y).</summary>
        Public Sub DrawString(ByVal x As Single, ByVal y As Single, ByVal s As String)
            Xg.DrawString(If(s, ""), XConvert.ToXFont(Font), XConvert.ToXBrush(Brush), x, y, XStringFormats.TopLeft)
        End Sub

        Public Sub DrawRoundRect(ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single, ByVal rx As Single, ByVal ry As Single)
            DrawRoundRect(x, y, width, height, rx, ry, PaintMode.FillAndStroke)
        End Sub

        Public Sub DrawRoundRect(ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single, ByVal rx As Single, ByVal ry As Single, ByVal mode As PaintMode)
            Dim pn As XPen = If(mode = PaintMode.Fill, Nothing, XConvert.ToXPen(Pen))
            Dim br As XBrush = If(mode = PaintMode.Frame, Nothing, XConvert.ToXBrush(Brush))
            Xg.DrawRoundedRectangle(pn, br, x, y, width, height, 2 * rx, 2 * ry)
        End Sub

        ''' <summary>Draws the image at (x, y) in the given size, in points.</summary>
        Public Sub DrawImage(ByVal image As System.Drawing.Image, ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single)
            Dim ms As New MemoryStream()
            image.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            ms.Position = 0
            Xg.DrawImage(XImage.FromStream(ms), x, y, width, height)
        End Sub

        ''' <summary>Draws the image at (x, y); width and height are pixels at dpi dots per inch.</summary>
        Public Sub DrawImage(ByVal image As System.Drawing.Image, ByVal dpi As Single, ByVal x As Single, ByVal y As Single, ByVal width As Single, ByVal height As Single)
            DrawImage(image, x, y, width * 72 / dpi, height * 72 / dpi)
        End Sub

        ''' <summary>Nothing is held back: every call above has already drawn onto the page.</summary>
        Public Sub Flush()
        End Sub

        Friend Sub Close()
            Xg.Dispose()
        End Sub
    End Class

    ''' <summary>Turns the System.Drawing values the client sets into PDFsharp ones.</summary>
    Friend Module XConvert
        Private m_fontFiles As FontFiles

        Friend Function ToXColor(ByVal c As System.Drawing.Color) As XColor
            Return XColor.FromArgb(c.A, c.R, c.G, c.B)
        End Function

        Friend Function ToXBrush(ByVal b As System.Drawing.Brush) As XBrush
            Dim solid = TryCast(b, System.Drawing.SolidBrush)
            Return New XSolidBrush(If(solid Is Nothing, XColors.Black, ToXColor(solid.Color)))
        End Function

        Friend Function ToXPen(ByVal p As System.Drawing.Pen) As XPen
            If p Is Nothing Then Return New XPen(XColors.Black)
            Return MakePen(p.Width, p.Color, p.DashStyle)
        End Function

        Friend Function MakePen(ByVal width As Single, ByVal c As System.Drawing.Color, ByVal dash As System.Drawing.Drawing2D.DashStyle) As XPen
            Dim xp As New XPen(ToXColor(c), width)
            If dash <> System.Drawing.Drawing2D.DashStyle.Custom Then xp.DashStyle = CType(CInt(dash), XDashStyle)
            Return xp
        End Function

        Friend Function ToXFont(ByVal f As System.Drawing.Font) As XFont
            If m_fontFiles Is Nothing Then
                m_fontFiles = New FontFiles()
                If GlobalFontSettings.FallbackFontResolver Is Nothing Then GlobalFontSettings.FallbackFontResolver = m_fontFiles
            End If
            If f Is Nothing Then f = New System.Drawing.Font("Arial", 10)
            Dim style As XFontStyleEx = XFontStyleEx.Regular
            If f.Bold Then style = style Or XFontStyleEx.Bold
            If f.Italic Then style = style Or XFontStyleEx.Italic
            If f.Underline Then style = style Or XFontStyleEx.Underline
            If f.Strikeout Then style = style Or XFontStyleEx.Strikeout
            Return New XFont(f.OriginalFontName, f.SizeInPoints, style)
        End Function
    End Module

    ''' <summary>
    ''' Finds a TrueType file for a family where PDFsharp's own lookup finds none (on Linux, where Arial
    ''' and Times New Roman are usually missing): the family's own file, else a like sans or serif face
    ''' of the machine, else any font file there is; a missing bold or italic face is simulated.
    ''' </summary>
    Friend Class FontFiles
        Implements IFontResolver

        Private ReadOnly m_files As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New()
            Dim dirs = {Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "/usr/share/fonts", "/usr/local/share/fonts",
                        Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".fonts")}
            For Each d In dirs
                If d = "" OrElse Not Directory.Exists(d) Then Continue For
                For Each f In Directory.GetFiles(d, "*.ttf", SearchOption.AllDirectories)
                    Dim face = Path.GetFileNameWithoutExtension(f)
                    If Not m_files.ContainsKey(face) Then m_files.Add(face, f)
                Next
            Next
        End Sub

        Public Function ResolveTypeface(ByVal familyName As String, ByVal bold As Boolean, ByVal italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Dim serif = familyName.IndexOf("times", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                        (familyName.IndexOf("serif", StringComparison.OrdinalIgnoreCase) >= 0 AndAlso familyName.IndexOf("sans", StringComparison.OrdinalIgnoreCase) < 0)
            Dim bases = {familyName.Replace(" ", ""), If(serif, "LiberationSerif", "LiberationSans"), If(serif, "DejaVuSerif", "DejaVuSans"), If(serif, "FreeSerif", "FreeSans")}
            Dim styled = If(bold AndAlso italic, {"-BoldItalic", "-BoldOblique"}, If(bold, {"-Bold"}, If(italic, {"-Italic", "-Oblique"}, {"", "-Regular", "-Book"})))
            For Each b In bases
                For Each s In styled
                    If m_files.ContainsKey(b & s) Then Return New FontResolverInfo(b & s)
                Next
                For Each s In {"", "-Regular", "-Book"}
                    If m_files.ContainsKey(b & s) Then Return New FontResolverInfo(b & s, bold, italic)
                Next
            Next
            For Each face In m_files.Keys
                Return New FontResolverInfo(face, bold, italic)
            Next
            Return Nothing
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
            Return File.ReadAllBytes(m_files(faceName))
        End Function
    End Class

End Namespace
