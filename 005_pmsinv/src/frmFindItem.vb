''' <summary>
''' Shows a list of items already bound to DataGrid1 by the caller, centred on the primary screen,
''' with a record count. On first load it adds a grid style showing only the ItemNumber and ItemDesc
''' columns. A click on the grid ends the dialog with OK. Cancel closes it, which a modal caller
''' sees as Cancel.
''' </summary>
Public Class frmFindItem

    Private m_UserS As String
    Private m_UserID As Integer

    Public WriteOnly Property UserS() As String
        Set(ByVal value As String)
            m_UserS = value
        End Set
    End Property

    Public WriteOnly Property UserID() As Integer
        Set(ByVal value As Integer)
            m_UserID = value
        End Set
    End Property

    Dim dt As New DataTable

    Private Sub frmFindItem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Integer division by / yields a Double rounded on assignment: screen 1920, form 615 gives
        ' 652.5, stored as 652.
        Left = (Screen.PrimaryScreen.Bounds.Width - Width) / 2
        Top = (Screen.PrimaryScreen.Bounds.Height - Height) / 2

        ' DataSource must already hold a DataTable before Load runs, or this assignment and
        ' dt.TableName fail.
        dt = DataGrid1.DataSource

        ' Skips rebuilding when a style exists, so showing the form again adds no duplicate style.
        If DataGrid1.TableStyles.Count = 0 Then
            Dim dgt As System.Windows.Forms.DataGridTableStyle
            Dim dg1, dg3 As System.Windows.Forms.DataGridTextBoxColumn
            dgt = New System.Windows.Forms.DataGridTableStyle()
            ' The style applies only when this matches the bound table's name.
            dgt.MappingName = dt.TableName.ToString

            dg3 = New System.Windows.Forms.DataGridTextBoxColumn()
            dg3.MappingName = "ItemNumber"
            dg3.HeaderText = "ItemNumber"
            dg3.Width = 170
            dgt.GridColumnStyles.Add(dg3)

            dg1 = New System.Windows.Forms.DataGridTextBoxColumn()
            dg1.MappingName = "ItemDesc"
            dg1.HeaderText = "Description"
            dg1.Width = 245
            dgt.GridColumnStyles.Add(dg1)

            dgt.AlternatingBackColor = Color.AliceBlue
            dgt.SelectionBackColor = Color.Cornsilk
            dgt.SelectionForeColor = Color.Black
            DataGrid1.TableStyles.Add(dgt)
        End If

        lblRecords.Text = "Records found " + dt.Rows.Count.ToString
    End Sub

    Private Sub ToolStripButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButtonCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Wired to Click, not DoubleClick, so a single click accepts; setting DialogResult closes a
    ''' modal form.
    ''' </summary>
    Private Sub DataGrid1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataGrid1.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub
End Class
