' Stand-in for Manco.Chart.Data: the chart data sources the client builds from its DataTables. They
' keep what they are given.
Namespace Data

    Public Interface IChartDataSource
    End Interface

    Public Enum DataOrientation
        Columns
        Rows
        Horizontal
        Vertical
        VerticalLabels
    End Enum

    Public Class DataTableDataSource
        Implements IChartDataSource

        Public ReadOnly Property Table As DataTable
        Public ReadOnly Property Orientation As DataOrientation
        Public ReadOnly Property LabelColumn As DataColumn
        Public ReadOnly Property ValueColumns As IList(Of DataColumn)
        Public ReadOnly Property Format As String

        Public Sub New(ByVal table As DataTable, ByVal orientation As DataOrientation, ByVal labelColumn As DataColumn, ByVal valueColumns As IList(Of DataColumn), ByVal format As String)
            _Table = table
            _Orientation = orientation
            _LabelColumn = labelColumn
            _ValueColumns = valueColumns
            _Format = format
        End Sub
    End Class

End Namespace
