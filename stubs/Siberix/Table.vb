' Stand-in for the Siberix PDF library (no registry serves it): a table of rows and cells. Cells take
' WidthPercentage of the table's Width, rows are as high as their tallest cell, and Draw paints back
' colours, texts and borders through PDFsharp. Only the members the client code calls are here.
Imports Siberix.Drawing.Layout

Namespace Siberix.Drawing.Layout.Table

    Public Class Table
        Private ReadOnly m_rows As New RowCollection()
        Private m_height As Single
        Private m_measured As Boolean

        Public Property Borders As Borders
        Public Property CellBorders As Borders
        Public Property CellPaddings As Paddings
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single

        ''' <summary>The height found by the last Measure (0 after DropLayout).</summary>
        Public ReadOnly Property Height As Single
            Get
                Return m_height
            End Get
        End Property

        Public ReadOnly Property Rows As RowCollection
            Get
                Return m_rows
            End Get
        End Property

        Public Function AddRow() As Row
            Dim r As New Row()
            m_rows.List.Add(r)
            m_measured = False
            Return r
        End Function

        ''' <summary>Forgets the last measuring, so the next Measure counts the rows as they are now.</summary>
        Public Sub DropLayout()
            m_measured = False
            m_height = 0
        End Sub

        Public Sub Measure(ByVal g As Canvas)
            Dim pad = If(CellPaddings, New Paddings(0))
            m_height = 0
            For Each r In m_rows.List
                r.Height = 0
                For Each c In r.Cells
                    c.Width = Width * c.WidthPercentage / 100
                    c.ContentHeight = 0
                    For Each t In c.Texts
                        t.Width = c.Width - pad.Left - pad.Right
                        t.Layout(g.Xg)
                        c.ContentHeight += t.Height
                    Next
                    r.Height = Math.Max(r.Height, c.ContentHeight + pad.Top + pad.Bottom)
                Next
                m_height += r.Height
            Next
            m_measured = True
        End Sub

        Public Sub Draw(ByVal g As Canvas)
            If Not m_measured Then Measure(g)
            Dim pad = If(CellPaddings, New Paddings(0))
            Dim y = Top
            Dim right = Left
            For Each r In m_rows.List
                Dim x = Left
                For Each c In r.Cells
                    If c.BackColor.A > 0 Then g.Xg.DrawRectangle(New XSolidBrush(XConvert.ToXColor(c.BackColor)), x, y, c.Width, r.Height)
                    Dim ty = y + pad.Top
                    If c.VerticalAlignment <> 0 Then ty += (r.Height - pad.Top - pad.Bottom - c.ContentHeight) / 2
                    For Each t In c.Texts
                        t.Left = x + pad.Left
                        t.Top = ty
                        t.Draw(g)
                        ty += t.Height
                    Next
                    If CellBorders IsNot Nothing Then g.Xg.DrawRectangle(CellBorders.Pen, x, y, c.Width, r.Height)
                    x += c.Width
                Next
                right = Math.Max(right, x)
                y += r.Height
            Next
            If Borders IsNot Nothing AndAlso m_rows.List.Count > 0 Then g.Xg.DrawRectangle(Borders.Pen, Left, Top, right - Left, m_height)
        End Sub
    End Class

    Public Class RowCollection
        Friend ReadOnly List As New List(Of Row)

        Public ReadOnly Property Size As Integer
            Get
                Return List.Count
            End Get
        End Property

        Public Sub Remove(ByVal index As Integer)
            List.RemoveAt(index)
        End Sub
    End Class

    Public Class Row
        Friend ReadOnly Cells As New List(Of Cell)
        Friend Height As Single

        Public Function AddCell() As Cell
            Dim c As New Cell()
            Cells.Add(c)
            Return c
        End Function
    End Class

    Public Class Cell
        Friend ReadOnly Texts As New List(Of Siberix.Drawing.Layout.Text.Text)
        Friend Width, ContentHeight As Single

        ''' <summary>The cell's share of the table's Width, in percent.</summary>
        Public Property WidthPercentage As Single
        Public Property BackColor As System.Drawing.Color
        Public Property VerticalAlignment As VerticalAlignment

        Public Function AddText() As Siberix.Drawing.Layout.Text.Text
            Dim t As New Siberix.Drawing.Layout.Text.Text()
            Texts.Add(t)
            Return t
        End Function
    End Class

End Namespace
