' Hands each element of the invoice page's markup to the code-behind, one call per element, keyed
' by an integer connection id. For each id from 1 to 50, the target object is cast to the field's
' control type and stored in that field, and for interactive controls the matching handler method
' of this class is subscribed. Text blocks and some text boxes are only stored, so that other
' methods of the page can read or write them later. An id that matches none of the tests falls
' through to the end, where the `_contentLoaded` flag is set.
Imports System.Windows.Controls.Primitives

Imports System.IO.FileStream

Imports Neodynamic.WinControls.BarcodeProfessional
Imports System.Web
Imports System.Windows.Controls.Page
Imports System.Data.SqlClient

Partial Public Class acc_sales_invoices_page
    Inherits System.Windows.Controls.Page
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' `DebuggerNonUserCode` makes the debugger step over this method by default, and
    ''' `EditorBrowsable(Never)` hides it from IntelliSense, so it stays out of the way during
    ''' normal debugging and editing.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)>  _
    Public Sub Connect(ByVal connectionId As Integer, ByVal target As Object) Implements System.Windows.Markup.IComponentConnector.Connect
        ' Ids are tested in ascending order, and each branch ends with `Return`. At most one field
        ' is assigned per call, and a matched id never reaches the flag at the bottom.
        If (connectionId = 1) Then
            ' Id 1 is the page itself, so the field holds a second reference to `Me`. The three
            ' page-level handlers below are subscribed through that reference.
            Me.acc_sales_invoices_pg = CType(target,acc_sales_invoices_page)
            ' Loaded and Unloaded are tied to the page's lifetime in the visual tree. Their
            ' handlers may run more than once if the page is navigated away from and back to.
            AddHandler Me.acc_sales_invoices_pg.Loaded, New System.Windows.RoutedEventHandler(AddressOf Me.Page_Loaded)
            AddHandler Me.acc_sales_invoices_pg.Unloaded, New System.Windows.RoutedEventHandler(AddressOf Me.Page_UnLoaded)
            ' KeyDown on the page sees key presses that bubble up from any child control that does
            ' not mark them handled.
            AddHandler Me.acc_sales_invoices_pg.KeyDown, New System.Windows.Input.KeyEventHandler(AddressOf Me.BackKey_KeyDown)
            ' Without this `Return`, execution would go on through the remaining tests and reach
            ' the `_contentLoaded` assignment after a successful match.
            Return
        End If
        If (connectionId = 2) Then
            ' `CType` throws `InvalidCastException` if the element for this id is not a Button.
            ' Changing a control's type in the markup therefore means changing the field's
            ' declared type and this cast together.
            Me.btnFilePath = CType(target,System.Windows.Controls.Button)
            ' Each button's Click is routed to a handler of this class whose name follows the
            ' button's field name. Renaming a handler means updating this `AddressOf`.
            AddHandler Me.btnFilePath.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnFilePath_Click)
            Return
        End If
        If (connectionId = 3) Then
            Me.btnPDFOpen = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnPDFOpen.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnPDFOpen_Click)
            Return
        End If
        If (connectionId = 4) Then
            Me.btneMail = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btneMail.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btneMail_Click)
            Return
        End If
        If (connectionId = 5) Then
            Me.btnPrintDatatable = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnPrintDatatable.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnPrintDatatable_Click)
            Return
        End If
        If (connectionId = 6) Then
            Me.btnExcelDatatable = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnExcelDatatable.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnExcelDatatable_Click)
            Return
        End If
        If (connectionId = 7) Then
            Me.btnOK = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnOK.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnOK_Click)
            Return
        End If
        If (connectionId = 8) Then
            Me.btnHelp = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnHelp.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnHelp_Click)
            Return
        End If
        If (connectionId = 9) Then
            ' Id 9 has no handler. The TextBlock is only stored, so code elsewhere in the class
            ' can set its text. Ids 12, 13, 16, 17, 20, 21, 23, 29 to 33, 35, 37 to 40, 42, 48, 49
            ' and 50 follow the same pattern.
            Me.lblRowCount = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 10) Then
            Me.btnIndexPrevious = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnIndexPrevious.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnIndexPrevious_Click)
            Return
        End If
        If (connectionId = 11) Then
            Me.btnIndexNext = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnIndexNext.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnIndexNext_Click)
            Return
        End If
        If (connectionId = 12) Then
            Me.txtAccountID = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 13) Then
            Me.txtAccountName = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 14) Then
            Me.btnEditContracts = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnEditContracts.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnEditContracts_Click)
            Return
        End If
        If (connectionId = 15) Then
            Me.btnModifyAddresses = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnModifyAddresses.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnModifyAddresses_Click)
            Return
        End If
        If (connectionId = 16) Then
            Me.lblBalance = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 17) Then
            Me.lblShippingReference = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 18) Then
            Me.cmbShippingRefs = CType(target,System.Windows.Controls.ComboBox)
            ' SelectionChanged fires whenever the selected item changes, including changes made
            ' from code. Filling or clearing this combo box programmatically can therefore run the
            ' handler.
            AddHandler Me.cmbShippingRefs.SelectionChanged, New System.Windows.Controls.SelectionChangedEventHandler(AddressOf Me.cmbShippingRefs_SelectionChanged)
            Return
        End If
        If (connectionId = 19) Then
            Me.chkcmbShipping = CType(target,System.Windows.Controls.CheckBox)
            ' CheckBox Click fires on user clicks but not when `IsChecked` is set from code,
            ' unlike the Checked and Unchecked events.
            AddHandler Me.chkcmbShipping.Click, New System.Windows.RoutedEventHandler(AddressOf Me.chkcmbShipping_Click)
            Return
        End If
        If (connectionId = 20) Then
            Me.lblShipMethod = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 21) Then
            Me.lblAddress = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 22) Then
            ' The target is cast to the Windows Forms `DataGridView` type, not a WPF control, so
            ' the element supplied for id 22 must be that Windows Forms object or the cast throws.
            Me.dgvPreview = CType(target,System.Windows.Forms.DataGridView)
            Return
        End If
        If (connectionId = 23) Then
            Me.lblRowPreview = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 24) Then
            ' Id 24 is an editable TextBox with no handler here. Its contents are read elsewhere,
            ' for example by the find-preview button wired at id 25.
            Me.txtCurrentRowPreview = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 25) Then
            Me.btnFindPreview = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnFindPreview.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnFindPreview_Click)
            Return
        End If
        If (connectionId = 26) Then
            Me.btnPreviousPreview = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnPreviousPreview.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnPreviousPreview_Click)
            Return
        End If
        If (connectionId = 27) Then
            Me.btnNextPreview = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnNextPreview.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnNextPreview_Click)
            Return
        End If
        If (connectionId = 28) Then
            ' The field and handler names both use the spelling `bntModifyItemSalesPrice`, and the
            ' two must stay in step for this line to compile.
            Me.bntModifyItemSalesPrice = CType(target,System.Windows.Controls.Button)
            AddHandler Me.bntModifyItemSalesPrice.Click, New System.Windows.RoutedEventHandler(AddressOf Me.bntModifyItemSalesPrice_Click)
            Return
        End If
        If (connectionId = 29) Then
            Me.lblTotalDiscount = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 30) Then
            Me.txtTotalDiscount = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 31) Then
            Me.lblNet = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 32) Then
            Me.txtNet = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 33) Then
            Me.lblShipmentCharges = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 34) Then
            Me.txtShipmentCharges = CType(target,System.Windows.Controls.TextBox)
            ' The handler is subscribed to KeyUp, so it runs once per key release, after the
            ' TextBox has applied the keystroke. Its `Text` therefore already includes the typed
            ' character.
            AddHandler Me.txtShipmentCharges.KeyUp, New System.Windows.Input.KeyEventHandler(AddressOf Me.txtShipmentCharges_KeyDown)
            Return
        End If
        If (connectionId = 35) Then
            Me.lblTax = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 36) Then
            Me.cmbAddTaxes = CType(target,System.Windows.Controls.ComboBox)
            ' Id 36 follows the same SelectionChanged pattern as id 18, so programmatic selection
            ' changes on this combo box also reach its handler.
            AddHandler Me.cmbAddTaxes.SelectionChanged, New System.Windows.Controls.SelectionChangedEventHandler(AddressOf Me.cmbAddTaxes_SelectionChanged)
            Return
        End If
        If (connectionId = 37) Then
            Me.lblTotalValue = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 38) Then
            Me.txtTotalInvoiceValue = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 39) Then
            Me.lblTotalOutstanding = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 40) Then
            Me.txtOutstanding = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 41) Then
            Me.chkCreditBalanceApply = CType(target,System.Windows.Controls.CheckBox)
            ' Ids 41 and 43 use the same Click pattern as id 19, so setting these boxes'
            ' `IsChecked` from code does not run their handlers.
            AddHandler Me.chkCreditBalanceApply.Click, New System.Windows.RoutedEventHandler(AddressOf Me.chkCreditBalanceApply_Click)
            Return
        End If
        If (connectionId = 42) Then
            Me.lblTaxStatus = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 43) Then
            Me.chkUseCustomerTaxOnly = CType(target,System.Windows.Controls.CheckBox)
            AddHandler Me.chkUseCustomerTaxOnly.Click, New System.Windows.RoutedEventHandler(AddressOf Me.chkUseCustomerTaxOnly_Click)
            Return
        End If
        If (connectionId = 44) Then
            Me.btnAdditionalTaxes = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnAdditionalTaxes.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnAdditionalTaxes_Click)
            Return
        End If
        If (connectionId = 45) Then
            Me.btnSaveTrans = CType(target,System.Windows.Controls.Button)
            AddHandler Me.btnSaveTrans.Click, New System.Windows.RoutedEventHandler(AddressOf Me.btnSaveTrans_Click)
            Return
        End If
        If (connectionId = 46) Then
            ' `txtNotes` has no handler. Its text is only read or written by other methods of the
            ' class.
            Me.txtNotes = CType(target,System.Windows.Controls.TextBox)
            Return
        End If
        If (connectionId = 47) Then
            Me.cmbDecimals = CType(target,System.Windows.Controls.ComboBox)
            ' The decimals combo box uses the same SelectionChanged wiring as ids 18 and 36.
            AddHandler Me.cmbDecimals.SelectionChanged, New System.Windows.Controls.SelectionChangedEventHandler(AddressOf Me.cmbDecimals_SelectionChanged)
            Return
        End If
        If (connectionId = 48) Then
            Me.txtCaptionText = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 49) Then
            Me.lblpdfFilepath = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        If (connectionId = 50) Then
            Me.lblPDFfilename = CType(target,System.Windows.Controls.TextBlock)
            Return
        End If
        ' Reached only when `connectionId` is outside 1 to 50, because every matched id returns
        ' earlier. It is the single place in this method that sets `_contentLoaded`.
        Me._contentLoaded = true
    End Sub
End Class
