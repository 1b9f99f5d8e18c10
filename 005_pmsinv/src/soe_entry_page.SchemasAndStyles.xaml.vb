' Builds the row table and the grids used on the sales order entry page, turns customer attribute
' IDs into their display text, and starts printing. detailsSectionLoad fetches the customer
' attribute tables once through a remote object, caches them in dsCustDetails, and looks names up
' from that cache afterwards. tableSchemas defines the columns of dtLines, binds them to
' dgvPreview and then calls setdgStyling for dgPriceDetails. setdgvAckOrdersStyling lays out
' dgvAcknowledgedOrders without binding it, so a DataSource must be assigned elsewhere. printGrid
' shows a print dialog and, on OK, resets lp and pc before printDoc_PrintPage draws the pages.
Imports System.Windows
Imports System.Data
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Font
Imports System.Drawing.Printing
Imports System.Windows.Forms.DataGridView
Imports rem_gen
Imports SharedFunctions

Partial Public Class soe_entry_page
    Inherits System.Windows.Controls.Page

    ''' <summary>
    ''' Maps an attribute ID to its name: "type" reads table 0, "status" table 1, "region" table 2
    ''' and "taxcode" table 4, while table 3 is never read here. It returns the first matching row's
    ''' name, or "" for an unknown attrib, no match or any error. For example, attrib "region" with
    ''' selVal 3 scans Tables(2) for RegionID 3 and returns that row's Region.
    ''' </summary>
    Private Function detailsSectionLoad(ByVal attrib As String, ByVal selVal As Integer) As String
        Try
            ' The remote fetch happens only while the dataset has no tables. After one successful
            ' load, every later call reuses the cached copy.
            If dsCustDetails.Tables.Count = 0 Then
                ' Activator.GetObject only builds a proxy for the remote object at locationURI.
                ' The remote call happens on Attributes.
                Dim CustAttribs As rem_gen.IadminCustomer = DirectCast(Activator.GetObject(GetType(rem_gen.IadminCustomer), locationURI), rem_gen.IadminCustomer)
                ' Copy gives the page its own DataSet, so later reads go to this local copy rather
                ' than to the object that was returned.
                dsCustDetails = CustAttribs.Attributes(My.Settings.UserID, m_UserS).Copy()
            End If
            If attrib = "type" Then         ' customerType
                For i As Integer = 0 To dsCustDetails.Tables(0).Rows.Count - 1
                    ' The cell is an Object, so this is a late-bound comparison in which VB
                    ' converts the cell value to compare it with selVal.
                    If dsCustDetails.Tables(0).Rows(i)("CustomerTypeID") = selVal Then
                        ' The Object cell value is converted implicitly to the String return type.
                        Return dsCustDetails.Tables(0).Rows(i)("CustomerType")
                    End If
                Next
            ElseIf attrib = "status" Then   ' custStatus
                For i As Integer = 0 To dsCustDetails.Tables(1).Rows.Count - 1
                    If dsCustDetails.Tables(1).Rows(i)("CustomerStatusID") = selVal Then
                        Return dsCustDetails.Tables(1).Rows(i)("CustomerStatus")
                    End If
                Next
            ElseIf attrib = "region" Then   ' regions
                For i As Integer = 0 To dsCustDetails.Tables(2).Rows.Count - 1
                    If dsCustDetails.Tables(2).Rows(i)("RegionID") = selVal Then
                        Return dsCustDetails.Tables(2).Rows(i)("Region")
                    End If
                Next
            ElseIf attrib = "taxcode" Then   ' taxcode
                ' Tax codes come from table index 4, one past the region table; index 3 is
                ' skipped.
                For i As Integer = 0 To dsCustDetails.Tables(4).Rows.Count - 1
                    If dsCustDetails.Tables(4).Rows(i)("TaxCodeID") = selVal Then
                        Return dsCustDetails.Tables(4).Rows(i)("TaxCode")
                    End If
                Next
            End If
            ' Reached when attrib matches no branch or when no row in the chosen table has the ID.
            Return ""
        Catch ex As Exception
            ' On any failure the page title and the exception text are logged, and execution falls
            ' through to return "".
            Dim msg As String
            msg = Me.Title + " , Error  - unable to load details "
            ErrorMsgWrite.WriteMsg(msg, ex.Message, True)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Each Columns.Add call must run only once per dtLines, because a DataTable rejects a second
    ''' column with the same name.
    ''' </summary>
    Private Sub tableSchemas()
        'datatable schema - load grid
        dtLines.Columns.Add("ItemNumber", GetType(String))
        ' OrderQty and UnitPrice are typed String while ItemDiscount is Decimal and UnitQty is
        ' Integer. Values typed into those two columns are therefore kept as text.
        dtLines.Columns.Add("Description", GetType(String))
        dtLines.Columns.Add("ItemDiscount", GetType(Decimal))

        dtLines.Columns.Add("OrderType", GetType(String))
        dtLines.Columns.Add("ContractNo", GetType(String))
        dtLines.Columns.Add("OrderQty", GetType(String))

        dtLines.Columns.Add("UnitPrice", GetType(String))

        dtLines.Columns.Add("UnitQty", GetType(Integer))
        dtLines.Columns.Add("UnitDescription", GetType(String))
        ' WorkOrder, LeadTime and TaxCodeID get no grid column below. Because AutoGenerateColumns
        ' is False they stay hidden but still travel with each row.
        dtLines.Columns.Add("WorkOrder", GetType(String))
        dtLines.Columns.Add("Notes", GetType(String))
        dtLines.Columns.Add("OrderTypeID", GetType(Integer))
        dtLines.Columns.Add("LeadTime", GetType(Integer))
        dtLines.Columns.Add("PriceType", GetType(String))
        dtLines.Columns.Add("TaxCodeID", GetType(Integer))

        With dgvPreview
            .EditMode = DataGridViewEditMode.EditOnEnter

            Dim TextBoxCell2 As New DataGridViewCellStyle
            TextBoxCell2.Format = "N2"

            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False

            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue

            ' This must be False before DataSource is set, so that only the columns added here
            ' appear.
            .AutoGenerateColumns = False
            ' In Fill mode FillWeight sets relative width. Description at 175 against Disc % at 55
            ' comes out about 3.2 times wider, and a column with no weight uses the default of
            ' 100.
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            ' The grid as a whole accepts edits, and the per-column ReadOnly flags lock
            ' ItemNumber, Description and UnitQty.
            .ReadOnly = False

            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            Dim oCol As DataGridViewTextBoxColumn

            oCol = New DataGridViewTextBoxColumn
            ' DataPropertyName ties the column to the dtLines column of that name, and Name is the
            ' key used to reach its cells.
            oCol.DataPropertyName = "ItemNumber"
            oCol.Name = "ItemNumber"
            oCol.HeaderText = "ItemNumber"
            oCol.ReadOnly = True
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "Description"
            oCol.Name = "Description"
            oCol.HeaderText = "Description"
            oCol.FillWeight = 175
            oCol.ReadOnly = True
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "ItemDiscount"
            oCol.Name = "ItemDiscount"
            oCol.HeaderText = "Disc %"
            oCol.FillWeight = 55
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "OrderType"
            oCol.Name = "OrderType"
            oCol.HeaderText = "Type"
            oCol.FillWeight = 55
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            ' The hidden OrderTypeID keeps the numeric ID next to the visible OrderType text in
            ' the same row.
            oCol.DataPropertyName = "OrderTypeID"
            oCol.Name = "OrderTypeID"
            oCol.Visible = False
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "ContractNo"
            oCol.Name = "ContractNo"
            oCol.HeaderText = "ContractNo"
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "OrderQty"
            oCol.Name = "OrderQty"
            oCol.HeaderText = "Qty"
            oCol.FillWeight = 55
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "UnitPrice"
            oCol.Name = "UnitPrice"
            oCol.HeaderText = "UnitPrice"
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "UnitQty"
            oCol.Name = "UnitQty"
            oCol.ReadOnly = True
            oCol.FillWeight = 55
            oCol.HeaderText = "Unit"
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "UnitDescription"
            oCol.Name = "UnitDescription"
            oCol.HeaderText = "Unit Desc"
            oCol.FillWeight = 65
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "Notes"
            oCol.Name = "Notes"
            oCol.FillWeight = 135
            oCol.HeaderText = "Notes"
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "PriceType"
            oCol.Name = "PriceType"
            oCol.Visible = False
            .Columns.Add(oCol)

            ' Binding happens after all columns exist, so each one attaches by DataPropertyName.
            .DataSource = dtLines
        End With
        ' The price details grid is styled as part of the same setup, so it is ready once
        ' tableSchemas returns.
        setdgStyling()
    End Sub

    ''' <summary>
    ''' dgPriceDetails uses the older DataGrid properties (caption, AllowSorting,
    ''' PreferredColumnWidth). It is made read-only with sorting turned off.
    ''' </summary>
    Private Sub setdgStyling()
        With Me.dgPriceDetails
            .AlternatingBackColor = Color.AliceBlue
            .ReadOnly = True
            .CaptionForeColor = Color.DarkBlue
            .CaptionText = "Item sale prices"
            .BackgroundColor = System.Drawing.SystemColors.Window
            .CaptionBackColor = Color.Silver
            ' The caption font is 8.25 point, regular style, with character set 0.
            .CaptionFont = New Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            .HeaderForeColor = System.Drawing.SystemColors.ControlText
            .AllowSorting = False
            .SelectionBackColor = Color.Blue
            .SelectionForeColor = Color.White
            ' Columns of the price grid default to a width of 140 pixels.
            .PreferredColumnWidth = 140
        End With
    End Sub

    ''' <summary>
    ''' No DataSource is set here, so the columns bind by DataPropertyName only when the caller
    ''' assigns one. ReadOnly True stops editing despite EditOnEnter.
    ''' </summary>
    Private Sub setdgvAckOrdersStyling()
        With dgvAcknowledgedOrders
            'dgv formatting
            .EditMode = DataGridViewEditMode.EditOnEnter
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .AllowUserToAddRows = False
            .ScrollBars = System.Windows.Forms.ScrollBars.Both
            .AllowUserToDeleteRows = False
            .ReadOnly = True

            .RowsDefaultCellStyle.BackColor = Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Color.AliceBlue
            .AlternatingRowsDefaultCellStyle.ForeColor = Color.Black
            .BackgroundColor = System.Drawing.SystemColors.Window
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .ForeColor = Color.Black
            .DefaultCellStyle.SelectionForeColor = Color.Black
            .DefaultCellStyle.SelectionBackColor = Color.LightBlue

            .AutoGenerateColumns = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill

            .RowHeadersDefaultCellStyle.ForeColor = Color.Black
            .RowHeadersDefaultCellStyle.BackColor = Color.Silver
            .RowHeadersDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
            .ColumnHeadersDefaultCellStyle.BackColor = Color.Silver

            Dim oCol As DataGridViewTextBoxColumn
            Dim oColC As DataGridViewCheckBoxColumn

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "Customer"
            oCol.Name = "Customer"
            oCol.HeaderText = "Customer"
            oCol.FillWeight = 80
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "WorkOrderID"
            oCol.Name = "WorkOrderID"
            oCol.HeaderText = "WorkOrderID"
            oCol.FillWeight = 80
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "CustomerRef"
            oCol.Name = "CustomerRef"
            oCol.HeaderText = "Cust Ref"
            oCol.FillWeight = 75
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "ContractNo"
            oCol.Name = "ContractNo"
            oCol.HeaderText = "ContractNo"
            oCol.FillWeight = 75
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "ItemNumber"
            oCol.Name = "ItemNumber"
            oCol.HeaderText = "ItemNumber"
            oCol.FillWeight = 95
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "Description"
            oCol.Name = "Description"
            oCol.HeaderText = "Description"
            oCol.FillWeight = 105
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "OriginalQty"
            oCol.Name = "OriginalQty"
            oCol.HeaderText = "Original"
            oCol.FillWeight = 55
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "OrderQty"
            oCol.Name = "OrderQty"
            oCol.HeaderText = "Qty"
            oCol.FillWeight = 50
            .Columns.Add(oCol)


            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "Discount"
            oCol.Name = "Discount"
            oCol.HeaderText = "Discount"
            ' N2 shows two decimals when the bound value is numeric, so 12.5 appears as 12.50.
            oCol.DefaultCellStyle.Format = "N2"
            oCol.FillWeight = 60
            .Columns.Add(oCol)


            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "UnitPrice"
            oCol.Name = "UnitPrice"
            oCol.HeaderText = "UnitPrice"
            oCol.DefaultCellStyle.Format = "N2"
            oCol.FillWeight = 75
            .Columns.Add(oCol)

            '----- dates bit trickier - used to sort
            oCol = New DataGridViewTextBoxColumn
            ' The "d" short date format applies when the bound value is a DateTime. The column
            ' keeps the date value, so the underlying order stays chronological while the display
            ' is short.
            oCol.DataPropertyName = "DateRequired"
            oCol.Name = "DateRequired"
            oCol.HeaderText = "Required"
            oCol.DefaultCellStyle.Format = "d"
            oCol.FillWeight = 70
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "Status"
            oCol.Name = "Status"
            oCol.HeaderText = "Status"
            oCol.FillWeight = 65
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            ' AckDate has no format, so it shows the value's default text form.
            oCol.DataPropertyName = "AckDate"
            oCol.Name = "AckDate"
            oCol.HeaderText = "AckDate"
            oCol.FillWeight = 80
            .Columns.Add(oCol)

            oCol = New DataGridViewTextBoxColumn
            ' DateRaised stays bound but hidden, so its value is available from the row without
            ' being displayed.
            oCol.DataPropertyName = "DateRaised"
            oCol.Name = "DateRaised"
            oCol.Visible = False
            .Columns.Add(oCol)


            oCol = New DataGridViewTextBoxColumn
            oCol.DataPropertyName = "Notes"
            oCol.Name = "Notes"
            oCol.HeaderText = "Notes"
            ' Under Fill mode this column has no FillWeight, so its width comes from the default
            ' weight of 100 rather than from this Width value.
            oCol.Width = 130
            .Columns.Add(oCol)

            oColC = New DataGridViewCheckBoxColumn


            ' NonStock is bound as a hidden checkbox column, so the flag is carried with each row
            ' without being displayed.
            oColC.DataPropertyName = "NonStock"
            oColC.Name = "NonStock"
            oColC.Visible = False
            .Columns.Add(oColC)


        End With
    End Sub
    ''' <summary>
    ''' Printing runs through a new PrintDocument each time, in landscape so the wide grid fits.
    ''' </summary>
    Private Sub printGrid()
        ' method to get printer and print objects method details
        Dim printDoc2 As New PrintDocument
        printDoc2.DefaultPageSettings.Landscape = True
        printDoc2.DocumentName = "Sales Orders Status"
        ' dialog.  suffix to  PrintPage  with same prefix
        AddHandler printDoc2.PrintPage, AddressOf printDoc_PrintPage
        Dim prn2 As New PrintDialog
        prn2.Document = printDoc2
        Dim dlgResult As DialogResult = prn2.ShowDialog()
        ' If the dialog is cancelled, nothing prints and lp and pc keep their previous values.
        If dlgResult = Forms.DialogResult.OK Then

            ' start at page 1
            lp = 0
            ' total number of pages reset to 0 - after dialog closed
            pc = 0


            ' print routine - functions on main page
            printDoc2.Print()
        End If
    End Sub

End Class
