' Stand-in for the Excel interop types that pmsPrintFunctions.ExcelPrintData drives. Excel is a host
' program that can't be had here: this keeps the workbooks, sheets and cells the code writes, and
' shows nothing. Only the members ExcelPrintData calls are here.
Namespace Excel

    Public Enum XlWBATemplate
        xlWBATWorksheet = -4167
    End Enum

    Public Enum XlHAlign
        xlHAlignLeft = -4131
    End Enum

    Public Class Application
        ' Every Excel started in this process, as the running object table would list them.
        Public Shared ReadOnly Started As New List(Of Application)
        Public ReadOnly Property Workbooks As New Workbooks
        Public Property Visible As Boolean

        Public Sub New()
            Started.Add(Me)
        End Sub
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks
        Private ReadOnly books As New List(Of Workbook)

        Public Function Add(Optional ByVal Template As Object = Nothing) As Workbook
            Dim book As New Workbook
            books.Add(book)
            Return book
        End Function

        ' Excel's collections count from 1.
        Default Public ReadOnly Property Item(ByVal Index As Integer) As Workbook
            Get
                Return books(Index - 1)
            End Get
        End Property
    End Class

    Public Class Workbook
        Public ReadOnly Property Worksheets As New Sheets
    End Class

    Public Class Sheets
        Private ReadOnly sheetList As New List(Of Worksheet) From {New Worksheet}

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Object
            Get
                Return sheetList(Index - 1)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Public ReadOnly Property Cells As New Global.Excel.Range(Me)
        Public ReadOnly Property Columns As New Global.Excel.Range(Me)
        ' The cells written, keyed by row and column.
        Friend ReadOnly Values As New Dictionary(Of Tuple(Of Integer, Integer), Object)

        Public Function Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Global.Excel.Range
            Return New Global.Excel.Range(Me)
        End Function
    End Class

    Public Class Range
        Private ReadOnly sheet As Worksheet
        Public Property HorizontalAlignment As Object
        Public Property ColumnWidth As Object
        Public ReadOnly Property Font As New Font

        Friend Sub New(ByVal sheet As Worksheet)
            Me.sheet = sheet
        End Sub

        ' The value of one cell, rows and columns counting from 1.
        Default Public Property Item(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Object
            Get
                Dim value As Object = Nothing
                sheet.Values.TryGetValue(Tuple.Create(RowIndex, ColumnIndex), value)
                Return value
            End Get
            Set(ByVal value As Object)
                sheet.Values(Tuple.Create(RowIndex, ColumnIndex)) = value
            End Set
        End Property
    End Class

    Public Class Font
        Public Property Size As Object
        Public Property Name As Object
        Public Property Bold As Object
    End Class

End Namespace
