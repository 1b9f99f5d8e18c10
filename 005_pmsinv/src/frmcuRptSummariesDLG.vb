' Shows a totals grid in a dialog centred on the primary screen, closes it with OK, and lets the
' grid's DataTable be copied to the clipboard or sent to Excel.
Option Strict On
Option Explicit On

Imports SharedFunctions.sharedFunctions
Imports pmsPrintFunctions

Public Class frmcuRptSummariesDLG

    Private Sub frmcuRptSummariesDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Centres on the primary screen: a 1920-pixel-wide screen and an 800-pixel form give Left
        ' = 560.
        Me.Left = CInt((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2)
        Me.Top = CInt((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2)

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CopyToClipboardToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        Dim clip As New CopyToClipBoard

        ' DirectCast throws if the grid is not bound to a DataTable; True keeps the data after the
        ' program exits.
        Clipboard.SetDataObject(clip.CopyToClipBoard(DirectCast(dgTotals.DataSource, DataTable)), True)
    End Sub

    Private Sub CopyToExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click
        Dim xls As New ExcelPrintData

        xls.CopyToExcel(DirectCast(dgTotals.DataSource, DataTable), "")
    End Sub
End Class
