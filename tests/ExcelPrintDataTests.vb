Imports pmsPrintFunctions

''' <summary>
''' Checks the three exports of pmsPrintFunctions on small tables with a hidden column and DBNull
''' values: the Excel sheet, the clipboard text and the saved file.
''' </summary>
Public Class ExcelPrintDataTests

    <Fact>
    Public Sub CopyToExcelWritesTheVisibleColumnsUnderTitleAndHeadings()
        Dim dt As New DataTable
        dt.Columns.Add("ItemNumber")
        ' A Hidden mapping keeps Cost off the sheet, so only two columns are written and cell (6,
        ' 3) stays empty.
        dt.Columns.Add("Cost").ColumnMapping = MappingType.Hidden
        dt.Columns.Add("Qty", GetType(Integer))
        dt.Rows.Add("A100", "9.50", 4)
        dt.Rows.Add(DBNull.Value, "1.00", 7)

        Call New ExcelPrintData().CopyToExcel(dt, "Stock List")

        ' CopyToExcel keeps no handle to what it made, so the sheet is taken from the last entry
        ' of Excel.Application.Started; this must come after the export.
        Dim excelApp As Excel.Application = Excel.Application.Started.Last()
        Dim sheet As Excel.Worksheet = excelApp.Workbooks(1).Worksheets(1)
        Assert.True(excelApp.Visible)
        ' The layout is the title in row 2, the headings in row 6 and the data from row 7.
        Assert.Equal("Stock List", sheet.Cells(2, 1))
        Assert.Equal("ItemNumber", sheet.Cells(6, 1))
        Assert.Equal("Qty", sheet.Cells(6, 2))
        Assert.Null(sheet.Cells(6, 3))
        Assert.Equal("A100", sheet.Cells(7, 1))
        Assert.Equal(4, sheet.Cells(7, 2))
        ' The DBNull in the text column comes out as an empty cell.
        Assert.Equal("", sheet.Cells(8, 1))
        Assert.Equal(7, sheet.Cells(8, 2))
    End Sub

    <Fact>
    Public Sub CopyToExcelWritesANullNumberAsEmptyAndLeavesTheTable()
        Dim dt As New DataTable
        dt.Columns.Add("Qty", GetType(Integer))
        dt.Rows.Add(DBNull.Value)
        dt.Rows.Add(7)
        Using driver As New WinFormsDriver
            ' With no title the data still begins at row 7, as the assertions below show.
            Call New ExcelPrintData().CopyToExcel(dt)
            Assert.Empty(driver.Messages)
        End Using
        Dim sheet As Excel.Worksheet = Excel.Application.Started.Last().Workbooks(1).Worksheets(1)
        Assert.Equal("", sheet.Cells(7, 1))
        Assert.Equal(7, sheet.Cells(8, 1))
        ' The empty cell is written only to the sheet; the source row still holds DBNull.
        Assert.True(IsDBNull(dt.Rows(0)("Qty")))
    End Sub

    <Fact>
    Public Sub CopyToClipboardWritesANullNumberAsADashAndLeavesTheTable()
        Dim dt As New DataTable
        dt.Columns.Add("ItemNumber")
        dt.Columns.Add("Qty", GetType(Integer))
        dt.Rows.Add("A100", DBNull.Value)
        dt.Rows.Add("B200", 7)
        Using driver As New WinFormsDriver
            ' Fields are joined by a comma and a space, each line ends with CrLf, and a DBNull
            ' number becomes "-".
            Assert.Equal("ItemNumber, Qty" & vbCrLf & "A100, -" & vbCrLf & "B200, 7" & vbCrLf, New CopyToClipBoard().CopyToClipboard(dt))
            Assert.Empty(driver.Messages)
        End Using
        Assert.True(IsDBNull(dt.Rows(0)("Qty")))
    End Sub

    <Fact>
    Public Sub SaveDataTableWritesEveryRowWithANullNumberAsADash()
        Dim dt As New DataTable
        dt.Columns.Add("ItemNumber")
        dt.Columns.Add("Qty", GetType(Integer))
        dt.Rows.Add("A100", DBNull.Value)
        dt.Rows.Add("B200", 7)
        Dim file As String = IO.Path.GetTempFileName()
        Using driver As New WinFormsDriver
            Call New SaveDataTable().DataTableSave(dt, file)
            Assert.Empty(driver.Messages)
        End Using
        ' The file holds the same lines as the clipboard text, headings first.
        Assert.Equal({"ItemNumber, Qty", "A100, -", "B200, 7"}, IO.File.ReadAllLines(file))
        IO.File.Delete(file)
    End Sub

End Class
