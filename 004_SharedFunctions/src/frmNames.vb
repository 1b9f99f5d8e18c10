''' <summary>
''' Maps a form class name to a display title by testing it against a fixed list of names. Only
''' frmAccRptDaily and frmAccStat yield text, both "Daily Transactions". Every other listed name,
''' and any unlisted one, returns an empty string.
''' </summary>
Public Class frmNames
''' <summary>
''' An instance method, so callers must create a frmNames object first. Each branch only sets
''' frmName, so the first equal comparison decides the result.
''' </summary>
Public Function getTextName(ByVal clsName As String) As String
    Dim frmName As String = ""
    ' Each test compares the whole name, so a partial name or a name with extra spaces falls
    ' through to the empty default.
    If clsName = "frmAccRptDaily" Then
        frmName = "Daily Transactions"
    ElseIf clsName = "frmAccStat" Then
        frmName = "Daily Transactions"
    ElseIf clsName = "frmAccStatMain" Then

    ElseIf clsName = "frmbcJr" Then

    ElseIf clsName = "frmCMP" Then

    ElseIf clsName = "frmConsignmentStockMgt" Then

    ElseIf clsName = "frmCreditNote" Then

    ElseIf clsName = "frmcuAdmin" Then

    ElseIf clsName = "frmCurrency" Then

    ElseIf clsName = "frmDailyProductionSchedule" Then

    ElseIf clsName = "frmDebitNote" Then

    ElseIf clsName = "frmGeneralJournal" Then

    ElseIf clsName = "frmImportInv" Then

    ElseIf clsName = "frmInvImportPrices" Then

    ElseIf clsName = "frmInvLoc" Then

    ElseIf clsName = "frmInvPriceList" Then

    ElseIf clsName = "frmInvProCosts" Then

    ElseIf clsName = "frmInvRptSROs" Then

    ElseIf clsName = "frmInvRptStockTake" Then

    ElseIf clsName = "frmInvSROBuild" Then

    ElseIf clsName = "frmInvSROBuy" Then

    ElseIf clsName = "frmMasExceptionMgt" Then

    ElseIf clsName = "frmMasNewQuo" Then

    ElseIf clsName = "frmMasOE1" Then

    ElseIf clsName = "frmPlantEquipmentSetUp" Then

    ElseIf clsName = "frmPlantSetUp" Then

    ElseIf clsName = "frmpoRel" Then

    ElseIf clsName = "frmPurchaseInvoicesJournal" Then

    ElseIf clsName = "frmPurchaseReleased" Then

    ElseIf clsName = "frmReceive" Then

    ElseIf clsName = "frmReportsPLstat" Then

    ElseIf clsName = "frmReportsProCurrent" Then

    ElseIf clsName = "frmReportsSLstat" Then

    ElseIf clsName = "frmReturnsCustomer" Then

    ElseIf clsName = "frmReturnsSupplier" Then

    ElseIf clsName = "frmShipping" Then

    ElseIf clsName = "frmSIJ" Then

    ElseIf clsName = "frmStores1" Then

    ElseIf clsName = "frmStoresTransfer" Then

    ElseIf clsName = "frmSuAdmin" Then

    ElseIf clsName = "frmTrialBalanceSheet" Then

    ElseIf clsName = "frmUserMgt" Then

    End If
    ' Empty text here means no title was assigned, whether the name was listed with an empty
    ' branch or not listed at all.
    Return frmName
End Function
End Class
