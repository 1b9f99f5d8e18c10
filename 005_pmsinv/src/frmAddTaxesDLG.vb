' Lets the user pick one tax code from a caller-filled grid and see the tax it yields on the
' invoice figures the caller passes in through the public fields. A grid click copies the row's
' code, rate and ID into fields and computes the amount through taxCharged, which the tax-total
' checkbox repeats. Both buttons close with DialogResult.OK, so the caller must read Cancel and
' then TaxCode, TaxRate, TaxCodeID and TaxShipping.
Imports SharedFunctions

Public Class frmAddTaxesDLG

    Public dtTaxes As New DataTable
    Public TaxCodeID As Integer
    Public TaxRate As Decimal
    Public TaxCode As String = ""
    Public netValue As Decimal
    Public TotalValue As Decimal
    Public shippingcharges As Decimal
    Public taxTillNow As Decimal
    Public Cancel As Boolean = False
    Public TaxShipping As Boolean


    Private Sub frmAddTaxesDLG_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Left = (Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2
        Me.Top = (Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2
        Try
            If taxTillNow > 0 Then
                Me.Text = "Additional Taxes" & _
                    "  Invoice Net Value: " & netValue.ToString("N2") & "  Shipping: " & shippingcharges.ToString("N2") & _
                    "  Tax: " & taxTillNow.ToString("N2") & "  Total Value: " & TotalValue.ToString("N2")
            ElseIf netValue > 0 Then
                Me.Text = "Additional Taxes" & _
                    "  Invoice Net Value: " & netValue.ToString("N2") & "  Shipping: " & shippingcharges.ToString("N2") & _
                    "  Total Value: " & TotalValue.ToString("N2")
            End If

            ' These ID and type columns stay in dtTaxes for lookups but are hidden from the grid.
            dtTaxes.Columns("TaxCodeID").ColumnMapping = MappingType.Hidden
            dtTaxes.Columns("TaxType").ColumnMapping = MappingType.Hidden
            dgTaxCodes.DataSource = dtTaxes
            dgTaxCodesCaptionText()
            toolTips()
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Text & " , Error  - unable to load form", ex.Message, True)
        End Try
    End Sub

    Private Sub toolTips()
        Dim tooltipdis As New ToolTip
        tooltipdis.ShowAlways = True
        tooltipdis.AutoPopDelay = 5000
        tooltipdis.InitialDelay = 500
        tooltipdis.SetToolTip(Me.chkReCalc, "Enter fixed amount as tax charged")
        tooltipdis.SetToolTip(Me.chkTaxTotal, "Apply tax on total invoice value")
    End Sub

    Private Sub dgTaxCodes_click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgTaxCodes.Click
        Try
            Dim r = Me.dgTaxCodes.CurrentRowIndex
            ' A negative index means no row is current, so nothing is read.
            If r < 0 Then Exit Sub

            TaxCode = dtTaxes.Rows(r)("TaxCode")
            lblTaxCode.Text = "Tax Code: " + dtTaxes.Rows(r)("TaxCode")
            lblTaxCharged.Text = "Charged"
            TaxRate = dtTaxes.Rows(r)("TaxRate")
            TaxCodeID = dtTaxes.Rows(r)("TaxCodeID")
            ' Checkbox and TaxRate must be set before taxCharged runs, since it reads both.
            chkTaxTotal.Checked = dtTaxes.Rows(r)("Accum")
            ' Four decimals match the rounding in taxCharged.
            txtTaxCharged.Text = Format(taxCharged(), "####.0000")
            dgTaxCodesCaptionText()
        Catch ex As Exception
            ErrorMsgWrite.WriteMsg(Me.Text & " , Error  - unable to read tax ", ex.Message, True)
        End Try
    End Sub

    Private Sub dgTaxCodesCaptionText()
        Dim r = Me.dgTaxCodes.CurrentRowIndex
        Me.dgTaxCodes.CaptionText = "Row " + CStr(r + 1) + " of " + dtTaxes.Rows.Count.ToString
    End Sub

    ''' <summary>
    ''' Returns the default zero when no grid row is current.
    ''' </summary>
    Private Function taxCharged() As Decimal

        Dim r = Me.dgTaxCodes.CurrentRowIndex
        If r >= 0 Then
            Dim NetVal = netValue
            ' Shipping joins the base only for tax codes whose row flags TaxShipping.
            If dtTaxes.Rows(r)("TaxShipping") Then
                NetVal += shippingcharges
            End If
            If chkTaxTotal.Checked Then
                NetVal += taxTillNow
            End If
            TaxShipping = dtTaxes.Rows(r)("TaxShipping")
            ' Example: rate 8, net 100, taxed shipping 10, prior tax 5 with the total box checked
            ' gives 8 * 115 / 100 = 9.2, shown as 9.2000.
            Return Decimal.Round(TaxRate * NetVal / 100, 4)
        End If


    End Function

    Private Sub txtTaxCharged_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtTaxCharged.TextChanged
        If Not verifyDecimal.valid(txtTaxCharged.Text) Then
            MessageBox.Show("Value must be in a ####.00 format", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
    End Sub

    Private Sub chkTaxTotal_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkTaxTotal.Click
        ' Recomputes with the rate from the last grid click; before any row is picked TaxRate is
        ' zero.
        txtTaxCharged.Text = Format(taxCharged(), "####.0000")
    End Sub

    Private Sub cmdCancel_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' OK is returned even on cancel; only this flag tells the caller to discard.
        Cancel = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' When verifyDecimal.valid rejects the amount text and the box is shown, the result is
        ' marked as cancelled.
        If Not verifyDecimal.valid(txtTaxCharged.Text) Then
            If txtTaxCharged.Visible Then Cancel = True
        End If
        Me.DialogResult = DialogResult.OK
    End Sub


End Class
