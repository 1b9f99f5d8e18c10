' Previews new inventory item records before they are saved to the database, holding them all in
' the single DataTable dtRecords that is bound to the Windows Forms grid dgv1. Rows come from four
' CSV layouts, an Excel worksheet, item numbers typed one at a time, or the preview XML written
' when the page was last unloaded. On load, loadAttributes fills dsAttributesCache with the
' category, material and level lists, from a local XML file or from the remote administration
' service, before tableSchema builds the columns and the grid's combo lists from that cache.
' validate then fills blanks from the default combo boxes, turns text values into IDs, marks bad
' cells with column errors and checks item numbers against the remote item index, and
' setCaptionText turns those errors into counts. Saving sends the table to the remote import
' service only after validate leaves no row errors; unloading writes the preview file and the last
' category and material choices to the registry.
Imports System.Web
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Data
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Shapes
Imports System.IO
Imports rem_gen.BO
Imports rem_gen.DAO
Imports rem_gen
Imports pms_inv.BOinventoryWpf
Imports System.Printing
Imports System.Drawing
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Security.AccessControl
Imports landetor.mail.validateEmail
Imports landetor.ConstructHRML
Imports landetor.mail.MailQueMsg
Imports System.Text.RegularExpressions
Imports SharedFunctions
Imports SharedFunctions.verifyWhiteSpace

Partial Public Class import_items_page
    Inherits Page

    ''' <summary>
    ''' Endpoint shared by every remote call on this page (administration, item index and inventory
    ''' import): protocol, server and port come from settings and the path is fixed as /SrvMgr, so
    ''' all three services must be reachable at that one address.
    ''' </summary>
    Private locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' The one preview table shared by the grid binding, every import path, validate, printing,
    ''' Excel export and the preview file; tableSchema fixes its column order, which the CSV imports
    ''' fill by position.
    ''' </summary>
    Private dtRecords As New DataTable("records")
    ''' <summary>
    ''' Tables are reached by position, not by name: Tables(0) holds categories (ItemType,
    ''' ItemTypeID), Tables(1) item classes (ItemClass), Tables(2) materials (ItemMaterial,
    ''' ItemMaterialID) and Tables(6) levels (Levels, LevelsID). The default combo boxes are filled
    ''' in row order, so a combo SelectedIndex is used directly as a row index into these tables.
    ''' </summary>
    Private dsAttributesCache As New DataSet
    ''' <summary>
    ''' Error totals shown in txtCaptionErrors; setCaptionText zeroes them and recounts them from
    ''' the rows' column errors on every call.
    ''' </summary>
    Private categoryError As Integer
    Private MatError As Integer
    Private bmError As Integer
    Private bbError As Integer
    Private itemError As Integer
    ''' <summary>
    ''' Passed with My.Settings.UserID on each remote call; it is set only through the write-only
    ''' UserS property, so it holds whatever the caller assigned before the page used it.
    ''' </summary>
    Private m_UserS As String
    ''' <summary>
    ''' Print state kept between PrintPage calls: lp is the index of the next dtRecords row to print
    ''' and pc the number of pages printed so far. printGrid sets both to zero before each job
    ''' because the handler runs once per page and resumes from lp.
    ''' </summary>
    Private lp As Integer
    Private pc As Integer
    ''' <summary>
    ''' Sits between dtRecords and dgv1 so grid edits are written to the table; validate calls
    ''' EndEdit on it so a cell still being edited is committed before the rows are checked.
    ''' </summary>
    Private binding As New System.Windows.Forms.BindingSource
    Public WriteOnly Property UserS As String
        Set(value As String)
            m_UserS = value
        End Set
    End Property

    ''' <summary>
    ''' The order matters: loadAttributes fills dsAttributesCache and the default combo boxes,
    ''' tableSchema needs that cache to fill the grid's combo columns and then binds the grid, and
    ''' readData last loads the saved preview into the columns tableSchema defined.
    ''' </summary>
    Private Sub Page_Loaded(sender As Object, e As System.EventArgs)
        statBarSettings()

        loadAttributes()
        tableSchema()
        readData()

    End Sub

    Private Sub statBarSettings()

        Try
        Catch myError As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & "  Error - unable to apply settngs  ", myError.Message, True)
        End Try

    End Sub

    Private Sub mnuConnect_Click(sender As System.Object, e As System.EventArgs)

        ' The admin dialog is shown modally and disposed afterwards; its result is tested but
        ' nothing on this page changes either way.
        Dim AdminForm = New frmAdmin
        If AdminForm.ShowDialog() = Windows.Forms.DialogResult.OK Then


        End If
        AdminForm.Dispose()

    End Sub


    ''' <summary>
    ''' Goes back through the navigation journal when there is an entry, otherwise navigates to
    ''' HomePage.xaml relative to the application; btnOK_Click reuses this handler. A navigation
    ''' failure is logged, not thrown.
    ''' </summary>
    Private Sub mnuClose_Click(sender As System.Object, e As System.EventArgs)
        Try
            If Me.NavigationService.CanGoBack Then
                Me.NavigationService.GoBack()
            Else
                Dim nav As System.Windows.Navigation.NavigationService
                nav = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
                nav.Navigate(New System.Uri("HomePage.xaml", System.UriKind.Relative))
            End If
        Catch ex As Exception
            Dim strSource As String = Me.Title & " , Error  - unable to close"
            ErrorMsgWrite.WriteMsg(strSource, ex.Message, True)
        End Try
    End Sub
    Private Sub mnuExit_Click(sender As System.Object, e As System.EventArgs)

        Application.Current.Shutdown()

    End Sub

    Private Sub mnuAdminHelp_Click(sender As System.Object, e As System.EventArgs)
        getHelpFile()
    End Sub

    Private Sub mnuAdminAbout_Click(sender As System.Object, e As System.EventArgs)
        Dim fm = New frmAbout
        fm.Show()
    End Sub
    Private Sub btnHelp_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        getHelpFile()
    End Sub

    ''' <summary>
    ''' Navigates this page's own navigation service to the manual address held in
    ''' My.Settings.manualURL. The Uri is built from that setting alone, so it has to be an absolute
    ''' address; any failure, such as a malformed setting, is written to the error log instead of
    ''' being raised.
    ''' </summary>
    Private Sub getHelpFile()

        Try
            Dim nav As System.Windows.Navigation.NavigationService
            nav = System.Windows.Navigation.NavigationService.GetNavigationService(Me)
            nav.Navigate(New System.Uri(My.Settings.manualURL), System.UriKind.Absolute, True)

        Catch myError As Exception
            ErrorMsgWrite.WriteMsg(Me.Title & " , Error  - unable to load help file url ", myError.Message, True)
        End Try

    End Sub
    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs)
        mnuClose_Click(sender, e)
    End Sub
    Private Sub btnExcelDatatable_Click(sender As System.Object, e As System.EventArgs)
        ' Hands the whole table, hidden ID columns included, to the shared Excel routine with an
        ' empty second argument.
        Dim copyToExcel As New pmsPrintFunctions.ExcelPrintData
        copyToExcel.CopyToExcel(Me.dtRecords, "")
    End Sub

    Private Sub btnPrintDatatable_Click(sender As System.Object, e As System.EventArgs)
        ' With no rows there is nothing to page through, so no print dialog is shown.
        If dtRecords.Rows.Count = 0 Then Exit Sub
        printGrid()
    End Sub

    ''' <summary>
    ''' The PrintPage handler is attached before the dialog opens; only when the user confirms are
    ''' lp and pc reset and Print started, after which PrintDocument keeps calling
    ''' printDoc_PrintPage for as long as it sets HasMorePages.
    ''' </summary>
    Private Sub printGrid()
        ' Designated printing routine - datatable printed on landscape sheets.

        Dim printDoc As New PrintDocument
        printDoc.DefaultPageSettings.Landscape = True
        printDoc.DocumentName = Me.Title
        AddHandler printDoc.PrintPage, AddressOf Me.printDoc_PrintPage

        Dim d As New Windows.Forms.PrintDialog
        d.Document = printDoc

        Dim result As Windows.Forms.DialogResult = d.ShowDialog()

        If (result = Windows.Forms.DialogResult.OK) Then
            lp = 0
            pc = 0

            printDoc.Print()
        End If
    End Sub

    ''' <summary>
    ''' Draws one page: the account name and page title, a divider, a header line of the visible
    ''' column names, then data rows starting at row lp, each followed by a blank line, and finally
    ''' a footer line with the page number, the print time and the user name. Any exception is
    ''' logged and ends that page.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)


        Try
            Dim font As New Font("Times New Roman", 14, System.Drawing.FontStyle.Bold)
            Dim font2 As New Font("Arial", 10)
            Dim font3 As New System.Drawing.Font("Arial", 7)

            Dim linesPerPage As Single = 0
            Dim yPos As Single = 0
            Dim leftMargin As Single = e.MarginBounds.Left
            Dim topMargin As Single = e.MarginBounds.Top
            Dim colWidth As Integer
            Dim numColsPerSheet As Single
            Dim j As Integer
            Dim i As Integer
            Dim totcol As Integer


            ' lineHeight (7 pt font) sets the spacing of data rows and the column header;
            ' headerHeight (10 pt font) sets the spacing under the title lines.
            Dim lineHeight As Single = font3.GetHeight(e.Graphics)
            Dim headerHeight As Single = font2.GetHeight(e.Graphics)

            ' print contractor heading
            e.Graphics.DrawString(My.Settings.AccountName, font, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin += headerHeight
            topMargin += headerHeight
            e.Graphics.DrawString(Me.Title, font2, System.Drawing.Brushes.Black, leftMargin, topMargin)
            topMargin += headerHeight
            topMargin += lineHeight
            ' draw divider line
            Dim p1 As New System.Drawing.Point(e.MarginBounds.Left, topMargin)
            Dim p2 As New System.Drawing.Point(e.MarginBounds.Right, topMargin)
            e.Graphics.DrawLine(Pens.Black, p1, p2)
            topMargin += lineHeight

            ' The printable width is split evenly across the visible columns. For example,
            ' landscape letter paper with the default one-inch margins gives a width of 900
            ' hundredths of an inch; 13 visible columns give 900 / 13 = 69.2, which the Integer
            ' assignment below rounds to 69.
            colWidth = e.MarginBounds.Right - e.MarginBounds.Left 'page with both heading and data.
            'count columns to be printed
            For i = 0 To dtRecords.Columns.Count - 1
                If dtRecords.Columns.Item(i).ColumnMapping = System.Data.MappingType.Hidden Then Continue For
                totcol += 1
            Next i
            colWidth = colWidth / totcol
            For i = 0 To dtRecords.Columns.Count - 1
                If dtRecords.Columns.Item(i).ColumnMapping = System.Data.MappingType.Hidden Then Continue For
                e.Graphics.DrawString(dtRecords.Columns.Item(i).ColumnName.ToString, font3, System.Drawing.Brushes.Black, leftMargin, topMargin)
                leftMargin += colWidth
            Next i

            topMargin += headerHeight
            leftMargin = e.MarginBounds.Left

            Dim myRect As RectangleF
            Dim sf As New System.Drawing.StringFormat()

            'line counter - counts the lines saved to the print sheet
            linesPerPage = CInt((e.MarginBounds.Bottom - 25 - topMargin) / (lineHeight + lineHeight))
            j = 0
            While (j < linesPerPage)
                ' The last page stops as soon as every row has been printed, leaving the rest of
                ' the page blank.
                If lp = dtRecords.Rows.Count Then Exit While

                For i = 0 To dtRecords.Columns.Count - 1
                    If dtRecords.Columns.Item(i).ColumnMapping = System.Data.MappingType.Hidden Then Continue For
                    myRect = New RectangleF(leftMargin, topMargin, colWidth, lineHeight)

                    If i < dtRecords.Columns.Count - 1 Then
                        sf.Trimming = StringTrimming.EllipsisCharacter
                    Else
                        'no trim for last column
                        sf.Trimming = StringTrimming.None
                    End If

                    ' Item(i) uses the table column index, the same index the header loop walks,
                    ' so each value lands under its own header.
                    e.Graphics.DrawString(dtRecords.Rows(lp).Item(i).ToString, font3, System.Drawing.Brushes.Black, myRect, sf)

                    leftMargin += colWidth
                Next
                topMargin += lineHeight
                topMargin += lineHeight
                leftMargin = e.MarginBounds.Left
                j += 1
                lp += 1
            End While

            ' HasMorePages makes PrintDocument call this handler again, and printing resumes at
            ' the row that lp now holds.
            If lp < dtRecords.Rows.Count Then
                e.HasMorePages = True
            Else
                e.HasMorePages = False
            End If

            'footer
            'line
            p1 = New System.Drawing.Point(e.MarginBounds.Left, e.MarginBounds.Bottom - 15)
            p2 = New System.Drawing.Point(e.MarginBounds.Right, e.MarginBounds.Bottom - 15)
            e.Graphics.DrawLine(Pens.Black, p1, p2)
            ' pc is incremented before it is drawn, so after the reset in printGrid the first page
            ' is numbered 1.
            pc += 1
            'page number
            e.Graphics.DrawString("Page: " + pc.ToString, font3, System.Drawing.Brushes.Black, e.MarginBounds.Right - 50, _
                                  e.MarginBounds.Bottom)
            'footer line 1 page left
            e.Graphics.DrawString(" Date Printed: " + Now() + "  Printed by: " + My.Settings.UserName, font3, System.Drawing.Brushes.Black, _
                                   e.MarginBounds.Left, e.MarginBounds.Bottom)
            ' New fonts and a new StringFormat are created on every page, so each page disposes
            ' its own.
            font.Dispose()
            font2.Dispose()
            font3.Dispose()
            sf.Dispose()
        Catch myError As Exception
            Dim myMsgHeader As String = Me.Title & " , Error  - unable to print transactions  "
            ErrorMsgWrite.WriteMsg(myMsgHeader, myError.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Defines the 19 table columns, hides six of them (Class and the five ID columns that validate
    ''' fills for the save), then sets up dgv1 with 13 explicitly created columns. Because
    ''' AutoGenerateColumns is off, only those 13 appear in the grid, and in a different order from
    ''' the table, with Category first.
    ''' </summary>
    Private Sub tableSchema()
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim nullSelection As Integer



        ' The column order is relied on elsewhere. The CSV imports pass LoadDataRow an array of 11
        ' values that fill ItemNumber, Description, Description2, StockUnit, UnitDescription,
        ' Category, Material, Level, BuildBuy, ReOrderLevel and ReOrderQty by position, and the
        ' full template adds ParentItem and ChildQty. Print and template export follow the same
        ' order. Inserting or moving a column shifts every
        ' imported field. ItemNumber is unique, so adding a second row with the same number throws
        ' unless BeginLoadData has suspended constraints.
        Try

            ' define columns
            dtRecords.Columns.Add("ItemNumber", GetType(System.String)).Unique = True
            dtRecords.Columns.Add("Description", GetType(System.String))
            dtRecords.Columns.Add("Description2", GetType(System.String))
            dtRecords.Columns.Add("StockUnit", GetType(System.String))
            dtRecords.Columns.Add("UnitDescription", GetType(System.String))
            dtRecords.Columns.Add("Category", GetType(System.String))
            dtRecords.Columns.Add("Material", GetType(System.String))
            dtRecords.Columns.Add("Level", GetType(System.String))
            dtRecords.Columns.Add("BuildBuy", GetType(System.String))
            dtRecords.Columns.Add("ReOrderLevel", GetType(System.String))
            dtRecords.Columns.Add("ReOrderQty", GetType(System.String))
            dtRecords.Columns.Add("ParentItem", GetType(System.String))
            dtRecords.Columns.Add("ChildQty", GetType(System.String))
            dtRecords.Columns.Add("LevelsID", GetType(System.Int32))
            dtRecords.Columns.Add("Class", GetType(System.String))
            dtRecords.Columns.Add("ItemClassID", GetType(System.Int32))
            dtRecords.Columns.Add("ItemTypeID", GetType(System.Int32))
            dtRecords.Columns.Add("ItemMaterialID", GetType(System.Int32))
            dtRecords.Columns.Add("BuildBuyID", GetType(System.Int32))


            ' Hidden columns stay in the table and are sent with it to the import service, but the
            ' print loop and the template export skip them.
            dtRecords.Columns("LevelsID").ColumnMapping = MappingType.Hidden
            dtRecords.Columns("ItemMaterialID").ColumnMapping = MappingType.Hidden
            dtRecords.Columns("ItemClassID").ColumnMapping = MappingType.Hidden
            dtRecords.Columns("ItemTypeID").ColumnMapping = MappingType.Hidden
            dtRecords.Columns("BuildBuyID").ColumnMapping = MappingType.Hidden
            dtRecords.Columns("Class").ColumnMapping = MappingType.Hidden


            ' EditOnEnter opens a cell editor as soon as the cell is entered; AllowUserToAddRows
            ' adds a blank entry row at the bottom, which dataGridView1_DefaultValuesNeeded
            ' pre-fills and which is included in dgv1.Rows.Count.
            With dgv1
                .EditMode = Windows.Forms.DataGridViewEditMode.EditOnEnter
                .BorderStyle = Windows.Forms.BorderStyle.None
                .SelectionMode = Windows.Forms.DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = True
                .ScrollBars = Windows.Forms.ScrollBars.Both
                .AllowUserToDeleteRows = False
                .RowsDefaultCellStyle.BackColor = System.Drawing.Color.White
                .AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.Color.AliceBlue
                .AlternatingRowsDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                .BackgroundColor = System.Drawing.SystemColors.Window
                .ForeColor = System.Drawing.Color.Black
                .DefaultCellStyle.SelectionForeColor = System.Drawing.Color.Black
                .DefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
                .AutoGenerateColumns = False
                .ReadOnly = False
                .RowHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                .RowHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver
                .RowHeadersDefaultCellStyle.SelectionBackColor = System.Drawing.Color.LightBlue
                .ColumnHeadersDefaultCellStyle.ForeColor = System.Drawing.Color.Black
                .ColumnHeadersDefaultCellStyle.BackColor = System.Drawing.Color.Silver


                ' Combo columns with DisplayStyle Nothing look like plain text until edited. Their
                ' item lists are copied from the cache only here, so btnRefresh, which reloads the
                ' attributes but does not rebuild the schema, leaves these lists as they were.
                Dim cmbColumn5 As New Windows.Forms.DataGridViewComboBoxColumn
                cmbColumn5.DisplayStyle = Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
                cmbColumn5.DataPropertyName = "Category"
                cmbColumn5.Name = "Category"
                cmbColumn5.HeaderText = "Category"
                'add attributes to data combo box
                For i = 0 To dsAttributesCache.Tables(0).Rows.Count - 1
                    cmbColumn5.Items.Add(dsAttributesCache.Tables(0).Rows(i).Item("ItemType"))
                Next i
                cmbColumn5.Width = 95
                .Columns.Add(cmbColumn5)

                Dim txtColumn2 = New Windows.Forms.DataGridViewTextBoxColumn
                txtColumn2.DataPropertyName = "ItemNumber"
                txtColumn2.Name = "ItemNumber"
                txtColumn2.HeaderText = "ItemNumber"
                txtColumn2.Width = 95
                .Columns.Add(txtColumn2)

                Dim txtColumn3 = New Windows.Forms.DataGridViewTextBoxColumn
                txtColumn3.DataPropertyName = "Description"
                txtColumn3.Name = "Description"
                txtColumn3.HeaderText = "Description"
                txtColumn3.Width = 105
                .Columns.Add(txtColumn3)

                Dim txtColumn11 = New Windows.Forms.DataGridViewTextBoxColumn
                txtColumn11.DataPropertyName = "Description2"
                txtColumn11.Name = "Description2"
                txtColumn11.HeaderText = "Description2"
                txtColumn11.Width = 75
                .Columns.Add(txtColumn11)

                Dim txtColumn10 = New Windows.Forms.DataGridViewTextBoxColumn
                txtColumn10.DataPropertyName = "StockUnit"
                txtColumn10.Name = "StockUnit"
                txtColumn10.HeaderText = "StockUnit"
                txtColumn10.Width = 75
                .Columns.Add(txtColumn10)

                Dim txtColumn4 = New Windows.Forms.DataGridViewTextBoxColumn
                txtColumn4.DataPropertyName = "UnitDescription"
                txtColumn4.Name = "UnitDescription"
                txtColumn4.HeaderText = "Unit Desc"
                txtColumn4.Width = 95
                .Columns.Add(txtColumn4)

                Dim cmbColumn1 As New Windows.Forms.DataGridViewComboBoxColumn
                cmbColumn1.DisplayStyle = Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
                cmbColumn1.DataPropertyName = "Material"
                cmbColumn1.Name = "Material"
                cmbColumn1.HeaderText = "Material"
                'add attributes to data combo box

                For i = 0 To dsAttributesCache.Tables(2).Rows.Count - 1
                    cmbColumn1.Items.Add(dsAttributesCache.Tables(2).Rows(i).Item("ItemMaterial"))
                Next i

                cmbColumn1.Width = 95
                .Columns.Add(cmbColumn1)

                'level - id to display
                Dim cmbcolumn As New Windows.Forms.DataGridViewComboBoxColumn
                cmbcolumn.DataPropertyName = "Level"
                cmbcolumn.Name = "Level"
                cmbcolumn.DisplayStyle = Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
                cmbcolumn.ReadOnly = False
                cmbcolumn.HeaderText = "Level"
                cmbcolumn.Width = 85
                For k = 0 To dsAttributesCache.Tables(6).Rows.Count - 1
                    cmbcolumn.Items.Add(dsAttributesCache.Tables(6).Rows(k).Item("Levels"))
                Next k
                .Columns.Add(cmbcolumn)

                ' A fixed two-entry list; validate maps "Build" to BuildBuyID 0 and "Buy" to 1,
                ' and fills a blank from cmbBuildBuy's text and SelectedIndex.
                Dim cmbcolB As New Windows.Forms.DataGridViewComboBoxColumn
                cmbcolB.DataPropertyName = "BuildBuy"
                cmbcolB.ReadOnly = False
                cmbcolB.Name = "BuildBuy"
                cmbcolB.HeaderText = "BuildBuy"
                cmbcolB.FillWeight = 75
                cmbcolB.Items.Add("Build")
                cmbcolB.Items.Add("Buy")
                cmbcolB.DisplayStyle = Windows.Forms.DataGridViewComboBoxDisplayStyle.Nothing
                .Columns.Add(cmbcolB)

                Dim txtColumn6 = New Windows.Forms.DataGridViewTextBoxColumn
                txtColumn6.DataPropertyName = "ReOrderLevel"
                txtColumn6.Name = "ReOrderLevel"
                txtColumn6.HeaderText = "ReOrderLevel"
                txtColumn6.Width = 85
                .Columns.Add(txtColumn6)

                Dim txtColumn5 = New Windows.Forms.DataGridViewTextBoxColumn
                txtColumn5.DataPropertyName = "ReOrderQty"
                txtColumn5.Name = "ReOrderQty"
                txtColumn5.HeaderText = "ReOrderQty"
                txtColumn5.Width = 85
                .Columns.Add(txtColumn5)

                Dim txtColumn7 = New Windows.Forms.DataGridViewTextBoxColumn
                txtColumn7.DataPropertyName = "ParentItem"
                txtColumn7.Name = "ParentItem"
                txtColumn7.HeaderText = "ParentItem"
                txtColumn7.Width = 95
                .Columns.Add(txtColumn7)

                Dim txtColumn8 = New Windows.Forms.DataGridViewTextBoxColumn
                txtColumn8.DataPropertyName = "ChildQty"
                txtColumn8.Name = "ChildQty"
                txtColumn8.HeaderText = "ChildQty"
                txtColumn8.Width = 75
                .Columns.Add(txtColumn8)

                ' The grid binds to the BindingSource, not straight to the table, so validate can
                ' commit pending edits through binding.EndEdit.
                binding.DataSource = Me.dtRecords
                dgv1.DataSource = Me.binding

            End With
            ' Run against the freshly built, empty table, this shows zero errors and "Row 0 of 0"
            ' until readData loads the preview.
            setCaptionText()
        Catch myerror As Exception
            Dim myMsgHeader As String = Me.Title & " , Error  - unable to set table schema details."
            ErrorMsgWrite.WriteMsg(myMsgHeader, myerror.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Fills dsAttributesCache from the local file when it exists and from the remote service
    ''' otherwise, falling back to the service when reading the file fails. It then loads the
    ''' category, material and level default combo boxes in cache row order, which the SelectedIndex
    ''' lookups in validate and NewItemEntry depend on, and restores the last category and material
    ''' choices.
    ''' </summary>
    Private Sub loadAttributes()

        ' load inventory attribute values from xml file into comboBoxes
        Dim categoryDefault As RegistryKey
        Dim materialDefault As RegistryKey

        'load item class, category, material, build buy and levels attributes into datasets
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        'load cache from file
        dsAttributesCache.Clear()
        dsAttributesCache.Tables.Clear()
        Dim i As Integer
        Dim k As Integer
        Dim z As Integer

        Try
            ' The file is written with its schema by getItemValueRangesDB or resetValueRangesDB,
            ' so after the first successful service call the page loads from the file without
            ' contacting the service.
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\" & "inv_attributes.xml") Then
                dsAttributesCache.ReadXml(My.Application.Info.DirectoryPath & "\" & "inv_attributes.xml")
            Else
                getItemValueRangesDB()
            End If
        Catch myerror As Exception
            Dim myMsgHeader As String = Me.Title & " , Error  - unable to read attributes file  "
            ErrorMsgWrite.WriteMsg(myMsgHeader, myerror.Message, True)
            getItemValueRangesDB()
        End Try


        'Set Initial invidual values

        'category
        cmbCat.Items.Clear()
        For k = 0 To dsAttributesCache.Tables(0).Rows.Count - 1
            cmbCat.Items.Add(dsAttributesCache.Tables(0).Rows(k).Item("ItemType"))
        Next k

        Try
            ' Reads the same per-user key, named after this page, that saveIndexes writes. The
            ' saved value is a string index converted on assignment; "-1", stored when nothing was
            ' selected, and a missing key both end on the first item through the check below.
            ' Registry errors are swallowed.
            categoryDefault = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
            If Not categoryDefault Is Nothing Then
                Dim savedType As Object = categoryDefault.GetValue("ty", 0)
                categoryDefault.Close()
                cmbCat.SelectedIndex = savedType
            End If
            If cmbCat.SelectedIndex < 0 Then
                cmbCat.SelectedIndex = 0
            End If

        Catch
        End Try

        'material
        cmbMaterial.Items.Clear()
        For z = 0 To dsAttributesCache.Tables(2).Rows.Count - 1
            cmbMaterial.Items.Add(dsAttributesCache.Tables(2).Rows(z).Item("ItemMaterial"))
        Next z

        Try
            ' Same key and the same fallback as the category above, using the "mat" value.
            materialDefault = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, False)
            If Not materialDefault Is Nothing Then
                Dim savedMaterial As Object = materialDefault.GetValue("mat", 0)
                materialDefault.Close()
                cmbMaterial.SelectedIndex = savedMaterial
            End If
            If cmbMaterial.SelectedIndex < 0 Then
                cmbMaterial.SelectedIndex = 0
            End If
        Catch
        End Try


        'get assembly level values
        cmbBMLevels.Items.Clear()
        For i = 0 To dsAttributesCache.Tables(6).Rows.Count - 1
            cmbBMLevels.Items.Add(dsAttributesCache.Tables(6).Rows(i).Item("Levels"))
        Next i
        ' The default level is the second row of the level table, not a saved choice, so the level
        ' table needs at least two rows.
        cmbBMLevels.SelectedIndex = 1

    End Sub

    ''' <summary>
    ''' Replaces the cache with a copy of the DataSet returned by the remote administration service
    ''' and writes it to the local file with its schema. A failed write is logged but the cache
    ''' still holds the service data; a failed service call is logged and leaves whatever the cache
    ''' held before.
    ''' </summary>
    Private Sub getItemValueRangesDB()
        'retrieve inv attributes from db and save to an xml file.
        'file stores attributes for inv item records.

        Try

            dsAttributesCache.Clear()
            Dim srvAdmin As Iadministration = Activator.GetObject(GetType(Iadministration), locationURI)
            dsAttributesCache = srvAdmin.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy

            'save local attibutes file.
            Try
                dsAttributesCache.WriteXml(My.Application.Info.DirectoryPath & "\" & "inv_attributes.xml", XmlWriteMode.WriteSchema)
            Catch ex As Exception
                ErrorMsgWrite.WriteMsg("Refresh , Error  - unable to save attributes locally  ", ex.Message, True)
            End Try

        Catch myerror As System.Exception
            ErrorMsgWrite.WriteMsg("Refresh , Error  - unable to load attributes", myerror.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Reloads the preview that saveData wrote on the last unload into the table's existing
    ''' columns, from a file named after this page in the application folder; a missing file leaves
    ''' the table empty.
    ''' </summary>
    Private Sub readData()
        'reads local items file for import records
        Try
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\" & Me.Name & ".xml") Then
                dtRecords.ReadXml(My.Application.Info.DirectoryPath & "\" & Me.Name & ".xml")
                setCaptionText()
            End If
        Catch myerror As Exception
            Dim myMsgHeader As String = Me.Title & ", Error  - unable to read saved preview file"
            ErrorMsgWrite.WriteMsg(myMsgHeader, myerror.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' resetValueRangesDB writes a fresh attributes file from the service, and loadAttributes then
    ''' reads that file, so the default combo boxes pick up the new values. The grid's combo columns
    ''' built in tableSchema keep their old lists.
    ''' </summary>
    Private Sub btnRefresh_Click(sender As System.Object, e As System.EventArgs)

        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        resetValueRangesDB()
        loadAttributes()
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Uses its own DataSet, so the cache changes only when loadAttributes reads the rewritten file
    ''' back. It returns False only when the service call fails; a failed file write is logged and
    ''' True is still returned, and btnRefresh ignores the result either way.
    ''' </summary>
    Private Function resetValueRangesDB() As Boolean
        'refresh local attributes file with those stored in the database
        'file stores attributes for inv item records.
        Try
            Dim srvAdmin As Iadministration = Activator.GetObject(GetType(Iadministration), locationURI)

            Dim dsAttributes As New DataSet
            dsAttributes = srvAdmin.loadItemTypeClass(My.Settings.UserID, m_UserS).Copy

            'save local attibutes file.
            Try
                dsAttributes.WriteXml(My.Application.Info.DirectoryPath & "\" & "inv_attributes.xml", XmlWriteMode.WriteSchema)
            Catch ex As Exception
                ErrorMsgWrite.WriteMsg("Refresh , Error  - unable to save attributes locally  ", ex.Message, True)
            End Try

        Catch myerror As System.Exception
            ErrorMsgWrite.WriteMsg("Refresh , Error  - unable to load attributes", myerror.Message, True)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Row numbers are 1-based and checked against dgv1.Rows.Count, which includes the blank entry
    ''' row; with 10 records, for example, "11" is accepted and selects the entry row, while "12"
    ''' does nothing.
    ''' </summary>
    Private Sub btnFind_Click(sender As System.Object, e As System.EventArgs)
        'go to selected row number
        If Not WholeNumber.valid(txtCurrentRow.Text) Then Exit Sub

        Dim rowNumber As Integer = txtCurrentRow.Text
        If rowNumber > dgv1.Rows.Count Then Exit Sub
        dgv1.FirstDisplayedScrollingRowIndex = rowNumber - 1
        dgv1.CurrentCell = dgv1.Rows(rowNumber - 1).Cells(0)
        setCaptionText()
    End Sub

    ''' <summary>
    ''' Rebuilds every counter from scratch from the rows' column errors. "Error lines" counts each
    ''' row with any error once, but only five columns have their own totals, so a row whose only
    ''' error is on StockUnit, ReOrderQty, ReOrderLevel, ParentItem or ChildQty adds 1 to the error
    ''' lines and 0 to every column total.
    ''' </summary>
    Private Sub setCaptionText()
        Dim i As Integer
        Dim rowNo As Integer

        Try
            i = 0
            rowNo = 0
            MatError = 0
            categoryError = 0
            bmError = 0
            bbError = 0
            itemError = 0


            lblEmailStatus.Text = "Status: New"

            For i = 0 To dtRecords.Rows.Count - 1
                If dtRecords.Rows(i).HasErrors Then
                    rowNo += 1
                    ' GetColumnError returns an empty string when there is no message, so the > ""
                    ' comparison is true for any non-empty message.
                    If dtRecords.Rows(i).GetColumnError("Category") > "" Then
                        categoryError += 1
                    End If

                    If dtRecords.Rows(i).GetColumnError("Material") > "" Then
                        MatError += 1
                    End If

                    If dtRecords.Rows(i).GetColumnError("Level") > "" Then
                        bmError += 1
                    End If

                    If dtRecords.Rows(i).GetColumnError("BuildBuy") > "" Then
                        bbError += 1
                    End If

                    If dtRecords.Rows(i).GetColumnError("ItemNumber") > "" Then
                        itemError += 1
                    End If

                End If
            Next i

            txtCaptionErrors.Text = "Error lines:  " & rowNo.ToString & _
                                            "   Column Errors - ItemNumber: " & itemError.ToString & _
                                          "   Category Errors: " & categoryError.ToString & _
                                          "   Material Errors: " & MatError.ToString & _
                                          "   Bom (level) Errors: " & bmError.ToString & _
                                          "   BuildBuy Errors: " & bbError.ToString

            ' Uses the selected grid row, so with nothing selected the label shows "Row 0 of n".
            ' The index follows the grid's current sort order while the total comes from the
            ' table.
            i = -1
            If dgv1.SelectedRows.Count > 0 Then i = dgv1.SelectedRows(0).Index

            lblRow.Text = "Row " & (i + 1).ToString & " of " & dtRecords.Rows.Count.ToString
            txtCurrentRow.Text = (i + 1).ToString

        Catch myError As Exception
            Dim myMsgHeader As String = Me.Title & "   Error - unable to read errors "
            ErrorMsgWrite.WriteMsg(myMsgHeader, myError.Message, True)
        End Try

    End Sub


    ''' <summary>
    ''' Each import menu picks a layout for selectfile: "csvBasic" is ItemNumber,Description;
    ''' "csvStockUnit" adds StockUnit and UnitDescription; "csvDesc2" adds Description2; "csv" is
    ''' the full 13-field template.
    ''' </summary>
    Private Sub mnuImportItemNo_Desc_Click(sender As System.Object, e As System.EventArgs)
        selectfile("csvBasic")

    End Sub

    Private Sub mnuImportItemNo_Desc_SKU_Click(sender As System.Object, e As System.EventArgs)
        selectfile("csvStockUnit")
    End Sub
    Private Sub mnuImportItemNo_Desc_Desc2_Click(sender As System.Object, e As System.EventArgs)

        selectfile("csvDesc2")

    End Sub
    Private Sub mnuFullTemplate_Click(sender As System.Object, e As System.EventArgs)
        selectfile("csv")

    End Sub

    Private Sub mnuImport_Excel_Click(sender As System.Object, e As System.EventArgs)

        ' The Excel query reads the sheet by name, so without a name there is nothing to select.
        If txtWorkSheetName.Text = "" Then
            System.Windows.Forms.MessageBox.Show("Worksheet name must be specified", "Excel Import", System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Exit Sub

        End If
        selectfile("xls")
    End Sub

    ''' <summary>
    ''' Each CSV branch reads the whole file, matches every line that has exactly the branch's
    ''' number of comma-separated fields, and loads those lines by position; lines with a different
    ''' field count are skipped without notice. A cancelled dialog or a caught error still reaches
    ''' validate at the end, but the early Exit Sub paths do not. Fields are split on bare commas,
    ''' so quoted fields that contain commas change the field count.
    ''' </summary>
    Private Sub selectfile(filetype As String)
        'filetype - determines filepaths pattern on vlaues required.
        Dim myMsgHeader As String
        Dim str As StreamReader
        Dim ofd As Windows.Forms.OpenFileDialog

        Dim s As String
        Dim dRow As DataRow
        Dim rows As Object()
        Dim strEx As System.Text.RegularExpressions.Match

        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        Try

            If filetype = "csvBasic" Then
                ofd = New Windows.Forms.OpenFileDialog
                ofd.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                ofd.FilterIndex = 2

                If ofd.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
                    Exit Try
                End If

                str = New StreamReader(ofd.OpenFile())

                If str Is Nothing Then
                    System.Windows.Forms.MessageBox.Show("No data loaded", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                    Exit Sub
                End If

                s = str.ReadToEnd
                str.Close()

                'create a datatable
                With dtRecords
                    .BeginLoadData()

                    ' With Multiline, $ matches only before a newline, so on Windows line endings
                    ' the last field keeps its carriage return. For "A100,Widget" followed by CR
                    ' LF, group 2 captures "Widget" plus the CR, and TrimEnd below removes it.
                    Dim content As String = "^([^,]*),([^,]*)$"

                    ' Find matches - must not be blank lines.
                    If Regex.Matches(s, content, RegexOptions.Multiline).Count = 0 Then
                        ' The same pattern runs over the whole text again in the loop; when
                        ' nothing matches, such as an empty file or one with a different field
                        ' count on every line, load mode is ended and validate is not run.
                        System.Windows.Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                        .EndLoadData()
                        Exit Sub
                    End If

                    ' Loop over each match.
                    For Each strEx In Regex.Matches(s, content, RegexOptions.Multiline)

                        ' The header line is recognised only by its exact first field
                        ' "ItemNumber"; any other first line is imported as data.
                        If Not strEx.Groups(1).Value.ToString = "ItemNumber" Then

                            ' The 11 values fill the first 11 columns in schema order:
                            ' Description2 is blank, StockUnit is 1, and the rest are blank so
                            ' validate fills them from the defaults. ParentItem and ChildQty stay
                            ' null. With no primary key defined, LoadDataRow adds a new row each
                            ' time, even when the number is already loaded.
                            rows = New Object() {strEx.Groups(1).Value.ToString, strEx.Groups(2).Value.ToString.TrimEnd, "", 1, "", "", "", "", "", "", ""}
                            dtRecords.LoadDataRow(rows, False)
                        End If

                    Next

                    ' EndLoadData turns constraints back on and throws if the loaded rows break
                    ' them, for example with a repeated ItemNumber. That exception is discarded
                    ' here and the import carries on; validate marks the repeated numbers.
                    Try
                        dtRecords.EndLoadData()
                    Catch
                    End Try
                End With

            ElseIf filetype = "csvStockUnit" Then
                ofd = New Windows.Forms.OpenFileDialog
                ofd.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                ofd.FilterIndex = 2

                If ofd.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
                    Exit Try
                End If

                str = New StreamReader(ofd.OpenFile())

                If str Is Nothing Then
                    System.Windows.Forms.MessageBox.Show("No data loaded", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                    Exit Sub
                End If

                s = str.ReadToEnd
                str.Close()

                'create a datatable
                With dtRecords
                    .BeginLoadData()

                    Dim content As String = "^([^,]*),([^,]*),([^,]*),([^,]*)$"

                    ' Find matches - must not be blank lines.
                    If Regex.Matches(s, content, RegexOptions.Multiline).Count = 0 Then
                        System.Windows.Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                        .EndLoadData()
                        Exit Sub
                    End If

                    ' Loop over each match.
                    For Each strEx In Regex.Matches(s, content, RegexOptions.Multiline)

                        If Not strEx.Groups(1).Value.ToString = "ItemNumber" Then

                            ' Group 3 goes to StockUnit and group 4 to UnitDescription, both
                            ' trimmed; Description2 is left blank.
                            rows = New Object() {strEx.Groups(1).Value.ToString, strEx.Groups(2).Value.ToString.TrimEnd, "", strEx.Groups(3).Value.ToString.TrimEnd, strEx.Groups(4).Value.ToString.TrimEnd, "", "", "", "", "", ""}
                            dtRecords.LoadDataRow(rows, False)
                        End If

                    Next

                    Try
                        dtRecords.EndLoadData()
                    Catch
                    End Try
                End With

            ElseIf filetype = "csvDesc2" Then

                ofd = New Windows.Forms.OpenFileDialog
                ofd.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                ofd.FilterIndex = 2

                If ofd.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
                    Exit Try
                End If

                str = New StreamReader(ofd.OpenFile())
                If str Is Nothing Then
                    System.Windows.Forms.MessageBox.Show("No data loaded", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                    Exit Sub
                End If

                s = str.ReadToEnd
                str.Close()

                'create a datatable
                With dtRecords
                    .BeginLoadData()

                    Dim content As String = "^([^,]*),([^,]*),([^,]*)$"

                    ' Find matches - must not be blank lines.
                    If Regex.Matches(s, content, RegexOptions.Multiline).Count = 0 Then
                        System.Windows.Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                        .EndLoadData()
                        Exit Sub
                    End If

                    ' Loop over each match.
                    For Each strEx In Regex.Matches(s, content, RegexOptions.Multiline)

                        If Not strEx.Groups(1).Value.ToString = "ItemNumber" Then

                            ' Group 3 goes to Description2, and StockUnit is fixed at 1 as in the
                            ' basic layout.
                            rows = New Object() {strEx.Groups(1).Value.ToString, strEx.Groups(2).Value.ToString.TrimEnd, strEx.Groups(3).Value.ToString.TrimEnd, 1, "", "", "", "", "", "", ""}
                            dtRecords.LoadDataRow(rows, False)

                        End If
                    Next

                    Try
                        dtRecords.EndLoadData()
                    Catch
                    End Try
                End With

            ElseIf filetype = "csv" Then
                'import from template datafile
                ofd = New Windows.Forms.OpenFileDialog
                ofd.Filter = "All files (*.*)|*.*|csv files (*.csv)|*.csv"
                ofd.FilterIndex = 2

                If ofd.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
                    Exit Try
                End If

                str = New StreamReader(ofd.OpenFile())
                If str Is Nothing Then
                    System.Windows.Forms.MessageBox.Show("No data loaded", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                    Exit Sub
                End If

                s = str.ReadToEnd
                str.Close()

                'create a datatable
                With dtRecords

                    ' The pattern below needs exactly 13 fields per line with a non-empty first
                    ' field, matching the 13 non-hidden columns the Excel template exports. All
                    ' 13 groups are copied into the row, including ParentItem and ChildQty.
                    .BeginLoadData()

                    ' Escape sequence describing the match condition.
                    ' Each group will be separated by a comma.
                    '
                    Dim content As String = _
                      "^([^,]+),([^,]*),([^,]*),([^,]*),([^,]*),([^,]*),([^,]*),([^,]*),([^,]*),([^,]*),([^,]*),([^,]*),([^,]*)$"

                    ' Find matches - must not be blank lines.
                    'imports data only if top line = list format
                    If Regex.Matches(s, content, RegexOptions.Multiline).Count = 0 Then
                        System.Windows.Forms.MessageBox.Show("Data not selected - verify import file matches required columns ", "Import CSV", System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                        .EndLoadData()
                        Exit Sub
                    End If

                    ' Loop over each match.
                    For Each strEx In Regex.Matches(s, content, RegexOptions.Multiline)

                        ' The template header line is detected by its second field being
                        ' "Description", not by its first.
                        If Not strEx.Groups(2).Value.ToString = "Description" Then

                            ' The 13 groups fill the columns in table order, ItemNumber through
                            ' ChildQty, so a template whose columns are rearranged loads values
                            ' into the wrong columns.
                            rows = New Object() {strEx.Groups(1).Value.ToString, strEx.Groups(2).Value.ToString.TrimEnd, strEx.Groups(3).Value.TrimEnd, strEx.Groups(4).Value.TrimEnd, strEx.Groups(5).Value.TrimEnd, strEx.Groups(6).Value.TrimEnd, strEx.Groups(7).Value.TrimEnd, strEx.Groups(8).Value.TrimEnd, strEx.Groups(9).Value.TrimEnd, strEx.Groups(10).Value.TrimEnd, strEx.Groups(11).Value.TrimEnd, strEx.Groups(12).Value.TrimEnd, strEx.Groups(13).Value.TrimEnd}

                            dtRecords.LoadDataRow(rows, False)
                        End If

                    Next


                    Try

                        dtRecords.EndLoadData()
                    Catch
                    End Try
                End With

            ElseIf filetype = "xls" Then

                'excel load
                Dim openf1 As Windows.Forms.OpenFileDialog
                openf1 = New Windows.Forms.OpenFileDialog
                openf1.Filter = "All files (*.*)|*.*|Excel files (*.xls)|*.xls"
                openf1.FilterIndex = 2

                If openf1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                    ' Jet 4.0 with Excel 8.0 reads .xls workbooks; HDR=YES takes the first sheet
                    ' row as column names, and MAXSCANROWS=16 limits the rows sampled to guess
                    ' each column's type.
                    Dim connectionstring As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & openf1.FileName & ";Extended Properties=""Excel 8.0;HDR=YES;MAXSCANROWS=16;"";"
                    Dim conn As New System.Data.OleDb.OleDbConnection(connectionstring)
                    ' Any closing bracket is stripped from the sheet name so it cannot end the
                    ' bracketed name early, and "$" addresses the whole sheet; for example "Items"
                    ' becomes [Items$]. Fill matches result columns to dtRecords columns by name,
                    ' so the sheet's headers need to match the table's column names.
                    Dim adapter As New System.Data.OleDb.OleDbDataAdapter("Select * from [" & txtWorkSheetName.Text.Replace("]", "") & "$]", connectionstring)
                    conn.Open()
                    Try
                        adapter.Fill(dtRecords)
                    Finally
                        conn.Close()
                    End Try

                End If
            End If

        Catch myerror As Exception
            myMsgHeader = "Unable to read file. Check if used by another application. "
            ErrorMsgWrite.WriteMsg(myMsgHeader, myerror.Message.ToString, True)
        End Try

        'check data ranges
        validate()
    End Sub

    Private Sub btnValidateAll_Click(sender As System.Object, e As System.EventArgs)
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        validate()
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Returns False only when a default combo box is unset or an exception is caught, and True
    ''' even when rows have errors, so callers must check dtRecords.HasErrors. For each row it
    ''' replaces nulls and blanks with defaults, resolves category, material, build/buy and level to
    ''' IDs, checks the parent item and item number through the remote item index (up to two calls
    ''' per row), and checks the numeric fields.
    ''' </summary>
    Private Function validate() As Boolean
        Dim dr As DataRow     'to verify item number
        Dim dts As DataTable     'to verify item number
        Dim dvCategory As DataView
        Dim ctr As Integer     'category

        Dim dvMaterial As DataView  'mat
        Dim mty As Integer

        Dim ctrlevel As Integer
        Dim strLevel As String
        Dim levelID As Integer

        Dim strDefaultcat As String
        Dim catID As Integer
        Dim strDefaultClass As String
        Dim clyID As Integer
        Dim strDefaultItmMat As String
        Dim itmmatID As Integer
        Dim srvItemIndex As IitemIndex

        MatError = 0
        categoryError = 0
        bmError = 0
        bbError = 0

        Try

            ' Commits a cell still being edited in the grid so its value is checked along with the
            ' rest of the row.
            binding.EndEdit()

            If cmbCat.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Default item category must be specified", Title, System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Return False
            End If

            If cmbMaterial.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Default item material code must be specified", Title, System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Return False
            End If

            Dim bl01 As Boolean
            Dim currentID As Integer
            Dim currentDL As DrawLog
            Dim nextID As Integer

            'set defaults
            ' DB I/V  current default vlaues for category, material and assembly level
            ' Default item = defaults set in /DB I/V form for user convenience in data entry.

            strDefaultcat = dsAttributesCache.Tables(0).Rows(cmbCat.SelectedIndex).Item("ItemType")
            ' The default category row is taken by the combo's SelectedIndex, which lines up with
            ' Tables(0) only because loadAttributes added the items in row order.
            catID = dsAttributesCache.Tables(0).Rows(cmbCat.SelectedIndex).Item("ItemTypeID")

            ' Find on a view sorted by ItemType looks up one exact key and returns a position in
            ' the view, not in the table, so the matching ID is read through dvCategory(index).
            ' Table comparisons are case-insensitive by default, so "widget" matches "Widget"
            ' while the cell keeps the text as typed.
            dvCategory = New DataView(Me.dsAttributesCache.Tables(0))
            dvCategory.Sort = "ItemType"
            strDefaultClass = dsAttributesCache.Tables(1).Rows(0).Item("ItemClass")
            clyID = 1

            strDefaultItmMat = dsAttributesCache.Tables(2).Rows(cmbMaterial.SelectedIndex).Item("ItemMaterial")
            itmmatID = dsAttributesCache.Tables(2).Rows(cmbMaterial.SelectedIndex).Item("ItemMaterialID")
            dvMaterial = New DataView(Me.dsAttributesCache.Tables(2))
            dvMaterial.Sort = "ItemMaterial"

            If cmbBMLevels.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Default assembly level must be specified.", Title, System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Return False
            End If

            ' currentID is reused below as the position returned by the Find calls on the category
            ' and material views.
            currentID = cmbBMLevels.SelectedIndex
            strLevel = dsAttributesCache.Tables(6).Rows(currentID).Item("Levels")
            levelID = dsAttributesCache.Tables(6).Rows(currentID).Item("LevelsID")

            'initialize item entry
            srvItemIndex = Activator.GetObject(GetType(IitemIndex), locationURI)
            dts = New DataTable

            'update default values
            dtRecords.AcceptChanges()

            For Each dr In dtRecords.Rows

                ' Errors from the previous run are cleared so values corrected since then are no
                ' longer marked.
                dr.ClearErrors()

                ' check if values supplied for itemtype, unit, material and build buy - default if no value given
                'blank to default values
                If IsDBNull(dr.Item("Description")) Then
                    ' Nulls, from rows added in the grid, short CSV layouts or Excel cells, become
                    ' empty strings so the string comparisons below never meet DBNull.
                    dr.Item("Description") = ""
                End If

                If IsDBNull(dr.Item("Description2")) Then
                    dr.Item("Description2") = ""
                End If

                If IsDBNull(dr.Item("ItemNumber")) Then
                    dr.Item("ItemNumber") = ""
                End If

                If IsDBNull(dr.Item("StockUnit")) Then
                    dr.Item("StockUnit") = ""
                End If

                If IsDBNull(dr.Item("UnitDescription")) Then
                    dr.Item("UnitDescription") = ""
                End If

                If IsDBNull(dr.Item("Category")) Then
                    dr.Item("Category") = ""
                End If

                If IsDBNull(dr.Item("Material")) Then
                    dr.Item("Material") = ""
                End If

                If IsDBNull(dr.Item("BuildBuy")) Then
                    dr.Item("BuildBuy") = ""
                End If

                If IsDBNull(dr.Item("ParentItem")) Then
                    dr.Item("ParentItem") = ""
                End If

                If IsDBNull(dr.Item("Level")) Then
                    dr.Item("Level") = ""
                End If

                If IsDBNull(dr.Item("ReOrderLevel")) Then
                    dr.Item("ReOrderLevel") = "0"
                End If

                If IsDBNull(dr.Item("ReOrderQty")) Then
                    dr.Item("ReOrderQty") = "0"
                End If

                ' Blank reorder values become "0" and a blank StockUnit becomes "1"; for example,
                ' a basic CSV row arrives with ReOrderLevel "" and leaves this step with "0".
                If dr.Item("ReOrderQty") = "" Then
                    dr.Item("ReOrderQty") = "0"
                End If

                If dr.Item("ReOrderLevel") = "" Then
                    dr.Item("ReOrderLevel") = "0"
                End If

                If dr.Item("StockUnit") = "" Then
                    dr.Item("StockUnit") = "1"
                End If

                ' A null or blank ChildQty (a blank full-template CSV field) defaults to "1".
                If IsDBNull(dr.Item("ChildQty")) OrElse dr.Item("ChildQty") = "" Then
                    dr.Item("ChildQty") = "1"
                End If

                'item category - if blank use default category, otherwise check value is in range from DB.
                If dr.Item("Category") = "" Then
                    ' A blank category takes the default from cmbCat along with its ID; a typed
                    ' category must exist in Tables(0), otherwise the cell is marked and its
                    ' ItemTypeID is left unchanged.
                    dr.Item("Category") = strDefaultcat
                    dr.Item("ItemTypeID") = catID
                Else
                    currentID = dvCategory.Find(dr.Item("Category"))
                    If currentID < 0 Then
                        dr.SetColumnError("Category", "Category not defined")
                        categoryError += 1
                    Else
                        dr.Item("ItemTypeID") = dvCategory(currentID).Item("ItemTypeID")
                    End If
                End If

                'item material - if blank use default mat, otherwise check mat value is in range from DB
                If dr.Item("Material") = "" Then
                    ' Same rule as category, except an unknown material also sets ItemMaterialID
                    ' to 0.
                    dr.Item("Material") = strDefaultItmMat
                    dr.Item("ItemMaterialID") = itmmatID
                Else
                    currentID = dvMaterial.Find(dr.Item("Material"))
                    If currentID < 0 Then
                        dr.SetColumnError("Material", "Material not defined")
                        dr.Item("ItemMaterialID") = 0
                        MatError += 1
                    Else
                        dr.Item("ItemMaterialID") = dvMaterial(currentID).Item("ItemMaterialID")
                    End If
                End If

                'build Buy -validate
                If dr.Item("BuildBuy") = "" Then
                    ' A blank value takes cmbBuildBuy's text and uses its SelectedIndex as the ID;
                    ' only the exact texts "Build" and "Buy" map to 0 and 1, and anything else is
                    ' marked as an error.
                    dr.Item("BuildBuy") = cmbBuildBuy.Text
                    dr.Item("BuildBuyID") = cmbBuildBuy.SelectedIndex
                ElseIf dr.Item("BuildBuy") = "Build" Then
                    dr.Item("BuildBuyID") = 0
                ElseIf dr.Item("BuildBuy") = "Buy" Then
                    dr.Item("BuildBuyID") = 1
                Else
                    dr.SetColumnError("BuildBuy", "Build Buy rule not defined")
                End If

                'level  - item assembly (bom) level
                If dr.Item("Level") = "" Then
                    ' A blank level takes the default level and its ID. Only "Assembly" (0) and
                    ' "Item" (1) are accepted; anything else is marked and given LevelsID 99,
                    ' which matches neither branch of the parent check below, so that check is
                    ' skipped for the row.
                    dr.Item("Level") = strLevel
                    dr.Item("LevelsID") = levelID
                ElseIf dr.Item("Level") = "Assembly" Then
                    dr.Item("LevelsID") = 0
                ElseIf dr.Item("Level") = "Item" Then
                    dr.Item("LevelsID") = 1
                Else
                    dr.SetColumnError("Level", "Level not defined")
                    dr.Item("LevelsID") = 99
                    bmError += 1
                End If

                ' Assembly rows lose any parent. For Item rows with a parent other than
                ' themselves, the parent must exist in the database (one row returned) and be an
                ' assembly (LevelsID 0), and only then is ChildQty checked as a whole number. A
                ' parent that exists only in this preview is reported as not verified.
                If dr.Item("LevelsID") = 0 Then
                    'assembly
                    dr.Item("ParentItem") = ""

                ElseIf dr.Item("LevelsID") = 1 Then

                    If dr.Item("ParentItem") <> dr.Item("ItemNumber") And dr.Item("ParentItem") > "" Then
                        ' The previous lookup's rows are cleared, then dts is replaced by a copy
                        ' of the new result.
                        dts.Clear()
                        dts = srvItemIndex.verifyItemNumber(dr.Item("ParentItem"), My.Settings.UserID, m_UserS).Copy
                        If dts.Rows.Count = 0 Then
                            dr.SetColumnError("ParentItem", "Parent Item not verified") 'Item does not exist  add error message to current datarow
                        ElseIf dts.Rows.Count = 1 And dts.Rows(0).Item("LevelsID") > 0 Then
                            dr.SetColumnError("ParentItem", "Parent Item must be an assembly")
                        ElseIf dts.Rows.Count = 1 And dts.Rows(0).Item("LevelsID") = 0 AndAlso Not WholeNumber.valid(dr.Item("ChildQty")) Then
                            dr.SetColumnError("ChildQty", "Child qty must be a whole number")

                        End If
                    End If

                End If

                ' item number validation
                If dr.Item("ItemNumber") = "" Then
                    ' Every non-blank number is checked below three ways; each later
                    ' SetColumnError on the same column replaces the earlier message, so a number
                    ' that already exists and also contains a space shows only the white-space
                    ' message.
                    dr.SetColumnError("ItemNumber", "Number is blank")
                End If

                If dr.Item("ItemNumber") > "" Then
                    dts.Clear()
                    dts = srvItemIndex.verifyItemNumber(dr.Item("ItemNumber"), My.Settings.UserID, m_UserS).Copy
                    If dts.Rows.Count = 1 Then 'this means Number  exists
                        dr.SetColumnError("ItemNumber", "Duplicate Number") 'Item exists add error message to current datarow
                    End If

                    ' Single quotes are doubled for the filter syntax, so O'Ring becomes
                    ' 'O''Ring'. A count above 1 marks every copy of the number, and because
                    ' Select follows the table's case-insensitive default, "a1" and "A1" count as
                    ' the same number.
                    If dtRecords.Select("ItemNumber = '" & dr.Item("ItemNumber").ToString.Replace("'", "''") & "'").Length > 1 Then
                        dr.SetColumnError("ItemNumber", "Duplicate Number")
                    End If

                    If Not hasNoWhiteSpace(dr.Item("ItemNumber")) Then
                        dr.SetColumnError("ItemNumber", "White space is not permitted")
                    End If

                End If

                ' "0" is accepted directly; any other value must pass WholeNumber.valid.
                If dr.Item("ReOrderQty") <> "0" AndAlso Not WholeNumber.valid(dr.Item("ReOrderQty")) Then
                    dr.SetColumnError("ReOrderQty", "ReOrder Qty must be >=0 ")
                End If

                If dr.Item("ReOrderQty") = "" Then
                    dr.SetColumnError("ReOrderQty", "ReOrder Qty must be >=0 ")
                End If

                If dr.Item("ReOrderLevel") <> "0" AndAlso Not WholeNumber.valid(dr.Item("ReOrderLevel")) Then
                    dr.SetColumnError("ReOrderLevel", "ReOrder Level must be >=0 ")
                End If

                ' StockUnit reaches this check as "1" when it was blank, so only a non-numeric or
                ' fractional value fails.
                If Not WholeNumber.valid(dr.Item("StockUnit")) Then
                    dr.SetColumnError("StockUnit", "Value must be a whole number ")
                End If

                If dr.Item("ReOrderLevel") = "" Then
                    dr.SetColumnError("ReOrderLevel", "ReOrder Level must be >=0 ")
                End If

                ' Every validated row gets class ID 1, whatever the Class column holds.
                dr.Item("ItemClassID") = 1

            Next

        Catch myError As Exception
            Dim myMsgHeader As String = "Unable to validate preview "
            ErrorMsgWrite.WriteMsg(myMsgHeader, myError.Message.ToString, True)
            Return False

        End Try

        ' setCaptionText recounts every error total from the rows' column errors, so the counters
        ' incremented in the loop above are replaced here.
        setCaptionText()
        Return True

    End Function

    ''' <summary>
    ''' The exported header row holds the 13 visible column names in table order, which is the field
    ''' order the full-template CSV import reads by position.
    ''' </summary>
    Private Sub btnTemplateExcel_Click(sender As System.Object, e As System.EventArgs)
        ' Export dtRecords column names to an excel template.
        ' Columns mapping = hidden not exported.

        Dim copyToExcel As New pmsPrintFunctions.ExcelPrintData

        ' get column names from dtRecords
        Dim columnNames As New ArrayList
        For i As Integer = 0 To dtRecords.Columns.Count - 1
            If dtRecords.Columns.Item(i).ColumnMapping = MappingType.Hidden Then Continue For
            columnNames.Add(dtRecords.Columns.Item(i).ColumnName)
        Next i
        copyToExcel.ImportTemplate(columnNames)

    End Sub

    ''' <summary>
    ''' Sorting changes which row is selected, so the row label is refreshed.
    ''' </summary>
    Private Sub dgv1_Sorted(sender As System.Object, e As System.EventArgs) Handles dgv1.Sorted
        setCaptionText()
    End Sub

    Private Sub dgv1_Click(sender As System.Object, e As System.EventArgs) Handles dgv1.Click
        setCaptionText()

    End Sub

    Private Sub btnNext_Click(sender As System.Object, e As System.EventArgs)

        ' The move uses the current cell's row. Because Rows.Count includes the blank entry row,
        ' Next can move onto that row; with FullRowSelect, setting CurrentCell also selects the
        ' row that setCaptionText reads.
        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows(0).Index < dgv1.Rows.Count - 1 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex + 1).Cells(0)
                setCaptionText()
            End If
        End If

    End Sub
    Private Sub btnPrevious_Click(sender As System.Object, e As System.EventArgs)
        ' Mirror of btnNext_Click, stopping at the first grid row.
        If dgv1.SelectedRows.Count > 0 Then
            If dgv1.SelectedRows(0).Index > 0 Then
                dgv1.CurrentCell = dgv1.Rows(dgv1.CurrentCell.RowIndex - 1).Cells(0)
                setCaptionText()
            End If
        End If


    End Sub
    Private Sub btnClearAll_Click(sender As System.Object, e As System.EventArgs)
        ' Clears only the rows, so the columns and the grid setup stay in place; the empty table
        ' is written to the preview file on unload.
        dtRecords.Clear()
        setCaptionText()
    End Sub

    Private Sub btnRemove_Click(sender As System.Object, e As System.EventArgs)

        If dgv1.SelectedRows.Count = 0 Then Exit Sub
        ' Removing the grid row deletes its bound DataRow, and AcceptChanges then takes the
        ' deleted row out of the table so it is no longer counted or saved.
        dgv1.Rows.RemoveAt(dgv1.SelectedRows(0).Index)
        dtRecords.AcceptChanges()
        setCaptionText()

    End Sub

    Private Sub txtNewItem_Keydown(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        ' item number 
        If e.Key = Key.Escape Or e.Key = Key.Escape Or e.Key = Key.Return Then
            NewItemEntry()
            txtNewItem.Text = ""
            txtNewItem.Focus()
            e.Handled = True
        End If

    End Sub

    Private Sub btnGo_Click(sender As System.Object, e As System.EventArgs)
        NewItemEntry()
        txtNewItem.Text = ""
        txtNewItem.Focus()
    End Sub

    ''' <summary>
    ''' Adds one typed item number at the top of the table. It returns early, with a message, when
    ''' the box is empty, when the number is already in the table (ignoring case), when it contains
    ''' white space, when the remote index already has it, or when a default is unset. The row is
    ''' built from the default combo boxes and committed, and validate is not run, so it carries no
    ''' error marks.
    ''' </summary>
    Private Sub NewItemEntry()

        Dim dr As DataRow
        Dim dt As DataTable
        Dim i As Integer
        Dim srvItemIndex As IitemIndex
        Dim currentID As Integer
        Dim currentDL As DrawLog
        Dim ctrlx As Integer
        Dim nextID As Integer

        Try
            If txtNewItem.Text = "" Then Exit Sub

            'check if item is already in datatable
            For i = 0 To dtRecords.Rows.Count - 1
                If String.Compare(txtNewItem.Text, (dtRecords.Rows(i).Item("ItemNumber")), True) = 0 Then
                    System.Windows.Forms.MessageBox.Show("Item Number already loaded.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                    Exit Sub
                End If
            Next i

            ' verify whitespace
            If Not hasNoWhiteSpace(txtNewItem.Text) Then
                System.Windows.Forms.MessageBox.Show("White space is not allowed.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If

            'do item selection - check if item is aleady loaded

            srvItemIndex = Activator.GetObject(GetType(IitemIndex), locationURI)
            dt = New DataTable
            'verify if item id is already in invItems table
            dt = srvItemIndex.verifyItemNumber(txtNewItem.Text, My.Settings.UserID, m_UserS).Copy

            If dt.Rows.Count = 1 Then 'item number already exists
                System.Windows.Forms.MessageBox.Show("Item number already saved to database.", _
                                         Me.Title, System.Windows.Forms.MessageBoxButtons.OK, _
                                         Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If


            If cmbCat.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Item category must be specified", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If

            If cmbMaterial.SelectedIndex < 0 Then
                System.Windows.Forms.MessageBox.Show("Item material code must be specified", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If

            dr = dtRecords.NewRow
            'insert details into new row
            dr.Item("ItemNumber") = txtNewItem.Text 'item number
            dr.Item("Description") = ""
            dr.Item("Description2") = ""
            dr.Item("Category") = dsAttributesCache.Tables(0).Rows(cmbCat.SelectedIndex).Item("ItemType")
            dr.Item("ItemTypeID") = dsAttributesCache.Tables(0).Rows(cmbCat.SelectedIndex).Item("ItemTypeID")
            dr.Item("Class") = dsAttributesCache.Tables(1).Rows(0).Item("ItemClass")
            dr.Item("ItemClassID") = 1
            dr.Item("Material") = dsAttributesCache.Tables(2).Rows(cmbMaterial.SelectedIndex).Item("ItemMaterial")
            dr.Item("ItemMaterialID") = dsAttributesCache.Tables(2).Rows(cmbMaterial.SelectedIndex).Item("ItemMaterialID")


            ' This check runs after the row is partly built but before InsertAt, so a failure
            ' discards the unsaved row.
            If cmbBMLevels.SelectedIndex < 0 Then
                MsgBox("Assembly level must be specified")
                Exit Sub
            End If
            currentID = cmbBMLevels.SelectedIndex

            dr.Item("Level") = dsAttributesCache.Tables(6).Rows(currentID).Item("Levels")
            dr.Item("LevelsID") = dsAttributesCache.Tables(6).Rows(currentID).Item("LevelsID")
            dr.Item("BuildBuyID") = cmbBuildBuy.SelectedIndex
            dr.Item("BuildBuy") = cmbBuildBuy.Text
            dr.Item("ParentItem") = ""
            ' Numbers assigned to these string columns are stored as text ("0", "1"); ChildQty "0"
            ' is not blank, so validate does not replace it with "1".
            dr.Item("ChildQty") = 0
            dr.Item("ReOrderLevel") = 0
            dr.Item("ReOrderQty") = 0
            dr.Item("StockUnit") = 1
            dr.Item("UnitDescription") = ""

            ' Inserting at position 0 puts the new item first in the table, and AcceptChanges
            ' stores it as an unchanged row.
            dtRecords.Rows.InsertAt(dr, 0)

            dtRecords.AcceptChanges()

            dgv1.CurrentCell = dgv1.Rows(0).Cells(0)
            setCaptionText()

        Catch myerror As System.Exception
            Dim myMsgHeader As String = Me.Title & " , Error  - unable to load single item."
            ErrorMsgWrite.WriteMsg(myMsgHeader, myerror.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Raised when the user starts typing in the grid's blank entry row; the cells are pre-filled
    ''' from the default combo boxes, leaving the item number and descriptions for the user to
    ''' enter.
    ''' </summary>
    Private Sub dataGridView1_DefaultValuesNeeded(sender As System.Object, e As System.Windows.Forms.DataGridViewRowEventArgs) Handles dgv1.DefaultValuesNeeded
        With e.Row
            .Cells("Category").Value = cmbCat.Text

            .Cells("Material").Value = cmbMaterial.Text

            .Cells("BuildBuy").Value = cmbBuildBuy.Text

            .Cells("Level").Value = cmbBMLevels.Text

            .Cells("StockUnit").Value = 1
            .Cells("ReOrderLevel").Value = 0
            .Cells("ReOrderQty").Value = 0
            .Cells("ParentItem").Value = ""

        End With
    End Sub

    Private Sub dgv1_DataError(sender As System.Object, e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgv1.DataError
        ' Raised when a cell value cannot be shown or stored, for example an imported Category,
        ' Material, Level or BuildBuy text that is not in its combo column's item list. The grid's
        ' default error dialog is replaced by this message, not shown while the grid paints.
        dgv1.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = "Input Error"
        If (e.Context And System.Windows.Forms.DataGridViewDataErrorContexts.Display) = 0 Then
            System.Windows.Forms.MessageBox.Show("Data entry error ", Title, System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub dgv1_CellValidating(sender As System.Object, e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgv1.CellValidating
        ' Leaving Cancel false lets any typed value leave the cell; the checks happen later in
        ' validate.
        e.Cancel = False
    End Sub

    ''' <summary>
    ''' validate runs first because it fills the defaults and hidden IDs the service receives;
    ''' saving stops if any row is still marked. The table is kept after the save, and the whole
    ''' table is sent in one call.
    ''' </summary>
    Private Sub btnImportSave_Click(sender As System.Object, e As System.EventArgs)
        ' save records to database
        ' records must all be validated before before saving.

        If dtRecords.Rows.Count = 0 Then Exit Sub

        If Not validate() Then Exit Sub

        ' HasErrors is true when any row carries a column error, including errors that
        ' setCaptionText does not total by column.
        If dtRecords.HasErrors Then
            System.Windows.Forms.MessageBox.Show("Error  lines must be removed before the items can be saved.", Me.Title, System.Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            Exit Sub
        End If

        ' The DialogResult is stored as text and compared with the number vbOK by late binding;
        ' clicking OK gives DialogResult.OK (value 1), mQ holds "1", and "1" = vbOK is true.
        Dim mQ As String = System.Windows.Forms.MessageBox.Show("Save new items?", Me.Title, System.Windows.Forms.MessageBoxButtons.OKCancel, _
             System.Windows.Forms.MessageBoxIcon.Question)

        If mQ = vbOK Then 'yes

            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

            Try

                ' Commits grid edits so the table passed to the service holds only current,
                ' unchanged rows.
                dtRecords.AcceptChanges()

                Dim srvInventoryImport As IinventoryImport = Activator.GetObject(GetType(IinventoryImport), locationURI)

                srvInventoryImport.insertNewItems(dtRecords, My.Settings.UserID, m_UserS)

                Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

            Catch myerror As System.Exception

                Dim myMsgHeader As String = Me.Title & "   Error - unable to save new item records to database "
                ErrorMsgWrite.WriteMsg(myMsgHeader, myerror.Message, True)
                Exit Sub
            End Try


            lblEmailStatus.Text = "Saved"


        End If
        setCaptionText()

    End Sub

    ''' <summary>
    ''' saveData writes the preview file first, then saveIndexes stores the default category and
    ''' material choices for the next load.
    ''' </summary>
    Private Sub Page_UnLoaded(sender As Object, e As System.EventArgs)

        'save preview table if any
        saveData()
        saveIndexes()

    End Sub

    ''' <summary>
    ''' The preview file is written on every unload; with rows present, choosing Cancel clears them
    ''' first, so the next visit opens with an empty preview instead of the previous rows.
    ''' </summary>
    Private Sub saveData()
        If dtRecords.Rows.Count > 0 Then
            'ask user if to save the current items
            Dim mQ As String = System.Windows.Forms.MessageBox.Show("Save preview?", Me.Title, System.Windows.Forms.MessageBoxButtons.OKCancel, _
                System.Windows.Forms.MessageBoxIcon.Question)

            If mQ = vbCancel Then 'no

                dtRecords.Clear()
            End If
        End If


        dtRecords.WriteXml(My.Application.Info.DirectoryPath & "\" & Me.Name & ".xml", XmlWriteMode.WriteSchema)
    End Sub

    ''' <summary>
    ''' Stores the category index as "ty" and the material index as "mat" under a per-user key named
    ''' after this page, creating the key path under Software when it is missing. Indexes are saved
    ''' as strings, with "-1" when nothing is selected, which loadAttributes turns back into the
    ''' first item; errors are swallowed.
    ''' </summary>
    Private Sub saveIndexes()
        'last category selected

        Dim selType1 As RegistryKey
        Dim selTypeKey As RegistryKey
        Dim itemBeltevexKey As RegistryKey
        Dim itemMainKey As RegistryKey

        Try

            selType1 = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            'save category
            If Not selType1 Is Nothing Then
                selType1.SetValue("ty", cmbCat.SelectedIndex.ToString) 'saves most selected item type
                selType1.Close()
            Else
                ' else create this subkey and fill with value.
                selTypeKey = Registry.CurrentUser.OpenSubKey("Software", True)
                itemBeltevexKey = selTypeKey.CreateSubKey("Beltevex")
                itemMainKey = itemBeltevexKey.CreateSubKey(Me.Name)
                itemMainKey.SetValue("ty", cmbCat.SelectedIndex.ToString) 'saves most selected item type
                itemMainKey.Close()
                itemBeltevexKey.Close()
                selTypeKey.Close()
            End If

        Catch
        End Try

        'last material selected
        Dim selType3 As RegistryKey
        Dim selTypeKey2 As RegistryKey
        Dim itemBeltevexKey2 As RegistryKey
        Dim itemMainKey2 As RegistryKey


        Try
            ' Opens the key again for writing; when the category step above has just created it,
            ' this branch finds it and only adds the material value.
            selType3 = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\" & Me.Name, True)
            'save material
            If Not selType3 Is Nothing Then
                selType3.SetValue("mat", cmbMaterial.SelectedIndex.ToString) 'saves most selected material
                selType3.Close()
            Else
                ' else create this subkey and fill with value.
                selTypeKey2 = Registry.CurrentUser.OpenSubKey("Software", True)
                itemBeltevexKey2 = selTypeKey2.CreateSubKey("Beltevex")
                itemMainKey2 = itemBeltevexKey2.CreateSubKey(Me.Name)
                itemMainKey2.SetValue("mat", cmbMaterial.SelectedIndex.ToString) 'saves most selected material
                itemMainKey2.Close()
                itemBeltevexKey2.Close()
                selTypeKey2.Close()
            End If

        Catch
        End Try

    End Sub

    Private Sub BackKey_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        ' Backspace is marked handled here so it goes no further along the event route.
        If e.Key = Key.Back Then
            e.Handled = True
            Return
        End If
    End Sub
End Class
