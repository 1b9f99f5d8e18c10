' Stand-in for the BarcodeProfessional WinForms barcode control, a library that can't be had here.
' It keeps the settings frmInvSearch1 gives it and draws the barcode (CODE128 or EAN13) on its own
' surface, on any Graphics (DrawOnCanvas) and into an image file (Save), handing the encoding on to
' ZXing.Net. Sizes and margins are in inches, as the form's defaults (bar width 0.01, bar height
' 0.4, quiet zone 0.15) show. The code is printed under the bars, and the control's Text under that.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports ZXing

Public Enum Symbology
    CODE128
    EAN13
End Enum

Public Enum Code128
    CharSetA
    CharSetB
    CharSetC
End Enum

Public Class BarcodeProfessional
    Inherits Control

    Public Shared Property LicenseOwner As String
    Public Shared Property LicenseKey As String

    Private mCode As String = ""
    Private mSymbology As Symbology = Symbology.CODE128
    Private mCharSet As Code128 = Code128.CharSetB
    Private mBarWidth As Single = 0.01
    Private mBarHeight As Single = 0.4
    Private mQuietZone As Single = 0.15
    Private mTopMargin As Single
    Private mBottomMargin As Single

    ' CODE128 and EAN13 always carry their check digit and have bars of one width ratio only, so
    ' these two are kept but change nothing in the drawing.
    Public Property AddChecksum As Boolean = True
    Public Property BarRatio As Single = 2

    Public Sub New()
        BackColor = Color.White
        ForeColor = Color.Black
    End Sub

    Public Property Code As String
        Get
            Return mCode
        End Get
        Set(ByVal value As String)
            mCode = value
            Invalidate()
        End Set
    End Property

    Public Property Symbology As Symbology
        Get
            Return mSymbology
        End Get
        Set(ByVal value As Symbology)
            mSymbology = value
            Invalidate()
        End Set
    End Property

    Public Property Code128CharSet As Code128
        Get
            Return mCharSet
        End Get
        Set(ByVal value As Code128)
            mCharSet = value
            Invalidate()
        End Set
    End Property

    ' The width of the narrowest bar.
    Public Property BarWidth As Single
        Get
            Return mBarWidth
        End Get
        Set(ByVal value As Single)
            mBarWidth = value
            Invalidate()
        End Set
    End Property

    Public Property BarHeight As Single
        Get
            Return mBarHeight
        End Get
        Set(ByVal value As Single)
            mBarHeight = value
            Invalidate()
        End Set
    End Property

    ' The blank space left and right of the bars.
    Public Property QuietZoneWidth As Single
        Get
            Return mQuietZone
        End Get
        Set(ByVal value As Single)
            mQuietZone = value
            Invalidate()
        End Set
    End Property

    Public Property TopMargin As Single
        Get
            Return mTopMargin
        End Get
        Set(ByVal value As Single)
            mTopMargin = value
            Invalidate()
        End Set
    End Property

    Public Property BottomMargin As Single
        Get
            Return mBottomMargin
        End Get
        Set(ByVal value As Single)
            mBottomMargin = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Try
            e.Graphics.PageUnit = GraphicsUnit.Pixel
            DrawBarcode(e.Graphics, Point.Empty, True)
        Catch ex As Exception
            ' A code the symbology can't hold is shown as the reason instead of bars.
            e.Graphics.DrawString(ex.Message, Font, Brushes.Red, ClientRectangle)
        End Try
    End Sub

    ''' <summary>Draws the barcode with its top left corner at the point, in the Graphics' units.</summary>
    Public Sub DrawOnCanvas(ByVal g As Graphics, ByVal p As Point)
        DrawBarcode(g, p, True)
    End Sub

    ''' <summary>Writes the barcode as an image file at 96 dots an inch.</summary>
    Public Sub Save(ByVal fileName As String, ByVal format As ImageFormat)
        Dim size As SizeF
        Using probe As New Bitmap(1, 1)
            probe.SetResolution(96, 96)
            Using g As Graphics = Graphics.FromImage(probe)
                g.PageUnit = GraphicsUnit.Pixel
                size = DrawBarcode(g, Point.Empty, False)
            End Using
        End Using
        Using image As New Bitmap(CInt(Math.Ceiling(size.Width)), CInt(Math.Ceiling(size.Height)))
            image.SetResolution(96, 96)
            Using g As Graphics = Graphics.FromImage(image)
                g.PageUnit = GraphicsUnit.Pixel
                DrawBarcode(g, Point.Empty, True)
            End Using
            image.Save(fileName, format)
        End Using
    End Sub

    ' The bars, one flag per module, from ZXing.
    Private Function Modules() As Boolean()
        Select Case mSymbology
            Case Symbology.CODE128
                Dim hints As New Dictionary(Of EncodeHintType, Object)
                hints(EncodeHintType.FORCE_CODE_SET) = "ABC".Substring(mCharSet, 1)
                Return New OneD.Code128Writer().encode(mCode, hints)
            Case Symbology.EAN13
                Return New OneD.EAN13Writer().encode(mCode)
        End Select
        Throw New ArgumentException("Symbology " & CInt(mSymbology) & " is not supported.")
    End Function

    ' Device pixels per unit of g's page (its world transform is left out).
    Private Shared Function PixelsPerUnit(ByVal g As Graphics) As SizeF
        Dim perInch As Single
        Select Case g.PageUnit
            Case GraphicsUnit.Inch
                perInch = 1
            Case GraphicsUnit.Point
                perInch = 72
            Case GraphicsUnit.Document
                perInch = 300
            Case GraphicsUnit.Millimeter
                perInch = 25.4
            Case GraphicsUnit.Display
                ' A screen's display unit is its pixel, a printer's a hundredth of an inch; GDI+
                ' knows which.
                Dim pts() As PointF = {New PointF(0, 0), New PointF(1, 1)}
                g.TransformPoints(CoordinateSpace.Device, CoordinateSpace.Page, pts)
                Return New SizeF(pts(1).X - pts(0).X, pts(1).Y - pts(0).Y)
            Case Else
                Return New SizeF(g.PageScale, g.PageScale)
        End Select
        Return New SizeF(g.DpiX / perInch * g.PageScale, g.DpiY / perInch * g.PageScale)
    End Function

    ' Lays the barcode out at p and, when paint is set, draws it; gives its size in g's units.
    Private Function DrawBarcode(ByVal g As Graphics, ByVal p As Point, ByVal paint As Boolean) As SizeF
        Dim bars() As Boolean = Modules()
        ' Device pixels per unit of g, so inches can be turned into g's units.
        Dim pixels As SizeF = PixelsPerUnit(g)
        Dim pixelsX As Single = pixels.Width
        Dim pixelsY As Single = pixels.Height
        Dim unitsPerInchX As Single = g.DpiX / pixelsX
        Dim unitsPerInchY As Single = g.DpiY / pixelsY
        ' A module is a whole number of device pixels, so that every bar keeps its width.
        Dim moduleWidth As Single = CSng(Math.Max(1, Math.Round(mBarWidth * g.DpiX))) / pixelsX
        Dim barsLeft As Single = p.X + mQuietZone * unitsPerInchX
        Dim barsTop As Single = p.Y + mTopMargin * unitsPerInchY
        Dim barsHeight As Single = mBarHeight * unitsPerInchY
        Dim width As Single = bars.Length * moduleWidth + 2 * mQuietZone * unitsPerInchX
        Dim caption As String = mCode
        If Text <> "" Then caption &= vbCrLf & Text
        Dim captionSize As SizeF = g.MeasureString(caption, Font)
        width = Math.Max(width, captionSize.Width)
        Dim height As Single = barsTop - p.Y + barsHeight + captionSize.Height + mBottomMargin * unitsPerInchY
        If paint Then
            Using back As New SolidBrush(BackColor), fore As New SolidBrush(ForeColor)
                g.FillRectangle(back, p.X, p.Y, width, height)
                Dim i As Integer = 0
                While i < bars.Length
                    If bars(i) Then
                        Dim run As Integer = 1
                        While i + run < bars.Length AndAlso bars(i + run)
                            run += 1
                        End While
                        g.FillRectangle(fore, barsLeft + i * moduleWidth, barsTop, run * moduleWidth, barsHeight)
                        i += run
                    Else
                        i += 1
                    End If
                End While
                Using centred As New StringFormat With {.Alignment = StringAlignment.Center}
                    g.DrawString(caption, Font, fore, New RectangleF(p.X, barsTop + barsHeight, width, captionSize.Height), centred)
                End Using
            End Using
        End If
        Return New SizeF(width, height)
    End Function
End Class
