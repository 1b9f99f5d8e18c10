' Copies a DataTable, or a list of headings, into a new Excel instance through COM interop and
' leaves that instance open for the user. Each sub starts its own Excel, adds a workbook holding a
' single worksheet and writes cell by cell. Errors go to ErrorMsgWrite.WriteMsg.
Imports System.text
Imports System.Runtime.InteropServices


Public Class ExcelPrintData

   Public Sub CopyToExcel(ByVal dt As DataTable, Optional ByVal Title As String = "")

        Dim row, Column As Integer
        Dim cellColumn As Integer

        Try
            ' Excel started through automation stays hidden until Visible is set at the end, so
            ' the user sees only the filled sheet.
            Dim excelApp As Excel.Application = New Excel.ApplicationClass
            excelApp.Workbooks.Add(Excel.XlWBATemplate.xlWBATWorksheet)
            Dim workSheet As Excel.Worksheet = excelApp.Workbooks(1).Worksheets(1)
            Dim xlRange As Excel.Range


            workSheet.Columns.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
            workSheet.Cells.ColumnWidth = 17

            ' Sheet layout: title in row 2, date in row 4, column names in row 6, data from row 7
            ' down.
            workSheet.Cells(2, 1) = Title
            xlRange = workSheet.Range("A1", "A1")
            xlRange.Font.Size = 8
            xlRange.Font.Name = "Arial"
            xlRange.Font.Bold = True
            workSheet.Cells(4, 1) = "Date:  " & Now.ToLongDateString

            ' cellColumn advances only for visible columns, so hidden ones leave no gap: with
            ' columns A, hidden B and C, A lands in sheet column 1 and C in sheet column 2.
            cellColumn = 1
            For Column = 0 To dt.Columns.Count - 1
                If (dt.Columns(Column).ColumnMapping <> MappingType.Hidden) Then
                    workSheet.Cells(6, cellColumn) = dt.Columns(Column).ColumnName.ToString
                    cellColumn += 1
                End If
            Next
            For row = 0 To dt.Rows.Count - 1
                cellColumn = 1
                For Column = 0 To dt.Columns.Count - 1
                    If (dt.Columns(Column).ColumnMapping <> MappingType.Hidden) Then
                        ' Table row 0 lands in sheet row 7. A null cell is written as an empty
                        ' string; the caller's table is left as it is.
                        If IsDBNull(dt.Rows(row)(Column)) Then
                            workSheet.Cells(row + 7, cellColumn) = ""
                        Else
                            workSheet.Cells(row + 7, cellColumn) = dt.Rows(row)(Column)
                        End If
                        cellColumn += 1
                    End If
                Next
            Next
            excelApp.Visible = True

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg("Copy to Excel , Error  - unable to copy data", ex.Message)
        End Try

    End Sub

    Public Sub ImportTemplate(ByVal it As ArrayList)

            Try
            Dim excelApp As Excel.Application = New Excel.ApplicationClass
            excelApp.Workbooks.Add(Excel.XlWBATemplate.xlWBATWorksheet)
            Dim workSheet As Excel.Worksheet = excelApp.Workbooks(1).Worksheets(1)

            workSheet.Cells.ColumnWidth = 17
            workSheet.Columns.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

            Dim i As Integer
            ' Item i goes to row 1, column i + 1, so the first item lands in A1.
            For i = 0 To it.Count - 1
                workSheet.Cells(1, i + 1) = it.Item(i)
            Next

            excelApp.Visible = True

        Catch ex As Exception
            ErrorMsgWrite.WriteMsg("Copy to Excel , Error  - unable to create template", ex.Message)
        End Try

    End Sub
End Class
