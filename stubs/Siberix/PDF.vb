' Stand-in for the Siberix PDF library (no registry serves it): the document and its pages. Each page
' is a PDFsharp page that the client's drawing goes onto; Generate writes the real PDF file. Only the
' members the client's report code calls are here.
Imports PdfSharp.Pdf

Namespace Siberix.PDF

    Public Class Document
        Private ReadOnly m_pdf As New PdfDocument()
        Private ReadOnly m_pages As PageCollection
        Private ReadOnly m_info As New DocumentInfo()
        Private ReadOnly m_options As New DocumentOptions()

        Public Sub New()
            m_pages = New PageCollection(m_pdf)
        End Sub

        Public ReadOnly Property Pages As PageCollection
            Get
                Return m_pages
            End Get
        End Property

        Public ReadOnly Property Info As DocumentInfo
            Get
                Return m_info
            End Get
        End Property

        Public ReadOnly Property Options As DocumentOptions
            Get
                Return m_options
            End Get
        End Property

        ''' <summary>Ends the drawing on every page and writes the PDF to the stream, which is left open.</summary>
        Public Sub Generate(ByVal stream As Stream)
            For Each p As Page In m_pages.Content.List
                p.Graphics.Close()
            Next
            m_pdf.Info.Title = If(m_info.Title, "")
            m_pdf.Info.Author = If(m_info.Author, "")
            m_pdf.Info.Creator = If(m_info.Creator, "")
            m_pdf.Options.CompressContentStreams = m_options.Compress
            m_pdf.Options.NoCompression = Not m_options.Compress
            m_pdf.Save(stream, False)
        End Sub
    End Class

    Public Class DocumentInfo
        Public Property Title As String
        Public Property Author As String
        Public Property Creator As String
    End Class

    Public Class DocumentOptions
        Public Property Compress As Boolean
        ' PDFsharp embeds the fonts it draws with in any case, so this only keeps what was asked.
        Public Property Encode As Boolean
    End Class

    Public Class PageCollection
        Private ReadOnly m_pdf As PdfDocument
        Private ReadOnly m_content As New PageList()

        Friend Sub New(ByVal pdf As PdfDocument)
            m_pdf = pdf
        End Sub

        ''' <summary>Adds a new US Letter page (612 x 792 points, y growing downward) and returns it.</summary>
        Public Function AddPage() As Page
            Dim pdfPage As PdfPage = m_pdf.AddPage()
            pdfPage.Size = PdfSharp.PageSize.Letter
            Dim p As New Page(pdfPage)
            m_content.List.Add(p)
            Return p
        End Function

        ''' <summary>The pages added so far, in order (0-based).</summary>
        Public ReadOnly Property Content As PageList
            Get
                Return m_content
            End Get
        End Property
    End Class

    Public Class PageList
        Friend ReadOnly List As New List(Of Page)

        Public ReadOnly Property Size As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As Page
            Get
                Return List(index)
            End Get
        End Property
    End Class

    Public Class Page
        Inherits Siberix.Drawing.Arena

        Private ReadOnly m_page As PdfPage

        Friend Sub New(ByVal pdfPage As PdfPage)
            MyBase.New(XGraphics.FromPdfPage(pdfPage))
            m_page = pdfPage
        End Sub

        Public ReadOnly Property Width As Single
            Get
                Return CSng(m_page.Width.Point)
            End Get
        End Property

        Public ReadOnly Property Height As Single
            Get
                Return CSng(m_page.Height.Point)
            End Get
        End Property
    End Class

End Namespace
