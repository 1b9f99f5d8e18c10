' Shows a chart of general ledger accounts fetched from a remoting server, lets the user narrow it
' by account type, and hands the clicked account back through public fields. On load the account
' index and type list are fetched unless a caller already filled them, a "Chart of Accounts" entry
' is put first in the types, and the last combo position is restored from the current user's
' registry before filIndex builds dtFil. dtFil feeds the grid, the clipboard copy, the Excel
' export and printing, so all of them reflect the current filter. Every way out ends the dialog
' with OK; callers tell a pick from a cancel by the cancel flag. The combo position is written
' back to the registry on close.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports Microsoft.Win32
Imports rem_gen

Public Class frmGeneralLedgerIndex
    ''' <summary>
    ''' Full account index; public so a caller can preload it, in which case Load skips the server
    ''' fetch.
    ''' </summary>
    Public dtGLIndex As New DataTable
    ''' <summary>
    ''' Filtered copy bound to the grid; the click handler reads rows from it by the grid's row
    ''' index.
    ''' </summary>
    Dim dtFil As New DataTable
    ''' <summary>
    ''' Account types; after setAttributes inserts its extra first row, row n matches combo item n.
    ''' </summary>
    Public dtTypes As New DataTable
    ''' <summary>
    ''' Gate for filIndex: it stays 0 until Load has finished, so SelectedIndexChanged events raised
    ''' while the combo is filled and positioned do no filtering.
    ''' </summary>
    Dim lf As Integer
    Public AccountID As Integer
    Public AccountName As String
    ''' <summary>
    ''' Combo index requested by the caller; an out-of-range value raises an error that is ignored,
    ''' leaving the first entry selected.
    ''' </summary>
    Public SelectType As Integer
    Dim m_UserID As Integer
    Dim m_UserS As String
    ''' <summary>
    ''' lp is the next dtFil row to print and carries over between PrintPage calls; pc is the page
    ''' counter.
    ''' </summary>
    Dim lp, pc As Integer
    ''' <summary>
    ''' Set only by the toolbar cancel button, because every exit returns OK and this flag is what
    ''' marks that no account was chosen.
    ''' </summary>
    Public cancel As Boolean = False

    Private locationURI As String = _
        My.Settings.ConnectProtocol.ToString + "://" + _
        My.Settings.ConnectServer.ToString + ":" + _
        My.Settings.ConnectPort.ToString + "/SrvMgr"


    Public WriteOnly Property UserID() As Integer
        Set(ByVal value As Integer)
            m_UserID = value
        End Set
    End Property

    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property


    Private Sub frmGeneralLedgerIndex_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Centre the form
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        ' The server is only asked for the index when the caller did not pass a filled table.
        If dtGLIndex.Rows.Count = 0 Then
            loadIndex()
        End If

        ' Types must be loaded before setAttributes fills the combo from them.
        loadTypeandCurrency()
        setAttributes()

        'Check for a saved filter position

        Try
            Dim oMy As RegistryKey
            ' Opened writable; a missing key yields Nothing, so the SelectType position is kept,
            ' and any error such as a stored index beyond the combo's items is swallowed.
            oMy = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\AccountsGLChartIndex", True)
            If (oMy Is Nothing) = False Then
                Try
                    cmbType.SelectedIndex = oMy.GetValue("Position", 0)
                Finally
                    oMy.Close()
                End Try
            End If
        Catch ex As Exception

        End Try

        ' Enables filtering and filters once explicitly, since the selection events raised during
        ' Load were ignored.
        lf = 1
        filIndex()
    End Sub

    Private Sub setAttributes()
        'Set up the attributes
        Try
            Dim dRow As DataRow
            ' The inserted row has TypeID 0 and sits at position 0, so combo index 0 means all
            ' accounts and every other index points straight at its dtTypes row in filIndex.
            dRow = dtTypes.NewRow
            dRow("AccountRange") = "Chart of Accounts"
            dRow("TypeID") = 0
            dtTypes.Rows.InsertAt(dRow, 0)
            dtTypes.AcceptChanges()
            Dim i As Integer
            For i = 0 To dtTypes.Rows.Count - 1
                cmbType.Items.Add(dtTypes.Rows(i).Item("AccountRange"))
            Next
            If cmbType.Items.Count > 0 Then
                cmbType.SelectedIndex = 0
            End If

            Try
                cmbType.SelectedIndex = SelectType
            Catch ex As Exception
            End Try
        Catch ex As Exception
            Dim msg As String
            msg = Me.Text + ",  Error - unable to modify attributes"
            WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    Private Sub loadTypeandCurrency()
        Try
            ' Only fetched when empty, so a caller-supplied table is kept; the first table of the
            ' returned DataSet is used.
            If dtTypes.Rows.Count = 0 Then
                Dim aw As IglAccountsform = DirectCast( _
                    System.Activator.GetObject(GetType(IglAccountsform), _
                    locationURI), IglAccountsform)
                dtTypes = aw.loadGLTypeandCurrency(m_UserID, m_UserS).Tables(0)

            End If
        Catch ex As Exception
            Dim msg As String
            msg = Me.Text + ",  Error - unable to read GL attributes"
            WriteMsg(msg, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds dtFil from dtGLIndex each time; Clone copies the schema alone, so column hiding is
    ''' reapplied fresh on every call and earlier hidden mappings do not linger.
    ''' </summary>
    Private Sub filIndex()
        If lf = 0 Then Exit Sub
        dtFil.Clear()
        dtFil = dtGLIndex.Clone()
        Dim i, c As Integer
        Dim typ As String
        ' All-accounts view: a Type value equal to the one before it is blanked, so the type name
        ' shows only on the first row of each run, e.g. A, A, B shows A, "", B; non-adjacent
        ' repeats are not merged.
        If cmbType.SelectedIndex = 0 Then
            typ = ""
            For Each dRow As DataRow In dtGLIndex.Rows
                If dRow("Type") = typ Then
                    dRow("Type") = ""
                Else
                    typ = dRow("Type")
                End If
                dtFil.ImportRow(dRow)
            Next
            dtFil.Columns("AccountTypeID").ColumnMapping = MappingType.Hidden
            dtFil.Columns("DefaultID").ColumnMapping = MappingType.Hidden
            dtFil.Columns("DateCreated").ColumnMapping = MappingType.Hidden

            If chkShowDefaults.Checked = False Then
                dtFil.Columns("DefaultDescrption").ColumnMapping = MappingType.Hidden
            End If

        Else
            ' A specific type: keep only rows whose AccountTypeID equals that type's TypeID, and
            ' hide the Type column since every row shares it.
            For Each dRow As DataRow In dtGLIndex.Rows
                If dRow("AccountTypeID") = dtTypes.Rows(cmbType.SelectedIndex).Item("TypeID") Then
                    dtFil.ImportRow(dRow)
                End If
            Next
            dtFil.Columns("AccountTypeID").ColumnMapping = MappingType.Hidden
            dtFil.Columns("Type").ColumnMapping = MappingType.Hidden
            dtFil.Columns("DefaultID").ColumnMapping = MappingType.Hidden
            dtFil.Columns("DateCreated").ColumnMapping = MappingType.Hidden

            If chkShowDefaults.Checked = False Then
                dtFil.Columns("DefaultDescrption").ColumnMapping = MappingType.Hidden
            End If
        End If
        ' Counts visible columns and shares 710 pixels between them, e.g. 5 visible columns get
        ' 142 each.
        For i = 0 To dtFil.Columns.Count - 1
            If dtFil.Columns(i).ColumnMapping <> MappingType.Hidden Then c += 1
        Next

        dgTransactions.PreferredColumnWidth = 710 / c
        dgTransactions.DataSource = dtFil
        dgTransactions.CaptionText = "Accounts: " + dtFil.Rows.Count.ToString
        lblAccounts.Text = "  Accounts: " + dtFil.Rows.Count.ToString
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
   Handles cmdClose.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmbType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbType.SelectedIndexChanged
        filIndex()
    End Sub

    Private Sub CopyToClipboardToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        Dim prt As New pmsPrintFunctions.CopyToClipBoard()
        Clipboard.SetDataObject(prt.CopyToClipBoard(dtFil), True)
    End Sub

    Private Sub dgTransactions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dgTransactions.Click
        'rowclick
        Dim i_Atx As Integer = dgTransactions.CurrentRowIndex
        If i_Atx < 0 Then Exit Sub
        ' Publishes the selected row's id and name before closing the dialog.
        AccountID = dtFil.Rows(i_Atx)("AccountID")
        AccountName = dtFil.Rows(i_Atx)("AccountName")
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub CopyToExcelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToExcelToolStripMenuItem.Click
        'Copy to excel
        Dim prt As New pmsPrintFunctions.ExcelPrintData()
        prt.CopyToExcel(dtFil, "")
    End Sub

    Private Function loadIndex() As Boolean
        'Load the gl account index
        Try
            dtGLIndex.Clear()
            dtFil.Clear()
            Dim aw As IglAccountsform = DirectCast( _
                    System.Activator.GetObject(GetType(IglAccountsform), _
                  locationURI), IglAccountsform)
            Dim showB As Integer
            ' The server takes the balance option as 1 or 0.
            If chkShowBal.Checked Then
                showB = 1
            ElseIf chkShowBal.Checked = False Then
                showB = 0
            End If
            ' Replaces dtGLIndex with a copy of the returned table.
            dtGLIndex = aw.loadAccountIndex1(showB, m_UserID, m_UserS).Copy()
            Return True
        Catch ex As Exception
            Dim msg As String
            msg = Me.Text + ",  Error - unable to load index "
            WriteMsg(msg, ex.Message, True)
            Return False
        End Try
    End Function

    Private Sub chkShowDefaults_click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowDefaults.Click
        filIndex()
    End Sub

    Private Sub chkShowBal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowBal.Click
        ' Showing balances needs a fresh fetch before refiltering, whereas the defaults box only
        ' changes which columns are hidden.
        loadIndex()
        filIndex()

    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        cancel = True
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub frmGeneralLedgerIndex_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Closed
        Try
            'on close save the filter position
            Dim oMy As RegistryKey
            ' If the key exists the position is written and the method returns; otherwise the key
            ' path is created under Software and written there; any error is ignored so closing
            ' never fails.
            oMy = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" + _
                "AccountsGLChartIndex", True)
            If (oMy Is Nothing) = False Then
                oMy.SetValue("Position", cmbType.SelectedIndex)
                oMy.Close()
                Exit Sub
            End If


            Dim oVS As RegistryKey
            Dim oReg As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
            oVS = oReg.CreateSubKey("Beltevex")
            oMy = oVS.CreateSubKey("AccountsGLChartIndex")
            oMy.SetValue("Position", cmbType.SelectedIndex)
            oMy.Close()
            oVS.Close()
            oReg.Close()
        Catch ex As Exception

        End Try
    End Sub

#Region "transPrint"

    Private Sub PrintToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintToolStripButton.Click
        If dtFil.Rows.Count = 0 Then Exit Sub
        printGrid()
    End Sub

    ''' <summary>
    ''' lp and pc are reset only once the user accepts the print dialog, so each job starts at the
    ''' first row and page 1.
    ''' </summary>
    Private Sub printGrid()
        Dim myPrintDoc As New PrintDocument()

        myPrintDoc.DefaultPageSettings.Landscape = False
        myPrintDoc.DocumentName = Me.Text

        AddHandler myPrintDoc.PrintPage, AddressOf printDoc_PrintPage

        Dim prtr As New PrintDialog
        prtr.Document = myPrintDoc
        Dim pdialogresult As DialogResult = prtr.ShowDialog()
        If pdialogresult = Windows.Forms.DialogResult.OK Then
            lp = 0
            pc = 0
            myPrintDoc.Print()
        End If
    End Sub

    ''' <summary>
    ''' Draws one page: a header block, column headings spread evenly over the visible columns, then
    ''' as many rows as fit, resuming at lp.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Try
            Dim colWidth, i, c As Integer
            Dim hFont As New Font("Times New Roman", 14, FontStyle.Bold)
            Dim aFont As New Font("Arial", 10)
            Dim sFont As New Font("Arial", 7)
            Dim xpos As Single = e.MarginBounds.Left
            Dim ypos As Single = e.MarginBounds.Top
            Dim sh, fh As Single
            sh = sFont.GetHeight(e.Graphics)
            fh = aFont.GetHeight(e.Graphics)
            e.Graphics.DrawString(My.Settings.AccountName, hFont, Brushes.Black, xpos, ypos)
            ypos = ypos + fh
            ypos = ypos + sh
            e.Graphics.DrawString(Me.Text, aFont, Brushes.Black, xpos, ypos)
            ypos = ypos + fh
            ypos = ypos + sh
            e.Graphics.DrawString(cmbType.SelectedItem, sFont, Brushes.Black, xpos, ypos)
            ypos = ypos + fh
            'Draw a line across page
            Dim lp1, lp2 As Point
            lp1 = New Point(e.MarginBounds.Left, ypos)
            lp2 = New Point(e.MarginBounds.Right, ypos)
            e.Graphics.DrawLine(Pens.Black, lp1, lp2)
            ypos = ypos + sh

            'Calculate th length of each column - taking account of hidden ones
            colWidth = e.MarginBounds.Right - e.MarginBounds.Left
            For i = 0 To dtFil.Columns.Count - 1
                If dtFil.Columns(i).ColumnMapping <> MappingType.Hidden Then _
                    c += 1
            Next
            colWidth = colWidth / c
            For i = 0 To dtFil.Columns.Count - 1 'used to set column headings
                If dtFil.Columns(i).ColumnMapping <> MappingType.Hidden Then
                    e.Graphics.DrawString(dtFil.Columns(i).ColumnName.ToString(), sFont, Brushes.Black, xpos, ypos)
                    xpos = xpos + colWidth
                End If
            Next
            ypos = ypos + fh
            xpos = e.MarginBounds.Left
            Dim noLines As Integer
            ' Rows per page are the space from the current position down to 25 above the bottom
            ' margin divided by two small-font line heights, e.g. 600 with a height of 11 gives
            ' 600 / 22, rounded to 27.
            noLines = (e.MarginBounds.Bottom - 25 - ypos) / (sh + sh)
            Dim u As Integer = 0
            While (u < noLines)
                ' Stops early on the last page once every row of dtFil has been drawn.
                If lp = dtFil.Rows.Count Then Exit While
                For i = 0 To dtFil.Columns.Count - 1 'used to set row entries
                    If dtFil.Columns(i).ColumnMapping <> MappingType.Hidden Then
                        e.Graphics.DrawString(dtFil.Rows(lp)(i).ToString, sFont, Brushes.Black, xpos, ypos)
                        xpos = xpos + colWidth
                    End If
                Next
                ypos = ypos + sh
                ypos = ypos + sh
                xpos = e.MarginBounds.Left
                u = u + 1
                lp = lp + 1
            End While
            ' HasMorePages makes the print engine call this handler again, and that call continues
            ' from lp.
            If lp < dtFil.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If
            'Draw a line across page
            Dim bop1, bop2 As Point
            ' Footer rule sits 15 above the bottom margin, with the page number and print details
            ' drawn on the margin line beneath it.
            bop1 = New Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            bop2 = New Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, bop1, bop2)
            pc = pc + 1
            e.Graphics.DrawString("Page: " + pc.ToString, sFont, Brushes.Black, e.MarginBounds.Right - 50, e.MarginBounds.Bottom)
            e.Graphics.DrawString(" Date Printed: " + Now + "  Printed by: " + My.Settings.UserName, sFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' Fonts are created on each page, so they are released here before the next call.
            hFont.Dispose()
            aFont.Dispose()
            sFont.Dispose()
        Catch ex As Exception
            Dim msg As String
            msg = Me.Text + " , Error  - unable to print transactions  "
            WriteMsg(msg, ex.Message, True)
        End Try
    End Sub
#End Region

End Class
