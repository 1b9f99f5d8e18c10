' Dialog that turns the caller's order lines into a saved quotation. Before showing it, the caller
' sets the write-only properties, ShipMethodID and dsoeAttributesCache. On load it restores the
' last required time from the current user's registry, sets the required date from the longest
' line lead time and binds the ship methods. Saving checks the time and ship method, then asks the
' remote order-entry service for a quotation ID and inserts the lines under it. Closing writes the
' time back and raises cancel unless a save went through.
Imports Microsoft.Win32
Imports SharedFunctions
Imports rem_gen
Public Class frmMasOEConfQuoteDLG

    ''' <summary>
    ''' Each row needs a LeadTime column. With no rows, the save button does nothing.
    ''' </summary>
    Private m_dtWorkOrderLines As New DataTable
    ''' <summary>
    ''' Table index 1 must carry ShipMethod and ShipMethodID columns for the ship method list.
    ''' </summary>
    Public dsoeAttributesCache As New DataSet
    Private m_AccountID As Integer
    Private m_addressID As Integer
    Private locationURI As String = My.Settings.ConnectProtocol.ToString + "://" + My.Settings.ConnectServer.ToString + ":" + My.Settings.ConnectPort.ToString + "/SrvMgr"
    Public ShipMethodID As Integer

    Private m_UserID As Integer
    Private m_UserS As String
    ''' <summary>
    ''' The caller reads this flag, because closing always ends with DialogResult set to OK.
    ''' </summary>
    Public cancel As Boolean = False

    'When dlg opens, centre it on the screen
    Private Sub frmMasterScheduleOEConfirmQuoteDLG_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' For example, a 1920-pixel screen and a 500-pixel form give a left edge of 710.
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        ' When saving, index 1 maps to status code 16 and any other index maps to 1.
        cmbStatus.SelectedIndex = 0
        'Timereq
        Try
            Dim rkApp As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OEQUO1", True)
            If Not (rkApp Is Nothing) Then

                ' Falls back to "1000" when the key exists but holds no TimeReq value.
                txtTimeRequired.Text = CStr(rkApp.GetValue("TimeReq", "1000"))
            End If
            ' When the key is absent, rkApp is Nothing, so this line throws and the Catch sets
            ' 1000.
            rkApp.Close()
        Catch ex As Exception
            txtTimeRequired.Text = "1000"
        End Try

        ' set due date to calc longest leadtime
        DateTimeDateReq.Value = Now.AddDays(getLongestLeadTime())

        ' Needs dsoeAttributesCache and ShipMethodID to be set before the form is shown.
        Call loadWorkOrderTypes()
        Call toolTips()

    End Sub

    Private Sub toolTips()
        Dim tipBtn As New ToolTip
        With tipBtn
            .ShowAlways = True
            .AutoPopDelay = 5000
            .InitialDelay = 500
            .SetToolTip(cmdSaveAsQuotation, "Save Quotation")
            .SetToolTip(cmdOK, "Cancel / Exit")
            .SetToolTip(lblShipMethod, "Customer default ship method")
            .SetToolTip(lblTimeRequired, "hhmm (24 hrs) - saved locally as default for all sales orders")
        End With


    End Sub

    Public WriteOnly Property UserID() As Integer
        Set(ByVal iValue As Integer)
            m_UserID = iValue
        End Set
    End Property

    Public WriteOnly Property AddressID() As Integer
        Set(ByVal iValue As Integer)
            m_addressID = iValue
        End Set
    End Property

    Public WriteOnly Property AccountID() As Integer
        Set(ByVal iValue As Integer)
            m_AccountID = iValue
        End Set
    End Property
    Public WriteOnly Property OrderLines() As DataTable
        Set(ByVal iValue As DataTable)
            m_dtWorkOrderLines = iValue
        End Set
    End Property

    Public WriteOnly Property UserS() As String
        Set(ByVal sValue As String)
            m_UserS = sValue
        End Set
    End Property


    ''' <summary>
    ''' Returns the largest LeadTime, but never less than 1, so an empty table or all-zero lead
    ''' times give 1.
    ''' </summary>
    Private Function getLongestLeadTime() As Integer
        'set default to 1 day manufacture time
        Dim daysLeadTime As Integer = 1
        For i As Integer = 0 To m_dtWorkOrderLines.Rows.Count - 1
            If m_dtWorkOrderLines.Rows(i).Item("LeadTime") > daysLeadTime Then
                daysLeadTime = m_dtWorkOrderLines.Rows(i).Item("LeadTime")
            End If
        Next
        Return daysLeadTime
    End Function


    Private Sub loadWorkOrderTypes()
        Try
            cmbShipMethod.DisplayMember = "ShipMethod"
            cmbShipMethod.ValueMember = "ShipMethodID"
            ' The data source is bound before SelectedValue is set so that the value can be
            ' matched against the list. If binding fails, the list stays empty and saving stops on
            ' the ship method check.
            cmbShipMethod.DataSource = dsoeAttributesCache.Tables(1)
            cmbShipMethod.SelectedValue = ShipMethodID
        Catch ex As Exception
            Dim strEMessage As String = Me.Text + " , Error  - unable to read work order types "
            ErrorMsgWrite.WriteMsg(strEMessage, ex.Message, True)
        End Try
    End Sub


    Private Sub cmdSaveAsQuotation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveAsQuotation.Click
        'Returns nothing if no valid lines
        If m_dtWorkOrderLines.Rows.Count = 0 Then
            Exit Sub
        End If
        ' OK is set provisionally. Each failed check resets it to None, which keeps the form open
        ' with every error shown at once.
        DialogResult = DialogResult.OK
        ErrorProvider1.SetError(txtTimeRequired, "")
        ErrorProvider1.SetError(cmbShipMethod, "")

        If Not verifyTime.is24HrFormat(txtTimeRequired.Text) Then
            ErrorProvider1.SetError(txtTimeRequired, "Enter time in a hhmm format")
            DialogResult = DialogResult.None
        End If


        If cmbShipMethod.SelectedIndex < 0 Then
            ErrorProvider1.SetError(cmbShipMethod, "A Ship method must be selected.")
            DialogResult = DialogResult.None
        End If


        'proceed with quotation creation
        If DialogResult = DialogResult.OK Then
            Cursor.Current = Cursors.WaitCursor
            Dim objOF As rem_gen.IorderEntry
            objOF = Activator.GetObject(GetType(rem_gen.IorderEntry), locationURI)
            Dim strQuotationID As String

            Try
                ' Both service calls pass My.Settings.UserID rather than the value set through the
                ' UserID property.
                strQuotationID = objOF.oeQuotationIDget(My.Settings.UserID, m_UserS)
            Catch ex As Exception
                Dim strEMessage As String = Me.Text + " , Error  - unable to get Quotation ID  "
                ErrorMsgWrite.WriteMsg(strEMessage, ex.Message, True)
                DialogResult = DialogResult.None
                Exit Sub
            End Try
            ' The service returns the ID as text, so it is converted with CInt here.
            saveQuotation(CInt(strQuotationID))
        End If


    End Sub


    Private Sub saveQuotation(ByVal QuotationID As Integer)

        Dim dateInPut As DateTime = cmbDate.InPutValues(DateTimeDateReq.Value, txtTimeRequired.Text)

        Dim objOF As IorderEntry
        Try

            objOF = Activator.GetObject(GetType(IorderEntry), locationURI)
            ' The status argument is 16 when the second status entry is chosen, and 1 otherwise.
            objOF.insertQuotation(m_dtWorkOrderLines, m_AccountID, CInt(cmbShipMethod.SelectedValue), m_addressID, _
            QuotationID, txtNewQuotationName.Text, If(cmbStatus.SelectedIndex = 1, 16, 1), My.Settings.UserID, m_UserS)

        Catch ex As Exception
            Dim strEMessage As String = Me.Text + " , Error  - unable to save Quotation details. "
            ErrorMsgWrite.WriteMsg(strEMessage, ex.Message, True)
            ' Setting None keeps the dialog open after the error is logged, so the user can retry.
            DialogResult = DialogResult.None
            Exit Sub
        End Try


    End Sub

    Private Sub frmMasterScheduleOEConfirmdlg_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Try

            ' The time is written whatever the outcome, even after a cancel or an invalid entry.
            Dim rkApp As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\Beltevex\OEQUO1", True)
            If Not (rkApp Is Nothing) Then

                rkApp.SetValue("TimeReq", txtTimeRequired.Text)
                rkApp.Close()
            Else
                ' When the key is missing, the path is created level by level under Software.
                Dim software As RegistryKey = Registry.CurrentUser.OpenSubKey("Software", True)
                Dim Beltevex As RegistryKey = software.CreateSubKey("Beltevex")
                Dim OEQUO1 As RegistryKey = Beltevex.CreateSubKey("OEQUO1")
                OEQUO1.SetValue("TimeReq", txtTimeRequired.Text)
                OEQUO1.Close()
                Beltevex.Close()
                software.Close()
            End If

        Catch ex As Exception
        End Try

        ' Closed without a save (the title bar's close): the caller must keep its lines.
        If DialogResult <> DialogResult.OK Then cancel = True
        ' OK is forced here, so callers must check cancel to tell a save from a cancel.
        DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' A cancel needs no service call, so only the flag is set before the form closes.
        cancel = True
        DialogResult = DialogResult.OK
    End Sub
End Class
