Imports landetor
Imports rem_gen


''' <summary>
''' Exposes the server's data operations to remote clients: because the class inherits
''' MarshalByRefObject, a client that reaches it through .NET remoting holds a proxy, and each call
''' runs here in the server's application domain. Most interface methods forward their arguments to
''' a shared method of a per-area database class (addresses, ledgers, inventory, planning, shipping,
''' users and so on), often first unpacking fields of a parameter object such as
''' glExtTransactionsdata, dtDSParameters or plantWRCdata. Most calls pass the caller's UserID and
''' userS through unchanged as the last two arguments. The code shown declares no fields, so calls
''' share no state through this class. The only multi-step sequences are the posting methods: each
''' creates a TransactionsDB, calls setTransaction, runs an optional checked update, and then
''' inserts journal rows.
''' </summary>
Public Class SrvMgr
    Inherits MarshalByRefObject
    Implements IadminAccounts
    Implements Iaddresses
    Implements Iaccounts_rpt
    Implements Iadministration
    Implements IadministrationOBLELIO
    Implements Ibom
    Implements IcJgJ
    Implements IBse
    Implements ICurrency
    Implements IadminCustomer
    Implements IcustReports
    Implements IglAccountsform
    Implements IplBalanceLogload
    Implements Isl_pl_AdditionalTaxes
    Implements IslBalanceLogload
    Implements IglJournalTransactions
    Implements IglCombinedLedgers
    Implements IgoodsReceiving
    Implements IinventoryImport
    Implements IInventoryForm
    Implements IItemSimilarLinked
    Implements IinvReports
    Implements IinvStkReOrder
    Implements IitemIndex
    Implements ImsReOrderAdmin
    Implements IorderEntry
    Implements IplanningUpdates
    Implements IadminPlant
    Implements IPlant
    Implements IPlantEquip
    Implements IreportsPlanning
    Implements Ipj
    Implements IpurchasingOrders
    Implements IreturnsJournal
    Implements Isj
    Implements Ishipping
    Implements IStores
    Implements IadminSupplier
    Implements IsuppReports
    Implements IUserMgt
    Implements ILogInVerifyUser
    Implements ILoadPermissions

    ''' <summary>
    ''' The three GL attribute methods take no UserID or userS. They forward only the attribute
    ''' values to AccAdmininstrationDB, and their parameters stay in signature order.
    ''' </summary>
    Sub removeGLAttribute(ByVal AttributeTypeID As Integer, ByVal Attribute As String) Implements IadminAccounts.removeGLAttribute
        AccAdmininstrationDB.removeAttributeTypeGL(AttributeTypeID, Attribute)
    End Sub


    ''' <summary>
    ''' CodeID and CodeID2 go in the last two positions of insertTypeAttributeGL. The update below
    ''' takes the same pair, there named CodeID1 and CodeID2, in the same trailing positions.
    ''' </summary>
    Sub insertGLAttribute(ByVal NewAttribute As String, ByVal tableName As String, ByVal attributeCode As String, ByVal CodeID As Integer, ByVal CodeID2 As Integer) Implements IadminAccounts.insertGLAttribute
        AccAdmininstrationDB.insertTypeAttributeGL(NewAttribute, tableName, attributeCode, CodeID, CodeID2)
    End Sub

    Sub updateGLAttribute(ByVal AttributeTypeID As Integer, ByVal Attribute As String, ByVal Description As String, ByVal CodeID1 As Integer, ByVal CodeID2 As Integer) Implements IadminAccounts.updateGLAttribute
        AccAdmininstrationDB.updateAttributeTypeGL(AttributeTypeID, Attribute, Description, CodeID1, CodeID2)

    End Sub
    ''' <summary>
    ''' The Iaccounts_rpt reports below take their date range from glExtTransactionsdata.fromDate
    ''' and tillDate. When a report needs one more filter, it comes from intEntity, which here is
    ''' passed third, after the two dates.
    ''' </summary>
    Function glTypeStatus(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements Iaccounts_rpt.glTypeStatus
        Return accRptDB.glTypeStatus(sAd.fromDate, sAd.tillDate, sAd.intEntity, UserID, userS)
    End Function
    Function jrTrendsload(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Iaccounts_rpt.jrTrendsload
        ' This report needs more than a range. The argument order is fromDate, tillDate,
        ' strEntity, AccountID, intEntity, and accRptDB.trends relies on that exact order, so the
        ' fields cannot be reordered here alone.
        Return accRptDB.trends(sAd.fromDate, sAd.tillDate, sAd.strEntity, sAd.AccountID, sAd.intEntity, UserID, userS)
    End Function
    Function loadPlantDirectJobCosts(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Iaccounts_rpt.loadPlantDirectJobCosts
        Return accRptDB.PlantDirectCostsLoad(sAd.intEntity, sAd.fromDate, sAd.tillDate, UserID, userS)
    End Function
    ''' <summary>
    ''' Unlike the other range reports, the string filter strEntity comes before the two dates. The
    ''' result is a DataSet rather than a single table.
    ''' </summary>
    Function cjTransLoad(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements Iaccounts_rpt.cjTransLoad

        Return accRptDB.cjTransLoad(gl.strEntity, gl.fromDate, gl.tillDate, UserID, userS)
    End Function
    ''' <summary>
    ''' Only the date range and user context reach rptBD. Any other fields set on sAd are not read
    ''' by this method.
    ''' </summary>
    Function rptBD(ByVal sAd As glExtTransactionsdata, UserID As Integer, userS As String) As DataSet Implements Iaccounts_rpt.rptBD
        Return accRptDB.rptBD(sAd.fromDate, sAd.tillDate, UserID, userS)
    End Function
    ''' <summary>
    ''' The interface name and the DB method differ: an item-to-tax-code mapping request is served
    ''' by accRptDB.rptTxInv, keyed only by the tax code id.
    ''' </summary>
    Function loadItemTaxCodeMapping(ByVal TaxCodeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Iaccounts_rpt.loadItemTaxCodeMapping
        Return accRptDB.rptTxInv(TaxCodeID, UserID, userS)
    End Function
    Function rptTx(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Iaccounts_rpt.rptTx
        Return accRptDB.rptTx(sAd.fromDate, sAd.tillDate, sAd.intEntity, UserID, userS)
    End Function
    Function glStatus(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements Iaccounts_rpt.glStatus
        Return accRptDB.glStatus(sAd.fromDate, sAd.tillDate, sAd.intEntity, UserID, userS)
    End Function
    ''' <summary>
    ''' prlPreviewload, trialBalSheet, trialBalSheetLedgerPost1, loadBalSheet and tradingPreview
    ''' take no range or filter. Only the caller's identity reaches accRptDB.
    ''' </summary>
    Function prlPreviewload(ByVal UserID As Integer, ByVal userS As String) As DataSet Implements Iaccounts_rpt.prlPreviewload
        Return accRptDB.prlPreviewload(UserID, userS)
    End Function
    Function trialBalSheet(ByVal UserID As Integer, ByVal userS As String) As DataSet Implements Iaccounts_rpt.trialBalSheet
        Return accRptDB.trialBalSheet(UserID, userS)
    End Function
    ''' <summary>
    ''' The 1 suffix belongs to the interface member name as well. The call it makes is
    ''' accRptDB.trialBalSheetLedgerPost, without the suffix.
    ''' </summary>
    Function trialBalSheetLedgerPost1(ByVal UserID As Integer, ByVal userS As String) As DataSet Implements Iaccounts_rpt.trialBalSheetLedgerPost1
        Return accRptDB.trialBalSheetLedgerPost(UserID, userS)
    End Function
    ''' <summary>
    ''' The account-specific trend passes AccountID after the range. The other trend report,
    ''' jrTrendsload, passes AccountID after strEntity.
    ''' </summary>
    Function glAccountsTrends(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements Iaccounts_rpt.glAccountsTrends
        Return accRptDB.accountTrend(sAd.fromDate, sAd.tillDate, sAd.AccountID, UserID, userS)
    End Function
    Function loadBalSheet(ByVal UserID As Integer, ByVal userS As String) As DataSet Implements Iaccounts_rpt.loadBalSheet
        Return accRptDB.loadBalSheet(UserID, userS)

    End Function
    Function tradingPreview(ByVal UserID As Integer, ByVal userS As String) As DataSet Implements Iaccounts_rpt.tradingPreview
        Return accRptDB.tradingPreviewLoad(UserID, userS)
    End Function
    ''' <summary>
    ''' Uses three filter fields in the order intEntity, strEntity, intEntity2, after the dates. A
    ''' caller must set intEntity2 as well as intEntity for this detail report.
    ''' </summary>
    Function rptTxDetail(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Iaccounts_rpt.rptTxDetail
        Return accRptDB.rptTxDetail(sAd.fromDate, sAd.tillDate, sAd.intEntity, sAd.strEntity, sAd.intEntity2, UserID, userS)
    End Function
    ''' <summary>
    ''' Unlike the range reports, this takes plain AccountID and Journal integers instead of a
    ''' glExtTransactionsdata object.
    ''' </summary>
    Function AgeingInvoicesLoad(ByVal AccountID As Integer, ByVal Journal As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Iaccounts_rpt.AgeingInvoicesLoad
        Return accRptDB.AgeingInvoicesLoad(AccountID, Journal, UserID, userS)
    End Function
    ''' <summary>
    ''' The address to delete is identified only by sAd.intEntity. The other fields of the transport
    ''' object are ignored here.
    ''' </summary>
    Sub delete(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) Implements Iaddresses.delete
        AddressDB.delete(sAd.intEntity, UserID, userS)
    End Sub
    ''' <summary>
    ''' The Integer returned by AddressDB.insert is handed straight back to the remote caller. The
    ''' fourteen arguments keep their signature order.
    ''' </summary>
    Function insert(ByVal sourceID As Integer, ByVal AccountID As Integer, ByVal addresstypeID As Integer, ByVal addLine1 As String, ByVal addLine2 As String, ByVal addline3 As String, ByVal postcode As String, ByVal country As String, ByVal telno As String, ByVal email As String, ByVal FaxNo As String, ByVal contact As String, ByVal UserID As Integer, ByVal userS As String) As Integer Implements Iaddresses.insert
        Return AddressDB.insert(sourceID, AccountID, addresstypeID, addLine1, addLine2, addline3, postcode, country, telno, email, FaxNo, contact, UserID, userS)
    End Function
    Sub update(ByVal sAd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) Implements Iaddresses.update

        ' Reads only row 0 of GeneralPurpose, so extra rows are ignored and an empty table raises
        ' IndexOutOfRangeException. The key comes from the column named AddressID, but the nine
        ' values come from column positions 1 to 9, so the client must build the table with the
        ' columns in exactly the order AddressDB.update expects.
        AddressDB.update(sAd.GeneralPurpose.Rows(0)("AddressID"), sAd.GeneralPurpose.Rows(0).Item(1), sAd.GeneralPurpose.Rows(0).Item(2), sAd.GeneralPurpose.Rows(0).Item(3), sAd.GeneralPurpose.Rows(0).Item(4), sAd.GeneralPurpose.Rows(0).Item(5), sAd.GeneralPurpose.Rows(0).Item(6), sAd.GeneralPurpose.Rows(0).Item(7), sAd.GeneralPurpose.Rows(0).Item(8), sAd.GeneralPurpose.Rows(0).Item(9), UserID, userS)
    End Sub
    Function load(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Iaddresses.load
        ' Addresses are listed by the owner's EntityType and AccountID, both taken from the
        ' transport object.
        Return AddressDB.load(sAd.EntityType, sAd.AccountID, UserID, userS)
    End Function
    Function loadID(ByVal AddressID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Iaddresses.loadID
        Return AddressDB.byID(AddressID, UserID, userS)
    End Function
    ''' <summary>
    ''' Unlike load, this filters by source, address type and entity status, passed as plain
    ''' integers.
    ''' </summary>
    Function loadList(ByVal sourceID As Integer, ByVal AdrTypeID As Integer, ByVal EntityStatusID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Iaddresses.loadList
        Return AddressDB.loadList(sourceID, AdrTypeID, EntityStatusID, UserID, userS)

    End Function
    ''' <summary>
    ''' In this signature and the AdminDB.attribInsert call, UserID and userS come first, unlike
    ''' most members here. The order must match on both sides because every argument is positional.
    ''' insertAttribute near the end of the file follows the same layout.
    ''' </summary>
    Sub insertTypeAttribute(ByVal UserID As Integer, ByVal userS As String, ByVal NewAttribute As String, ByVal tableName As String, ByVal AttributeTypeID As Integer, ByVal AttributeCode As String, ByVal Value As String, ByVal Code As String) Implements Iadministration.insertTypeAttribute
        AdminDB.attribInsert(UserID, userS, NewAttribute, tableName, AttributeTypeID, AttributeCode, Value, Code)
    End Sub
    ''' <summary>
    ''' Iadministration collects lookup data from several areas. Address types come from AddressDB,
    ''' item type and class data from InvBaseDB, supplier attributes from suAdminDB, and order entry
    ''' attributes from oeDB.
    ''' </summary>
    Function loadAddressTypes(ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Iadministration.loadAddressTypes
        Return AddressDB.types(UserID, userS)
    End Function
    Function loadItemTypeClass(ByVal UserID As Integer, ByVal userS As String) As DataSet Implements Iadministration.loadItemTypeClass
        Return InvBaseDB.attributes(UserID, userS)
    End Function
    Function loadSuppAttributes(ByVal UserID As Integer, ByVal userS As String) As DataSet Implements Iadministration.loadSuppAttributes
        Return suAdminDB.loadAttributes(UserID, userS)
    End Function
    Function oeAttributesload(ByVal UserID As Integer, ByVal userS As String) As DataSet Implements Iadministration.oeAttributesload
        Return oeDB.oeAttributes(UserID, userS)
    End Function
    ''' <summary>
    ''' Attribute rows are removed by the pair of type id and attribute text, the same pair that
    ''' updateTypeAttribute uses to locate a row.
    ''' </summary>
    Sub removeTypeAttribute(ByVal AttributeTypeID As Integer, ByVal Attribute As String, ByVal UserID As Integer, ByVal userS As String) Implements Iadministration.removeTypeAttribute
        AdminDB.attribDel(AttributeTypeID, Attribute, UserID, userS)
        
    End Sub
    Sub updateTypeAttribute(ByVal AttributeTypeID As Integer, ByVal Attribute As String, ByVal Description As String, ByVal Value As String, ByVal Code As String, ByVal UserID As Integer, ByVal userS As String) Implements Iadministration.updateTypeAttribute
        AdminDB.attribUpdate(AttributeTypeID, Attribute, Description, Value, Code, UserID, userS)
        
    End Sub
    ''' <summary>
    ''' Removal takes intEntity and strEntity from plantWRCdata, while insertion below takes
    ''' strEntity and TableName. A caller must fill different fields depending on the action.
    ''' </summary>
    Sub PlantAttributesRemove(ByVal oblelio As plantWRCdata, ByVal UserID As Integer, ByVal userS As String) Implements IadminPlant.PlantAttributesRemove
        PlantAdministrationDB.RemoveTypeAttributePlant(oblelio.intEntity, oblelio.strEntity, UserID, userS)
    End Sub
    Sub PlantAttributesInsert(ByVal oblelio As plantWRCdata, ByVal UserID As Integer, ByVal userS As String) Implements IadminPlant.PlantAttributesInsert
        PlantAdministrationDB.insertTypeAttributePlant(oblelio.strEntity, oblelio.TableName, UserID, userS)
        
    End Sub
    ''' <summary>
    ''' ShowChildCosts is an integer flag passed through to bmDB.Assy. The child rows for ItemNumber
    ''' come back as one DataTable.
    ''' </summary>
    Function loadChildItems(ByVal ItemNumber As String, ByVal ShowChildCosts As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Ibom.loadChildItems
        Return bmDB.Assy(ItemNumber, ShowChildCosts, UserID, userS)
    End Function
    ''' <summary>
    ''' Bill of material links are addressed by the pair of parent ItemNumber and ChildItem.
    ''' pcInsert, pcQtyUpdate and pcDelete all take that pair first.
    ''' </summary>
    Sub pcDelete(ByVal ItemNumber As String, ByVal ChildItem As String, ByVal UserID As Integer, ByVal userS As String) Implements Ibom.pcDelete
        bmDB.pcDelete(ItemNumber, ChildItem, UserID, userS)

    End Sub
    Sub pcInsert(ByVal ItemNumber As String, ByVal ChildItem As String, ByVal Qty As Integer, ByVal UserID As Integer, ByVal userS As String) Implements Ibom.pcInsert
        bmDB.pcInsert(ItemNumber, ChildItem, Qty, UserID, userS)

    End Sub
    Sub pcQtyUpdate(ByVal ItemNumber As String, ByVal ChildItem As String, ByVal Qty As Integer, ByVal UserID As Integer, ByVal userS As String) Implements Ibom.pcQtyUpdate
        bmDB.pcQtyUpdate(ItemNumber, ChildItem, Qty, UserID, userS)

    End Sub

    ''' <summary>
    ''' Parent lookup goes through bmDB.AssyNos, with LevelsID passed as given.
    ''' </summary>
    Function loadParentItems(ByVal ItemNumber As String, ByVal LevelsID As Integer, ByVal UserID As Integer, ByVal UserS As String) As DataTable Implements Ibom.loadParentItems
        Return bmDB.AssyNos(ItemNumber, LevelsID, UserID, UserS)
    End Function
    Function loadChildIndex(ByVal Child As String, ByVal ChildItem As String, ByVal LevelsID As Integer, ByVal Direction As Integer, ByVal SelectedColumn As Integer, ByVal Search As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Ibom.loadChildIndex
        ' bmDB.childIndex receives the six browsing parameters in signature order and no user
        ' context.
        Return bmDB.childIndex(Child, ChildItem, LevelsID, Direction, SelectedColumn, Search)

    End Function
    ''' <summary>
    ''' Posts a transaction in two dependent steps on one TransactionsDB instance.
    ''' GeneralJournalPost uses the rows of ds "table2", and only if it returns True does insert
    ''' write the rows of "table1". If it returns False, an exception is raised and nothing is
    ''' inserted. Both named tables must exist in ds, because DataSet.Tables by name returns Nothing
    ''' for a missing table.
    ''' </summary>
    Sub gjTrnLoad(ByVal transactionID As Integer, ByVal ds As DataSet, ByVal pl As String, ByVal Notes As String, ByVal UserID As Integer, ByVal userS As String) Implements IcJgJ.gjTrnLoad


        ' A new TransactionsDB is created for each call, so no transaction object outlives the
        ' request.
        Dim cjTrans As New TransactionsDB
        ' setTransaction is called before any other member of the instance. Every posting method
        ' in this class keeps this order.
        cjTrans.setTransaction()

        ' The thrown exception travels back to the remote caller. The message text is the only
        ' hint the client gets about which step failed.
        If cjTrans.GeneralJournalPost(transactionID, ds.Tables("table2"), Notes, UserID, userS) = False Then
            Throw New Exception("Transaction failed - general journal post transaction  failed  - glLedgerTransactionsDB")
        End If
        ' pl is passed as insert's first argument. The other posting methods in this class pass an
        ' empty string there.
        cjTrans.insert(pl, UserID, userS, ds.Tables("table1"))

    End Sub
    ''' <summary>
    ''' Returns the integer produced by cjDB.gjrTransactionNo for the given Template, unchanged.
    ''' </summary>
    Function GJTrnID(ByVal Template As Integer, ByVal UserID As Integer, ByVal userS As String) As Integer Implements IcJgJ.GJTrnID
        Return cjDB.gjrTransactionNo(Template, UserID, userS)
    End Function
    ''' <summary>
    ''' cjTrnsLoad and loadCJRrecon read the same three fields (AccountID, fromDate, tillDate). The
    ''' first returns one DataTable and the second a DataSet.
    ''' </summary>
    Function cjTrnsLoad(ByVal sAd As glExtTransactionsdata, UserID As Integer, userS As String) As DataTable Implements IcJgJ.cjTrnsLoad
        Return cjDB.loadCJR(sAd.AccountID, sAd.fromDate, sAd.tillDate, UserID, userS)

    End Function
    ''' <summary>
    ''' Only the date range is used. No account filter is passed, unlike cjTrnsLoad.
    ''' </summary>
    Function gjTrnsLoad(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IcJgJ.gjTrnsLoad
        Return cjDB.loadGJR(sAd.fromDate, sAd.tillDate, UserID, userS)
    End Function
    Function loadCJRrecon(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IcJgJ.loadCJRrecon
        Return cjDB.loadCJRrecon(sAd.AccountID, sAd.fromDate, sAd.tillDate, UserID, userS)
    End Function
    ''' <summary>
    ''' The template rows, name and transaction id are forwarded unchanged. loadGJTemplate and
    ''' deleteTemplate later address a template by type and transaction id.
    ''' </summary>
    Sub gjTemplateInsert(ByVal dttransaction As DataTable, ByVal tempName As String, ByVal transactionID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IcJgJ.gjTemplateInsert
        cjDB.gjTemplateInsert(dttransaction, tempName, transactionID, UserID, userS)

    End Sub

    Function loadGJTemplate(ByVal TemplateTypeID As Integer, ByVal TransactionID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IcJgJ.loadGJTemplate
        Return cjDB.loadTemplate(TemplateTypeID, TransactionID, UserID, userS)

    End Function
    Sub deleteTemplate(ByVal TemplateType As Integer, ByVal TransactionID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IcJgJ.deleteTemplate

        cjDB.deleteTemplate(TemplateType, TransactionID, UserID, userS)
    End Sub
    Sub blTemplateInsert(ByVal dtds As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) Implements IcJgJ.blTemplateInsert
        ' Unpacks the rows from GeneralPurpose, then strEntity and intEntity, in that order, into
        ' cjDB.blTemplateInsert.
        cjDB.blTemplateInsert(dtds.GeneralPurpose, dtds.strEntity, dtds.intEntity, UserID, userS)

    End Sub
    Function loadGJTemplateIndex(ByVal TemplateType As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IcJgJ.loadGJTemplateIndex
        Return cjDB.loadGJTemplateIndex(TemplateType, UserID, userS)

    End Function

    ''' <summary>
    ''' ShippingWindow is an integer passed as given to cpDB.activitySummary, together with the
    ''' account.
    ''' </summary>
    Function activitySummary(ByVal AccountID As Integer, ByVal ShippingWindow As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IBse.activitySummary

        Return cpDB.activitySummary(AccountID, ShippingWindow, UserID, userS)

    End Function
    Function loadDetails(ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IBse.loadDetails

        Return cpDB.details(UserID, userS)
    End Function
    Sub updateDetails(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) Implements IBse.updateDetails
        ' Maps eleven transport fields by position: AccountID, strEntity to strEntity3, then
        ' fromDate, strEntity4, intEntity, then strEntity5 to strEntity8. The date and integer sit
        ' in the middle, so a client filling glExtTransactionsdata must follow this layout
        ' exactly.
        cpDB.update(sAd.AccountID, sAd.strEntity, sAd.strEntity2, sAd.strEntity3, sAd.fromDate, sAd.strEntity4, sAd.intEntity, sAd.strEntity5, sAd.strEntity6, sAd.strEntity7, sAd.strEntity8, UserID, userS)
    End Sub
    Sub updateCompanyDetailsQuotationText(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) Implements IBse.updateCompanyDetailsQuotationText
        ' strEntity4 is passed before strEntity3 here. A caller must put each value in the field
        ' that lands in the intended position of cpDB.quoTextUpdate.
        cpDB.quoTextUpdate(sAd.AccountID, sAd.strEntity, sAd.strEntity2, sAd.strEntity4, sAd.strEntity3, sAd.strEntity5, UserID, userS)

    End Sub
    ''' <summary>
    ''' Sets up the initial record from two numbering starts with their prefixes, an account name
    ''' and the currency symbol and name. The Integer returned by cpDB.insertFirstTime is passed
    ''' back unchanged.
    ''' </summary>
    Function newCp(ByVal shStart As Integer, ByVal shPrefix As String, ByVal oeStart As Integer, ByVal oePrefix As String, ByVal AccountName As String, ByVal curSymb As String, ByVal curName As String, ByVal UserID As Integer, ByVal UserS As String) As Integer Implements IBse.newCp
        Return cpDB.insertFirstTime(shStart, shPrefix, oeStart, oePrefix, AccountName, curSymb, curName, UserID, UserS)
    End Function
    ''' <summary>
    ''' The logo methods key on itemImageData.intEntity. Only insertLogo also sends the image bytes
    ''' field and fileSize.
    ''' </summary>
    Sub deleteLogo(ByVal itemImagedata As itemImageData, ByVal UserID As Integer, ByVal userS As String) Implements IBse.deleteLogo
        cpDB.deleteLogo(itemImagedata.intEntity, UserID, userS)

    End Sub
    Sub insertLogo(ByVal itemImagedata As itemImageData, ByVal UserID As Integer, ByVal userS As String) Implements IBse.insertLogo
        cpDB.insertLogo(itemImagedata.intEntity, itemImagedata.ItemImage, itemImagedata.fileSize, UserID, userS)
    End Sub
    Function loadLogo(ByVal itemImagedata As itemImageData, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IBse.loadLogo
        Return cpDB.Logo(itemImagedata.intEntity, UserID, userS)

    End Function
    Sub deleteTaxCode(ByVal TaxCodeID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IBse.deleteTaxCode
        cpDB.deleteTaxCode(TaxCodeID, UserID, userS)
    End Sub
    Sub updateItemTaxCodeMapping(ByVal ItemNumber As String, ByVal TaxCodeID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IBse.updateItemTaxCodeMapping
        ' Reassigns one item to a tax code. The reverse lookup is loadItemTaxCodeMapping under
        ' Iaccounts_rpt.
        cpDB.updateTxCdInv(ItemNumber, TaxCodeID, UserID, userS)
    End Sub
    Sub insertTaxCode(ByVal TaxCode As String, ByVal TaxRate As Decimal, ByVal TaxDescription As String, ByVal TaxType As Integer, ByVal TaxShipping As Integer, ByVal Accum As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IBse.insertTaxCode
        ' Tax codes carry a Decimal rate and integer flags for type, shipping and accumulation,
        ' passed through in signature order.
        cpDB.insertTaxCode(TaxCode, TaxRate, TaxDescription, TaxType, TaxShipping, Accum, UserID, userS)

    End Sub
    Function loadTxCodes(ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IBse.loadTxCodes
        Return cpDB.loadTxCodes(UserID, userS)
    End Function

    Sub updateTaxCode(ByVal TaxCodeID As Integer, ByVal TaxRate As Decimal, ByVal TaxCode As String, ByVal TaxDescription As String, ByVal TaxType As Integer, ByVal TaxShipping As Integer, ByVal Accum As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IBse.updateTaxCode
        ' The signature takes TaxRate before TaxCode, but cpDB.updateTaxCode receives TaxCode
        ' first and TaxRate second, matching the order used by insertTaxCode. Keep this mapping if
        ' either signature changes.
        cpDB.updateTaxCode(TaxCodeID, TaxCode, TaxRate, TaxDescription, TaxType, TaxShipping, Accum, UserID, userS)
    End Sub
    Function insertBrName(ByVal AccountName As String, ByVal UserID As Integer, ByVal userS As String) As Integer Implements IBse.insertBrName
        ' Returns the Integer produced by cpDB.insertBrName, unchanged. updateBR and
        ' loadBranchIndex work on the same records.
        Return cpDB.insertBrName(AccountName, UserID, userS)

    End Function

    Sub updateBR(ByVal accountID As Integer, ByVal AccountName As String, ByVal task As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IBse.updateBR
        ' task is an integer passed through unchanged. The action it selects is decided by
        ' cpDB.updateBR.
        cpDB.updateBR(accountID, AccountName, task, UserID, userS)
    End Sub
    Function loadBranchIndex(ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IBse.loadBranchIndex
        Return cpDB.loadBranchIndex(UserID, userS)
    End Function
    ''' <summary>
    ''' updateOEStart and updateSHStart differ only in the cpDB method they call. Both take an
    ''' account and a starting number.
    ''' </summary>
    Sub updateOEStart(ByVal AccountID As Integer, ByVal StartNo As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IBse.updateOEStart
        cpDB.updateOEStart(AccountID, StartNo, UserID, userS)
    End Sub
    Sub updateSHStart(ByVal AccountID As Integer, ByVal StartNo As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IBse.updateSHStart
        cpDB.updateSHStart(AccountID, StartNo, UserID, userS)
    End Sub
    Sub updateExtAccsStart(ByVal AccountID As Integer, ByVal customerStart As Integer, ByVal SupplierStart As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IBse.updateExtAccsStart
        cpDB.updateExtAccsStart(AccountID, customerStart, SupplierStart, UserID, userS)
        
    End Sub
    ''' <summary>
    ''' This is the only IBse method with no userS parameter. MachineName and docType travel in its
    ''' place, and sourceID is a String here.
    ''' </summary>
    Sub documentLogInsert(ByVal docName As String, ByVal filepath As String, ByVal sourceID As String, ByVal UserID As Integer, ByVal MachineName As String, ByVal docType As String) Implements IBse.documentLogInsert
        cpDB.documentLogInsert(docName, filepath, sourceID, UserID, MachineName, docType)
        
    End Sub
    Function loadDocsSent(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, userS As String) As DataTable Implements IBse.loadDocsSent
        ' Uses the date range plus two integer filters, intEntity and intEntity2, in that order.
        Return cpDB.loadDocsSent(gl.fromDate, gl.tillDate, gl.intEntity, gl.intEntity2, UserID, userS)

    End Function
    Function insertCurrency(ByVal Currency As String, ByVal CurrencySymbol As String, ByVal BaseCurrency As String, ByVal ConversionRate As String, ByVal UserID As Integer, ByVal userS As String) As Integer _
    Implements ICurrency.insertCurrency

        ' ConversionRate travels as a String, not a number. The Integer from curDB.Insert is
        ' returned to the caller.
        Return curDB.Insert(Currency, CurrencySymbol, BaseCurrency, ConversionRate, UserID, userS)
    End Function
    Sub updateCurrency(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) Implements ICurrency.updateCurrency
        ' Updates by CurrencyID and passes strEntity to strEntity4 in order. The field-to-column
        ' meaning is fixed by curDB.Update.
        curDB.Update(gl.CurrencyID, gl.strEntity, gl.strEntity2, gl.strEntity3, gl.strEntity4, UserID, userS)
    End Sub
    Sub removeCurrency(ByVal CurrencyID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements ICurrency.removeCurrency
        curDB.Delete(CurrencyID, UserID, userS)
    End Sub
    Function verifyAccountName(ByVal accName As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IadminCustomer.verifyAccountName
        ' The matching rows come back as a DataTable. The caller decides from its content whether
        ' the name is already in use.
        Return cuAdminDB.verifyName(accName, UserID, userS)
    End Function
    Sub deleteContract(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) Implements IadminCustomer.deleteContract
        ' A contract is identified by AccountID, intEntity and strEntity together.
        cuAdminDB.deleteContract(sAd.AccountID, sAd.intEntity, sAd.strEntity, UserID, userS)
    End Sub
    Sub deleteRecordSL(ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IadminCustomer.deleteRecordSL
        cuAdminDB.deleteRecord(AccountID, UserID, userS)
    End Sub
    ''' <summary>
    ''' Builds a new dtDSParameters instead of returning sAd. Only intEntity is set, to the value
    ''' from cuAdminDB.insertContract, so every other field of the returned object is left at its
    ''' default.
    ''' </summary>
    Function insertContract(ByVal sAd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As dtDSParameters Implements IadminCustomer.insertContract
        Dim dtDSParameters As New dtDSParameters
        dtDSParameters.intEntity = cuAdminDB.insertContract(sAd.GeneralPurpose, sAd.strEntity, sAd.AccountID, UserID, userS)
        Return dtDSParameters
    End Function
    Function insertRecordSL(sad As glExtTransactionsdata, UserID As Integer, userS As String) As glExtTransactionsdata Implements IadminCustomer.insertRecordSL
        ' Overwrites sad.AccountID with the result of the insert and returns the same object. The
        ' remaining arguments come from strEntity, EntityType, CurrencyID, intEntity to intEntity4
        ' and decVAT, in that order.
        sad.AccountID = cuAdminDB.insertRecord(sad.strEntity, sad.EntityType, sad.CurrencyID, sad.intEntity, sad.intEntity2, sad.intEntity3, sad.intEntity4, sad.decVAT, UserID, userS)
        Return sad
    End Function
    Sub importAccounts(ByVal dt As DataTable, ByVal UserID As Integer, ByVal userS As String) Implements IadminCustomer.importAccounts
        ' The whole DataTable is passed through in one call. Any row-by-row handling happens in
        ' cuAdminDB.importAccounts.
        cuAdminDB.importAccounts(dt, UserID, userS)

    End Sub
    Function loadContracts(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IadminCustomer.loadContracts
        Return cuAdminDB.Contracts(sAd.AccountID, sAd.strEntity, UserID, userS)
        
    End Function
    Function indexFind(ByVal Column As Integer, ByVal searchString As String, ByVal Direction As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IadminCustomer.indexFind
        ' Forwards Column and searchString to cuAdminDB.recordFind, without Direction.
        Return cuAdminDB.recordFind(Column, searchString, UserID, userS)
        
    End Function
    Function indexNext(ByVal ValueString As String, ByVal Direction As Integer, ByVal column As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IadminCustomer.indexNext
        ' The DB call takes the arguments in a different order from this signature: Direction,
        ' column, then ValueString.
        Return cuAdminDB.loadIndexSeamless(Direction, column, ValueString, UserID, userS)

    End Function
    Function Attributes(ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IadminCustomer.Attributes
        Return cuAdminDB.attributes(UserID, userS)
      
    End Function
    Sub updateContract(ByVal sAd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) Implements IadminCustomer.updateContract
        ' Every value is read by column name from row 0 of GeneralPurpose, and VB converts
        ' implicitly. A DBNull in any of these columns fails the conversion to String or Integer
        ' with an InvalidCastException. The item number comes from sAd.strEntity, not from the
        ' row.
        Dim TransactionID As Integer = sAd.GeneralPurpose.Rows(0)("TransactionID")
        Dim ContractNo As String = sAd.GeneralPurpose.Rows(0)("ContractNo")
        Dim qty As Integer = sAd.GeneralPurpose.Rows(0)("MinQty")
        Dim effFrom As String = sAd.GeneralPurpose.Rows(0)("EffectiveFrom")
        Dim unitP As String = sAd.GeneralPurpose.Rows(0)("UnitPrice")
        Dim effTill As String = sAd.GeneralPurpose.Rows(0)("EffectiveTill")
        Dim Notes As String = sAd.GeneralPurpose.Rows(0)("Notes")
        Dim StatusID As String = sAd.GeneralPurpose.Rows(0)("StatusID")
        Dim leadTime As Integer = sAd.GeneralPurpose.Rows(0)("LeadTime")
        Dim DefaultContract As Integer = sAd.GeneralPurpose.Rows(0)("DefaultContract")
        Dim itemNumber As String = sAd.strEntity
        cuAdminDB.updateContract(TransactionID, ContractNo, qty, effFrom, effTill, unitP, Notes, StatusID, leadTime, DefaultContract, itemNumber, UserID, userS)
    End Sub
    Sub updateDetails(ByVal sAd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) Implements IadminCustomer.updateDetails
        ' This overload serves IadminCustomer. VB picks it over the IBse and IInventoryForm
        ' versions by its dtDSParameters signature. The row 0 values are passed as Object in the
        ' column order AccountName, CustomerTypeID, CustomerStatusID, RegionID, CreditLimit,
        ' ShipMethodID, CustVatNo, TaxCodeID, Discount.
        cuAdminDB.Update(sAd.AccountID, sAd.GeneralPurpose.Rows(0).Item("AccountName"), sAd.GeneralPurpose.Rows(0).Item("CustomerTypeID"), sAd.GeneralPurpose.Rows(0).Item("CustomerStatusID"), sAd.GeneralPurpose.Rows(0).Item("RegionID"), sAd.GeneralPurpose.Rows(0).Item("CreditLimit"), sAd.GeneralPurpose.Rows(0).Item("ShipMethodID"), sAd.GeneralPurpose.Rows(0).Item("CustVatNo"), sAd.GeneralPurpose.Rows(0).Item("TaxCodeID"), sAd.GeneralPurpose.Rows(0).Item("Discount"), UserID, userS)
        
    End Sub
    Function verifyContractNo(ByVal ContractNo As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IadminCustomer.verifyContractNo
        ' Returns the rows matching ContractNo. An empty table is how a caller can tell the number
        ' is unused.
        Return cuAdminDB.contractTest(ContractNo, UserID, userS)
        
    End Function
    ''' <summary>
    ''' The customer indexFull takes StatusID and bal. The supplier indexFull further down has a
    ''' different parameter list, which lets both overloads share one name.
    ''' </summary>
    Function indexFull(ByVal StatusID As Integer, ByVal bal As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IcustReports.indexFull
        Return curptDB.indexFull(StatusID, bal, UserID, userS)
    End Function
    Function rptAttributes(ByVal rp As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IcustReports.rptAttributes
        ' The attribute sales report uses strEntity as its filter, then the Date1 and Date2 range
        ' from dtDSParameters, then AccountID.
        Return curptDB.loadAttributeSale(rp.strEntity, rp.Date1, rp.Date2, rp.AccountID, UserID, userS)
    End Function
    Function rptInv(ByVal rp As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IcustReports.rptInv

        Return curptDB.rptInv(rp.Date1, rp.Date2, rp.AccountID, UserID, userS)

    End Function
    ''' <summary>
    ''' Balance is a Decimal threshold and Prefix an integer, both passed as given. The supplier
    ''' counterpart, indexRptByBalance1, has the same signature.
    ''' </summary>
    Function indexRptByBalance(ByVal Balance As Decimal, ByVal Prefix As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IcustReports.indexRptByBalance
        Return curptDB.indexRptByBalance(Balance, Prefix, UserID, userS)
    End Function
    ''' <summary>
    ''' Returns the integer from GLAccDB.getJournalReference as is, with no caching.
    ''' </summary>
    Function getJournalReference(ByVal UserID As Integer, ByVal userS As String) As Integer Implements IglAccountsform.getJournalReference
        Return GLAccDB.getJournalReference(UserID, userS)
    End Function

    Function loadGLTypeandCurrency(ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IglAccountsform.loadGLTypeandCurrency
        Return GLAccDB.loadAttributes(UserID, userS)

    End Function

    Sub deleteGLAccount(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal UserS As String) Implements IglAccountsform.deleteGLAccount
        GLAccDB.deleteAccount(sAd.AccountID, UserID, UserS)
    End Sub
    Sub insertNewGLAccount(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal UserS As String) Implements IglAccountsform.insertNewGLAccount
        ' Account creation sends AccountID, ItemNumber and EntityType from the transport object,
        ' in that order.
        GLAccDB.insertNewAccountNo(sAd.AccountID, sAd.ItemNumber, sAd.EntityType, UserID, UserS)
    End Sub
    Function loadAccountBalance(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal UserS As String) As DataTable Implements IglAccountsform.loadAccountBalance
        Return GLAccDB.loadLedgerBalance(sAd.AccountID, UserID, UserS)
    End Function

    Function loadAccountTransactions(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IglAccountsform.loadAccountTransactions
        ' Ledger history is limited by fromDate and tillDate. The balance call above needs only
        ' AccountID.
        Return GLAccDB.loadLedgerLog(sAd.AccountID, sAd.fromDate, sAd.tillDate, UserID, userS)
    End Function

    Function loadGLdefaults(ByVal UserID As Integer, ByVal UserS As String) As DataSet Implements IglAccountsform.loadGLdefaults
        Return GLAccDB.loadGLDefaults(UserID, UserS)
    End Function
    Function loadAccountIndex1(ByVal ShowBal As Integer, ByVal UserID As Integer, ByVal UserS As String) As DataTable Implements IglAccountsform.loadAccountIndex1
        Return GLAccDB.loadAccountIndex(ShowBal, UserID, UserS)
    End Function

    Sub removeGldefault(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal UserS As String) Implements IglAccountsform.removeGldefault
        ' A GL default is removed by the pair AccountID and EntityType.
        GLAccDB.removeCurrentGLDefault(sAd.AccountID, sAd.EntityType, UserID, UserS)
    End Sub

    Sub updateGLAccountdetails(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal UserS As String) Implements IglAccountsform.updateGLAccountdetails
        ' Updates by AccountID with strEntity, EntityType and intEntity in that order.
        GLAccDB.updateGLAccount(sAd.AccountID, sAd.strEntity, sAd.EntityType, sAd.intEntity, UserID, UserS)
    End Sub
    Function verifyGLAccountDefault(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal UserS As String) As DataTable Implements IglAccountsform.verifyGLAccountDefault
        ' Checks a default by strEntity alone and returns the matching rows.
        Return GLAccDB.verifyGLDefault(sAd.strEntity, UserID, UserS)
    End Function
    ''' <summary>
    ''' Updates lines from Table2 of GeneralPurposeDS with the reference in strEntity, and throws if
    ''' that returns False. It then inserts tax rows only when the Tax table has at least one row,
    ''' and finally inserts Table1. All three named tables must exist, because a missing table reads
    ''' as Nothing. If the line update fails, no tax or journal rows are written.
    ''' </summary>
    Sub InvoiceUpdate(ByVal sAd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) Implements Isj.InvoiceUpdate

        Dim mySjtrns As New TransactionsDB
        mySjtrns.setTransaction()
        If mySjtrns.sjLinesUpdate(sAd.GeneralPurposeDS.Tables("Table2"), sAd.strEntity, UserID, userS) = False Then
            Throw New Exception("Transaction failed - unable to update invoice lines.")
        End If

        ' With zero tax rows taxCodesTrnInsert is skipped entirely, and the Table1 insert still
        ' runs.
        If sAd.GeneralPurposeDS.Tables("Tax").Rows.Count > 0 Then
            mySjtrns.taxCodesTrnInsert(sAd.GeneralPurposeDS.Tables("Tax"), UserID, userS)

        End If
        mySjtrns.insert("", UserID, userS, sAd.GeneralPurposeDS.Tables("Table1"))

    End Sub
    ''' <summary>
    ''' Same sequence as InvoiceUpdate but on a plain DataSet: updateReceiving on Table2 must return
    ''' True before the optional tax insert and the Table1 insert run.
    ''' </summary>
    Sub updateGoodsReceiving(ByVal ds As DataSet, ByVal UserID As Integer, ByVal userS As String) Implements IglJournalTransactions.updateGoodsReceiving
        Dim mySjtrns As New TransactionsDB
        mySjtrns.setTransaction()
        If mySjtrns.updateReceiving(ds.Tables("Table2"), UserID, userS) = False Then

            Throw New Exception("Transaction failed - unable to update goods receiving.")
        End If

        If ds.Tables("Tax").Rows.Count > 0 Then
            mySjtrns.taxCodesTrnInsert(ds.Tables("Tax"), UserID, userS)

        End If
        mySjtrns.insert("", UserID, userS, ds.Tables("Table1"))

    End Sub
    ''' <summary>
    ''' The only posting method without a checked step. It inserts the given table directly after
    ''' setTransaction, so there is no False result that could stop it.
    ''' </summary>
    Sub postToJournal(ByVal dt As DataTable, ByVal UserID As Integer, ByVal userS As String) Implements IglJournalTransactions.postToJournal

        Dim posttrn As New TransactionsDB
        posttrn.setTransaction()
        posttrn.insert("", UserID, userS, dt)

    End Sub
    ''' <summary>
    ''' Tax rows are inserted only when present, and the Table1 insert follows unconditionally. For
    ''' example, a DataSet whose Tax table has 0 rows results in just the insert call.
    ''' </summary>
    Sub postToJournalTax(ByVal ds As DataSet, ByVal UserID As Integer, ByVal userS As String) Implements IglJournalTransactions.postToJournalTax

        Dim posttrn As New TransactionsDB
        posttrn.setTransaction()

        If ds.Tables("Tax").Rows.Count > 0 Then
            posttrn.taxCodesTrnInsert(ds.Tables("Tax"), UserID, userS)

        End If
        posttrn.insert("", UserID, userS, ds.Tables("Table1"))

    End Sub
    ''' <summary>
    ''' UpdateAmtPaid on Table2 must succeed before Table1 is inserted. There is no tax step in this
    ''' sequence.
    ''' </summary>
    Sub updateAmtPaid(ByVal sAd As DataSet, ByVal UserID As Integer, ByVal userS As String) Implements IglJournalTransactions.updateAmtPaid
        Dim mySjtrns As New TransactionsDB
        mySjtrns.setTransaction()
        If mySjtrns.UpdateAmtPaid(sAd.Tables("Table2"), UserID, userS) = False Then

            Throw New Exception("Transaction failed - unable to update paid amount.")

        End If
        mySjtrns.insert("", UserID, userS, sAd.Tables("Table1"))


    End Sub
    ''' <summary>
    ''' JournalName is passed to UpdateasPosted along with Table2. A False result stops the method
    ''' before the Table1 insert.
    ''' </summary>
    Sub updateAsPosted(ByVal ds As DataSet, ByVal JournalName As String, ByVal UserID As Integer, ByVal userS As String) Implements IglJournalTransactions.updateAsPosted
        Dim mySjtrns As New TransactionsDB
        mySjtrns.setTransaction()

        If mySjtrns.UpdateasPosted(ds.Tables("Table2"), JournalName, UserID, userS) = False Then
            Throw New Exception("Transaction failed - sales journal post transaction  failed - glLedgerTransactionsDB")
        End If

        mySjtrns.insert("", UserID, userS, ds.Tables("Table1"))


    End Sub
    ''' <summary>
    ''' loadAdditionalTaxes and loadAdditionalTaxesBalance both take AccountID and LedgerID. The
    ''' first returns one table and the second a DataSet.
    ''' </summary>
    Function loadAdditionalTaxes(ByVal AccountID As Integer, ByVal LedgerID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Isl_pl_AdditionalTaxes.loadAdditionalTaxes

        Return sjDB.loadAdditionalTaxes(AccountID, LedgerID, UserID, userS)

    End Function
    ''' <summary>
    ''' Serves the IglCombinedLedgers interface but is answered by sjDB.getBalanceOnly for the given
    ''' account and ledger.
    ''' </summary>
    Function getBalanceOnly(ByVal AccountID As Integer, ByVal ledger As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IglCombinedLedgers.getBalanceOnly
        Return sjDB.getBalanceOnly(AccountID, ledger, UserID, userS)

    End Function
    Function loadAdditionalTaxesBalance(ByVal AccountID As Integer, ByVal LedgerID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements Isl_pl_AdditionalTaxes.loadAdditionalTaxesBalance

        Return sjDB.loadAdditionalTaxesBalance(AccountID, LedgerID, UserID, userS)


    End Function
    Sub receiveOrderLines(ByVal it As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) Implements IgoodsReceiving.receiveOrderLines
        ' Received lines come from GeneralPurpose, followed by AccountID, strEntity, intEntity and
        ' strEntity2 in that order.
        recDB.insert(it.GeneralPurpose, it.AccountID, it.strEntity, it.intEntity, it.strEntity2, UserID, userS)
    End Sub
    Sub insertNewItems(ByVal dt As DataTable, ByVal UserID As Integer, ByVal userS As String) Implements IinventoryImport.insertNewItems
        ' New items are inserted as one DataTable through InvImportDB.
        InvImportDB.insertNewItemDatatable(dt, UserID, userS)
    End Sub
    Function searchIndex(ByVal AttributeID As Integer, ByVal ItemString As String, ByVal wht As String, ByVal NextItem As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IInventoryForm.searchIndex
        ' Search terms pass through unchanged. NextItem goes last before the user context, so
        ' repeated calls can resume from a given item.
        Return InvBaseDB.ItemSearch(AttributeID, ItemString, wht, NextItem, UserID, userS)

    End Function
    ''' <summary>
    ''' IInventoryForm overload of loadDetails, told apart from the IBse one by its ItemNumber and
    ''' IsConsignmentLocation parameters.
    ''' </summary>
    Function loadDetails(ByVal ItemNumber As String, ByVal IsConsignmentLocation As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IInventoryForm.loadDetails
        Return InvBaseDB.Details(ItemNumber, IsConsignmentLocation, UserID, userS)

    End Function
    Sub updateDetails(ByVal ItemNo As String, ByVal Itemdesc As String, ByVal SupplierDesc As String, ByVal BuildBuy As Integer, ByVal UnitDesc As String, ByVal Weight As Decimal, ByVal ReOrderLevel As Integer, ByVal ReOrderQty As Integer, ByVal BaseUnit As Integer, _
    ByVal LevelsID As Integer, ByVal NonStock As Integer, ByVal ItemTypeID As Integer, ByVal ItemMaterialID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IInventoryForm.updateDetails
        ' Fifteen values are forwarded in signature order. A new field must be added at the same
        ' position on both sides.
        InvBaseDB.DetailsUpdate(ItemNo, Itemdesc, SupplierDesc, BuildBuy, UnitDesc, Weight, ReOrderLevel, ReOrderQty, BaseUnit, LevelsID, NonStock, ItemTypeID, ItemMaterialID, UserID, userS)
        
    End Sub
    Function stockAnalysis(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IInventoryForm.stockAnalysis
        Return InvBaseDB.StockAnalysis(ItemNumber, UserID, userS)
        
    End Function
    Sub updateStockAnalysis(ByVal ItemNumber As String, ByVal ItemDescription As String, ByVal SupplierDescription As String, ByVal ItemClassID As Integer, ByVal ItemTypeID As Integer, ByVal ItemMaterialID As Integer, ByVal Discontinued As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IInventoryForm.updateStockAnalysis
        ' Stock analysis fields update only descriptions, classification ids and the Discontinued
        ' flag for one item.
        InvBaseDB.StockAnalysisUpdate(ItemNumber, ItemDescription, SupplierDescription, ItemClassID, ItemTypeID, ItemMaterialID, Discontinued, UserID, userS)
        
    End Sub
    Function loadvBuild(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IInventoryForm.loadvBuild
        Return InvBaseDB.BuildSupply(ItemNumber, UserID, userS)

    End Function
    Sub updatevBuild(ByVal ItemNumber As String, ByVal ItemDescription As String, ByVal SupplierDescription As String, ByVal BuildDetails As String, ByVal BuildProcessID As String, ByVal LeadTime As Integer, ByVal ResetCosts As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IInventoryForm.updatevBuild
        ' BuildProcessID travels as a String. ResetCosts is an integer flag passed through as
        ' given.
        InvBaseDB.BuildSupplyUpdate(ItemNumber, ItemDescription, SupplierDescription, BuildDetails, BuildProcessID, LeadTime, ResetCosts, UserID, userS)

    End Sub
    Function loadMov(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IInventoryForm.loadMov
        ' Movement history takes only fromDate. loadUsage below uses both ends of the range.
        Return InvBaseDB.loadInvTrans(gl.ItemNumber, gl.fromDate, UserID, userS)

    End Function
    Function loadOrders(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IInventoryForm.loadOrders
        Return InvBaseDB.ViewOrders(ItemNumber, UserID, userS)

    End Function
    Function loadImage(ByVal iFd As itemImageData, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IInventoryForm.loadImage
        Return InvBaseDB.Image(iFd.ItemNumber, UserID, userS)
    End Function
    Sub deleteItem(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) Implements IInventoryForm.deleteItem
        InvBaseDB.deleteItem(ItemNumber, UserID, userS)
        
    End Sub
    Function loadUsage(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IInventoryForm.loadUsage
        Return InvBaseDB.Usage(gl.ItemNumber, gl.fromDate, gl.tillDate, UserID, userS)

    End Function
    Function loadCosts(ByVal ItemNumber As String, ByVal SingleItemToggle As String, ByVal SearchID As Integer, ByVal SearchAttribute As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IInventoryForm.loadCosts
        ' SingleItemToggle is a String and SearchID an integer. Together with SearchAttribute they
        ' select which fixed costs BuildFixedLoad returns.
        Return InvBaseDB.BuildFixedLoad(ItemNumber, SingleItemToggle, SearchID, SearchAttribute, UserID, userS)

    End Function
    Sub insertCosts(ByVal ItemNo As String, ByVal UnitValue As String, ByVal Units As String, ByVal CostTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IInventoryForm.insertCosts
        ' Costs are created per item with a cost type, but updated and deleted by CostID. Clients
        ' need the id from loadCosts before they can change a row.
        InvBaseDB.BuildFixedInsert(ItemNo, UnitValue, Units, CostTypeID, UserID, userS)
        

    End Sub
    Sub updateCosts(ByVal CostID As Integer, ByVal CodeID As Integer, ByVal UnitValue As String, ByVal Units As String, ByVal UserID As Integer, ByVal userS As String) Implements IInventoryForm.updateCosts
        InvBaseDB.BuildFixedUpdate(CostID, CodeID, UnitValue, Units, UserID, userS)
        
    End Sub
    Sub deleteCosts(ByVal CostID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IInventoryForm.deleteCosts
        InvBaseDB.BuildFixedDelete(CostID, UserID, userS)
        
    End Sub
    Function loadLocations(ByVal UserID As Integer, ByVal userS As String, ByVal ItemNumber As String, ByVal InvBuffer As Integer, ByVal IsConsignmentLocation As Integer, ByVal StoreID As Integer, Optional ByVal StockTakeAllLocations As Integer = 0) As DataTable Implements IInventoryForm.loadLocations
        ' StockTakeAllLocations is Optional with a default of 0. A caller that omits it gets 0
        ' forwarded to InvBaseDB.Locations.
        Return InvBaseDB.Locations(UserID, userS, ItemNumber, InvBuffer, IsConsignmentLocation, StoreID, StockTakeAllLocations)

    End Function
    ''' <summary>
    ''' Implements IpurchasingOrders, yet the data comes from InvBaseDB, the same class as the
    ''' inventory form methods.
    ''' </summary>
    Function loadAltSuppliers(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IpurchasingOrders.loadAltSuppliers
        Return InvBaseDB.AlternateSupplier(ItemNumber, UserID, userS)
    End Function
    Sub updateSupp(ByVal TransactionID As Integer, ByVal LeadTime As Integer, ByVal UnitPricePurch As String, ByVal ShipMethodID As Integer, ByVal MinQty As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IinvStkReOrder.updateSupp
        ' Implements IinvStkReOrder and updates one supplier link by TransactionID. UnitPricePurch
        ' is a String.
        InvBaseDB.UpdateInvSupplier(TransactionID, LeadTime, UnitPricePurch, ShipMethodID, MinQty, UserID, userS)
        
    End Sub
    Sub deletePrices(ByVal SalesPriceBreakID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IInventoryForm.deletePrices
        ' Price breaks are deleted by id. insertPrices returns the new id as an Integer from
        ' SPInsert.
        InvBaseDB.SPDelete(SalesPriceBreakID, UserID, userS)

    End Sub
    Function insertPrices(ByVal ItemNo As String, ByVal UnitPrice As Decimal, ByVal PriceTypeID As Integer, ByVal LeadTime As Integer, ByVal QtyBreak As Integer, ByVal UserID As Integer, ByVal userS As String) As Integer Implements IInventoryForm.insertPrices
        Return InvBaseDB.SPInsert(ItemNo, UnitPrice, PriceTypeID, LeadTime, QtyBreak, UserID, userS)
    End Function
    ''' <summary>
    ''' PriceBreakID is a Long here, while insertPrices returns an Integer id.
    ''' </summary>
    Sub updatePrices(ByVal PriceBreakID As Long, ByVal UnitPrice As Decimal, ByVal PriceTypeID As Integer, ByVal LeadTime As Integer, ByVal QtyBreak As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IInventoryForm.updatePrices
        InvBaseDB.SPUpdate(PriceBreakID, UnitPrice, PriceTypeID, LeadTime, QtyBreak, UserID, userS)
        
    End Sub
    Function loadPrices(ByVal ItemNumber As String, ByVal SingleItem As String, ByVal ItemTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IInventoryForm.loadPrices
        ' SingleItem is a String argument beside ItemNumber and ItemTypeID, forwarded as given.
        Return InvBaseDB.SPload(ItemNumber, SingleItem, ItemTypeID, UserID, userS)
    End Function
    Function loadItemCatalog(ByVal ItemTypeID As Integer, ByVal PriceTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IInventoryForm.loadItemCatalog
        Return InvBaseDB.CatalogLoad(ItemTypeID, PriceTypeID, UserID, userS)


    End Function
    Sub deleteImage(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) Implements IInventoryForm.deleteImage
        InvBaseDB.ImageDelete(ItemNumber, UserID, userS)
    End Sub
    Sub insertImage(ByVal ItemNumber As String, ByVal ImageID As String, ByVal UserID As Integer, ByVal userS As String) Implements IInventoryForm.insertImage
        InvBaseDB.ImageInsert(ItemNumber, ImageID, UserID, userS)

    End Sub
    Sub SaveCatalogDescription(ByVal ItemNumber As String, ByVal ImageID As String, ByVal displaytitle As String, ByVal descriptiontext1 As String, ByVal descriptiontext2 As String, ByVal displayincatalog As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IInventoryForm.SaveCatalogDescription
        ' Catalog text and display flag are saved per item together with the ImageID used by
        ' insertImage.
        InvBaseDB.CatalogSave(ItemNumber, ImageID, displaytitle, descriptiontext1, descriptiontext2, displayincatalog, UserID, userS)

    End Sub
    Sub insertDelete(ByVal ild As itemLinksdata, ByVal UserID As Integer, ByVal userS As String) Implements IItemSimilarLinked.insertDelete
        ' A single call both inserts and deletes. ItemNumber, SimilarItem, LinkedItem, SL and
        ' intEntity all go to InsDelSimilarLinked, which picks the action.
        InvBaseDB.InsDelSimilarLinked(ild.ItemNumber, ild.SimilarItem, ild.LinkedItem, ild.SL, ild.intEntity, UserID, userS)

    End Sub
    Function load(ByVal iLd As itemLinksdata, UserID As Integer, userS As String) As itemLinksdata Implements IItemSimilarLinked.load
        ' Fills iLd.SimilarLinked and returns the same object. Only ItemNumber is read from it as
        ' input.
        iLd.SimilarLinked = InvBaseDB.loadSimilarLinked(iLd.ItemNumber, UserID, userS)
        Return iLd

    End Function
    Sub SADelete(ByVal JobNo As String, ByVal ItemNumber As String, ByVal StoreLocation As String, ByVal Qtya As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IInventoryForm.SADelete
        InvBaseDB.SADelete(JobNo, ItemNumber, StoreLocation, Qtya, UserID, userS)

    End Sub
    Sub SAIssue(ByVal JobNo As String, ByVal ItemNumber As String, ByVal StoreLocation As String, ByVal Qtya As Integer, ByVal UserID As Integer, ByVal TransactionTypeID As Integer, ByVal userS As String) Implements IInventoryForm.SAIssue
        ' TransactionTypeID sits between UserID and userS in both this signature and the InvBaseDB
        ' call, unlike SADelete above.
        InvBaseDB.SAIssue(JobNo, ItemNumber, StoreLocation, Qtya, UserID, TransactionTypeID, userS)
        
    End Sub
    Sub AvgInvPriceUpdate(ByVal itd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) Implements IInventoryForm.AvgInvPriceUpdate
        ' The value sent to AvgInvPriceUpdate comes from the decDiscount field of the transport
        ' object, alongside ItemNumber.
        InvBaseDB.AvgInvPriceUpdate(itd.ItemNumber, itd.decDiscount, UserID, userS)
        
    End Sub

    Function Count(ByVal itd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IInventoryForm.Count
        ' Count uses the date range plus intEntity, returning the DataTable from InvBaseDB.Count.
        Return InvBaseDB.Count(itd.fromDate, itd.tillDate, itd.intEntity, UserID, userS)
        
    End Function
    Sub StockTrnDatatable(ByVal dt As dtDSParameters, ByVal UserID As Integer, ByVal UserS As String) Implements IInventoryForm.StockTrnDatatable
        ' StockTrnDatatable and DeptTransfers both unpack GeneralPurpose, strEntity, intEntity and
        ' strEntity2. DeptTransfers adds intEntity2.
        InvTrnDB.StockTrnDatatable(dt.GeneralPurpose, dt.strEntity, dt.intEntity, dt.strEntity2, UserID, UserS)
        
    End Sub
    Sub DeptTransfers(ByVal dt As dtDSParameters, ByVal UserID As Integer, ByVal UserS As String) Implements IInventoryForm.DeptTransfers
        InvTrnDB.DeptTransfers(dt.GeneralPurpose, dt.strEntity, dt.intEntity, dt.strEntity2, dt.intEntity2, UserID, UserS)
        
    End Sub

    Function LocationsRptByCategory(ByVal TypeID As Integer, ByVal Val As Integer, ByVal All As Integer, ByVal UserID As Integer, ByVal UserS As String) As DataTable Implements IInventoryForm.LocationsRptByCategory
        Return InvBaseDB.LocationsRptByCategory(TypeID, Val, All, UserID, UserS)
    End Function
    Sub SPInsertBulk(ByVal dt As DataTable, ByVal UserID As Integer, ByVal userS As String) Implements IInventoryForm.SPInsertBulk
        InvBaseDB.SPInsertBulk(dt, UserID, userS)
            
    End Sub
    Sub overwriteItemStock(ByVal ItemNumber As String, ByVal qty As Integer, ByVal location As String, ByVal TransactionTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IInventoryForm.overwriteItemStock
        ' Passes the item, quantity, location and transaction type to InvTrnDB.overwriteItemStock
        ' unchanged.
        InvTrnDB.overwriteItemStock(ItemNumber, qty, location, TransactionTypeID, UserID, userS)

    End Sub
    Function getItemStock(ByVal ItemNumber As String, ByVal LocationTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IInventoryForm.getItemStock
        ' Returns a DataSet for one item filtered by LocationTypeID.
        Return InvBaseDB.getItemStock(ItemNumber, LocationTypeID, UserID, userS)


    End Function
    ''' <summary>
    ''' The valuation report takes filterBy and valMethod as strings, passed unchanged to
    ''' InvRptDB.loadVal.
    ''' </summary>
    Function Valuation(ByVal filterBy As String, ByVal valMethod As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IinvReports.Valuation
        Return InvRptDB.loadVal(filterBy, valMethod, UserID, userS)
    End Function
    ''' <summary>
    ''' IinvReports overload of Attributes, told apart from the IadminCustomer one by its
    ''' typeclassmatID and TypeClassMat parameters.
    ''' </summary>
    Function Attributes(ByVal typeclassmatID As Integer, ByVal TypeClassMat As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IinvReports.Attributes
        Return InvRptDB.loadAttrib(typeclassmatID, TypeClassMat, UserID, userS)
       
    End Function
    Function reOrder(ByVal CategoryID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IinvReports.reOrder
        Return InvRptDB.loadRestk(CategoryID, UserID, userS)

    End Function
    Function Usage(ByVal itd As dtDSParameters, ByVal rpttype As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IinvReports.Usage
        ' Usage reads only Date1 and Date2 from dtDSParameters. rpttype is a separate string
        ' argument.
        Return InvRptDB.loadUsage(itd.Date1, itd.Date2, rpttype, UserID, userS)

    End Function
    Function assyIndex(ByVal CategoryID As Integer, ByVal LevelsID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IinvReports.assyIndex
        Return InvRptDB.assyNos(CategoryID, LevelsID, UserID, userS)
    End Function
    Function loadDebitCredit(ByVal itd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IinvReports.loadDebitCredit
        Return InvRptDB.loadDebitCredit(itd.Date1, itd.Date2, UserID, userS)


    End Function
    Function loadStockTransferLog(ByVal itd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IinvReports.loadStockTransferLog
        ' The transfer log uses the range, AccountID, strEntity and strEntity2, in that order.
        Return InvRptDB.loadTransferLog(itd.Date1, itd.Date2, itd.AccountID, itd.strEntity, itd.strEntity2, UserID, userS)

    End Function
    Function purchase(ByVal AccountID As Integer, ByVal LocationTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IinvStkReOrder.purchase
        ' Reorder suggestions are loaded per supplier account and location type. build below takes
        ' only the location type.
        Return InvSRODB.sroLoad(AccountID, LocationTypeID, UserID, userS)


    End Function
    Sub release(ByVal dt As DataTable, ByVal StatusID As Integer, ByVal OrderLoaded As Integer, ByVal AccountID As Integer, ByVal ShipMethodID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IinvStkReOrder.release
        ' The chosen rows are released with a status, an OrderLoaded flag, the supplier account
        ' and the ship method, all forwarded in signature order.
        InvSRODB.sroRel(dt, StatusID, OrderLoaded, AccountID, ShipMethodID, UserID, userS)

    End Sub
    Function build(ByVal LocationTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IinvStkReOrder.build
        Return InvSRODB.sroLoadBuild(LocationTypeID, UserID, userS)
    End Function
    Sub insertTrn(ByVal ItemNo As String, ByVal dc As String, ByVal Qty As Integer, ByVal StoreLocation As String, ByVal TransactionTypeID As Integer, ByVal UserS As String, ByVal Reference As String, ByVal SetOpeningValue As Integer, ByVal OpeningValue As String, ByVal UserID As Integer) Implements IInventoryForm.insertTrn
        ' The argument order here (UserS before Reference, UserID last) matches InvTrnDB.Sins
        ' exactly. Keep both in step because the call is positional.
        InvTrnDB.Sins(ItemNo, dc, Qty, StoreLocation, TransactionTypeID, UserS, Reference, SetOpeningValue, OpeningValue, UserID)
       
    End Sub
    Sub SAins(ByVal WorkOrder As String, ByVal ItemNumber As String, ByVal Qty As Integer, ByVal StoreID As Integer, ByVal StoreLocation As String, ByVal ParentItem As String, ByVal TransactionTypeID As Integer, ByVal UserID As Integer, ByVal BuildBuy As Integer, ByVal userS As String) Implements IInventoryForm.SAins
        InvTrnDB.SAins(WorkOrder, ItemNumber, Qty, StoreID, StoreLocation, ParentItem, TransactionTypeID, UserID, BuildBuy, userS)
        
    End Sub
    Sub insertTrTrn(ByVal ItemNo As String, ByVal Qty As Integer, ByVal FromLocation As String, ByVal ToLocation As String, ByVal TransactionTypeID As Integer, ByVal UserS As String, ByVal Reference As String, ByVal InvBufferFrom As Integer, ByVal InvBufferTo As Integer, ByVal UserID As Integer) Implements IInventoryForm.insertTrTrn
        ' Transfers carry both locations and a buffer flag for each side, InvBufferFrom and
        ' InvBufferTo, with UserID last as in insertTrn.
        InvTrnDB.S_dctr(ItemNo, Qty, FromLocation, ToLocation, TransactionTypeID, UserS, Reference, InvBufferFrom, InvBufferTo, UserID)
        
    End Sub
    Function verifyItemNumber(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IitemIndex.verifyItemNumber
        ' Returns the rows matching ItemNumber. An empty table means the number did not match.
        Return IndexDB.Iin_ver(ItemNumber, UserID, userS)

    End Function

    Function loadItemIndex(ByVal UserID As Integer, ByVal userS As String, ByVal ItemNumber As String, ByVal ItemDesc As String, ByVal SupplierDesc As String, ByVal Sel As Integer, ByVal Dir As Integer, ByVal CategoryID As Integer, ByVal search As Integer) As DataTable Implements IitemIndex.loadItemIndex
        ' Starts as an empty table with no columns. It is what the caller receives when no branch
        ' below matches.
        Dim dt As New DataTable
        ' search = 1 runs a text search through Iin_str, with the mode number equal to Sel. search
        ' = 0 browses through one of three Iin_seamless variants, using Dir. CategoryID is passed
        ' in every branch.
        If search = 1 Then
            ' Sel picks the column to search: 0 item number, 1 item description, 2 supplier
            ' description. For example, search = 1 with Sel = 2 calls Iin_str with SupplierDesc
            ' and mode 2.
            If Sel = 0 Then
                dt = IndexDB.Iin_str(UserID, userS, ItemNumber, 0, CategoryID)
                Return dt
            ElseIf Sel = 1 Then
                dt = IndexDB.Iin_str(UserID, userS, ItemDesc, 1, CategoryID)
                Return dt
            ElseIf Sel = 2 Then
                dt = IndexDB.Iin_str(UserID, userS, SupplierDesc, 2, CategoryID)
                Return dt
            End If
        ElseIf search = 0 Then
            ' Browsing uses a different DB method per column instead of a mode number. For
            ' example, Sel = 1 calls Iin_seamless2 with ItemDesc and Dir.
            If Sel = 0 Then
                dt = IndexDB.Iin_seamless(UserID, userS, ItemNumber, Dir, CategoryID)
                Return dt
            ElseIf Sel = 1 Then
                dt = IndexDB.Iin_seamless2(UserID, userS, ItemDesc, Dir, CategoryID)
                Return dt
            ElseIf Sel = 2 Then
                dt = IndexDB.Iin_seamless3(UserID, userS, SupplierDesc, Dir, CategoryID)
                Return dt
            End If
        End If
        ' Reached for any other search or Sel value, such as search = 2 or Sel = 3, returning the
        ' empty table created above.
        Return dt
    End Function
    Function Planned(ByVal oblelio As plantWRCdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements ImsReOrderAdmin.Planned
        ' The forecast range comes from plantWRCdata Date1 and Date2.
        Return masDB.forecast(oblelio.Date1, oblelio.Date2, UserID, userS)
    End Function
    Sub InsertPln(ByVal dtds As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) Implements ImsReOrderAdmin.InsertPln
        ' Insert and update each hand the whole GeneralPurpose table to masDB. Delete works on a
        ' single ForeCastID.
        masDB.insert(dtds.GeneralPurpose, UserID, userS)
    End Sub
    Sub deletePln(ByVal ForeCastID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements ImsReOrderAdmin.deletePln

        masDB.delete(ForeCastID, UserID, userS)
    End Sub
    Sub updatePln(ByVal dtds As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) Implements ImsReOrderAdmin.updatePln
        masDB.update(dtds.GeneralPurpose, UserID, userS)
    End Sub
    Function itemPln(ByVal YearID As Integer, ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements ImsReOrderAdmin.itemPln
        ' One item's plan is selected by YearID and ItemNumber.
        Return masDB.forecastItem(YearID, ItemNumber, UserID, userS)
    End Function

    Function commitmentsStock(ByVal UserID As Integer, ByVal UserS As String) As DataTable Implements ImsReOrderAdmin.commitmentsStock

        Return masDB.commitmentsStock(UserID, UserS)
    End Function

    Function loadPrePaidTrnReport(ByVal itd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IorderEntry.loadPrePaidTrnReport
        ' dtDSParameters supplies Date1, Date2 and AccountID. The order entry reports below reuse
        ' the same three fields.
        Return oeDB.loadPrePaidTrnReport(itd.Date1, itd.Date2, itd.AccountID, UserID, userS)
    End Function
    Function oeContractTest(ByVal AccountID As Integer, ByVal ItemNo As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IorderEntry.oeContractTest
        ' Returns contract rows for the account and item pair, so a caller can test whether a
        ' contract applies before placing a line.
        Return oeDB.ContractTest(AccountID, ItemNo, UserID, userS)

    End Function
    Function oeAckOrdersload(ByVal AccountID As Integer, ByVal rpttype As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IorderEntry.oeAckOrdersload
        Return oeDB.loadAcknowledgedOrders(AccountID, rpttype, UserID, userS)

    End Function
    Sub oeAckOrdersUpdate(ByVal oblelio As plantWRCdata, ByVal UserID As Integer, ByVal userS As String) Implements IorderEntry.oeAckOrdersUpdate
        ' Updates with strEntity, Date1, intEntity and intEntity2 from plantWRCdata, in that
        ' order.
        oeDB.updateAcknowledgedOrders(oblelio.strEntity, oblelio.Date1, oblelio.intEntity, oblelio.intEntity2, UserID, userS)


    End Sub
    Sub oeAckOrderRemove(ByVal WorkOrderID As String, ByVal UserID As Integer, ByVal userS As String) Implements IorderEntry.oeAckOrderRemove
        oeDB.deleteAcknowledgedOrder(WorkOrderID, UserID, userS)

    End Sub
    Function oeWorkOrderget(ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As String Implements IorderEntry.oeWorkOrderget
        ' The work order reference is returned as a String, unlike the Integer quotation id from
        ' oeQuotationIDget.
        Return oeDB.GetWorkOrder(AccountID, UserID, userS)


    End Function

    Sub oeOrderLinesinsert(ByVal dt As DataTable, ByVal AccountID As Integer, ByVal AddressID As Integer, ByVal ShipMethodID As Integer, ByVal CustomerOrderRef As String, ByVal SalesOrderRef As String, ByVal datereq As Date, ByVal UserID As Integer, ByVal userS As String) Implements IorderEntry.oeOrderLinesinsert
        ' The order lines table and header values (address, ship method, both order references,
        ' required date) go to oeDB.InsertWO in a single call.
        oeDB.InsertWO(dt, AccountID, AddressID, ShipMethodID, CustomerOrderRef, SalesOrderRef, datereq, UserID, userS)
        
    End Sub
    Sub prePaidInsert(ByVal dt1 As DataTable, ByVal dt2 As DataTable, ByVal AccountID As Integer, ByVal AddressID As Integer, ByVal ShipMethodID As Integer, ByVal CustomerOrderRef As String, ByVal SalesOrderRef As String, ByVal datereq As Date, ByVal UserID As Integer, ByVal userS As String) Implements IorderEntry.prePaidInsert
        ' Two tables travel together, dt1 then dt2, followed by the same header values as
        ' oeOrderLinesinsert.
        oeDB.prePaidSales(dt1, dt2, AccountID, AddressID, ShipMethodID, CustomerOrderRef, SalesOrderRef, datereq, UserID, userS)

    End Sub
    Function oeQuotationIDget(ByVal UserID As Integer, ByVal userS As String) As Integer Implements IorderEntry.oeQuotationIDget
        ' Returns the Integer from oeDB.createQuoNo, which insertQuotation and insertQuotationNC
        ' accept as QuotationID.
        Return oeDB.createQuoNo(UserID, userS)

    End Function

    Sub consIssue(ByVal dt As DataTable, ByVal SalesOrderRef As String, ByVal ShippingRefNo As String, ByVal AccountID As Integer, ByVal shipMethodID As Integer, ByVal tranTypeID As Integer, ByVal OrderTypeID As Integer, ByVal AddressID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IorderEntry.consIssue
        ' Forwards the lines and nine header values, including tranTypeID and OrderTypeID, to
        ' oeDB.consIssue in signature order.
        oeDB.consIssue(dt, SalesOrderRef, ShippingRefNo, AccountID, shipMethodID, tranTypeID, OrderTypeID, AddressID, UserID, userS)

    End Sub
    Function loadConsHistory(ByVal itd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IorderEntry.loadConsHistory
        ' History is filtered by range, account and intEntity.
        Return oeDB.loadConsHistory(itd.Date1, itd.Date2, itd.AccountID, itd.intEntity, UserID, userS)
    End Function
    Sub ContactLogUpdate(ByVal TransactionID As Integer, ByVal DelUpdateIns As Integer, ByVal AccountID As Integer, ByVal Description As String, ByVal Contact As String, ByVal UserID As Integer, ByVal userS As String) Implements IorderEntry.ContactLogUpdate
        ' DelUpdateIns is an integer passed through unchanged, together with the log entry's id,
        ' account, description and contact.
        oeDB.ContactLogUpdate(TransactionID, DelUpdateIns, AccountID, Description, Contact, UserID, userS)

    End Sub
    Function loadContactLog(ByVal itd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IorderEntry.loadContactLog
        Return oeDB.loadContactLog(itd.Date1, itd.Date2, itd.AccountID, UserID, userS)
        
    End Function
    Function loadSalesTrends(ByVal itd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IorderEntry.loadSalesTrends
        ' Sales trends use the range, AccountID, intEntity and strEntity, in that order.
        Return oeDB.loadSalesTrends(itd.Date1, itd.Date2, itd.AccountID, itd.intEntity, itd.strEntity, UserID, userS)

    End Function
    Sub insertQuotation(ByVal dtRecords As DataTable, ByVal AccountID As Integer, ByVal ShipMethodID As Integer, ByVal AddressID As Integer, ByVal QuotationID As Integer, ByVal QuotationName As String, ByVal StatusID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IorderEntry.insertQuotation
        ' Quotation for an existing account: lines plus account, ship method, address, quotation
        ' id, name and status.
        oeDB.insertQuotation(dtRecords, AccountID, ShipMethodID, AddressID, QuotationID, QuotationName, StatusID, UserID, userS)

    End Sub
    Sub insertQuotationNC(ByVal dtRecords As DataTable, ByVal QuotationID As Integer, ByVal CustomerName As String, ByVal Discount As String, ByVal ShipMethodID As Integer, ByVal eMail As String, ByVal TelNo As String, ByVal Contact As String, ByVal AddLine1 As String, ByVal AddLine2 As String, ByVal AddLine3 As String, ByVal AddPostCode As String, _
    ByVal AddCountry As String, ByVal UserID As Integer, ByVal userS As String) Implements IorderEntry.insertQuotationNC
        ' Variant for quotations without an account id: the customer name, discount and full
        ' contact and address text travel with the lines instead. Discount is a String here.
        oeDB.insertQuotationNC(dtRecords, QuotationID, CustomerName, Discount, ShipMethodID, eMail, TelNo, Contact, AddLine1, AddLine2, AddLine3, AddPostCode, AddCountry, UserID, userS)

    End Sub
    Function load_quote_index(ByVal itd As dtDSParameters, ByVal filterID As Integer, ByVal SourceID As Integer, ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IorderEntry.load_quote_index
        ' The quote index uses the range from itd, with filterID, SourceID and AccountID as
        ' separate arguments.
        Return oeDB.load_quote_index(itd.Date1, itd.Date2, filterID, SourceID, AccountID, UserID, userS)


    End Function
    Function load_quote_items(ByVal QuotationID As Integer, ByVal SourceID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IorderEntry.load_quote_items
        Return oeDB.load_quote_items(QuotationID, SourceID, UserID, userS)
    End Function
    Sub updateQuoteName(ByVal QuotationID As Integer, ByVal QuotationName As String, ByVal StatusID As Integer, ByVal Delete As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IorderEntry.updateQuoteName
        ' The Delete integer is passed through with the new name and status.
        oeDB.updateQuoteName(QuotationID, QuotationName, StatusID, Delete, UserID, userS)

    End Sub
    Sub updateQuoteStatusNC(ByVal QuotationID As Integer, ByVal StatusID As Integer, ByVal LastContacted As DateTime, ByVal Delete As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IorderEntry.updateQuoteStatusNC
        ' Works like updateQuoteName but takes a LastContacted DateTime instead of a name.
        oeDB.updateQuoteStatusNC(QuotationID, StatusID, LastContacted, Delete, UserID, userS)

    End Sub

    Function loadStockOrderAllocations(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IplanningUpdates.loadStockOrderAllocations
        ' Allocations are listed per item, and StockOrderAllocationsupdate links a JobNo to a
        ' StockOrder.
        Return PlnUpdatesDB.loadStockOrderAllocations(ItemNumber, UserID, userS)

    End Function
    Sub StockOrderAllocationsupdate(ByVal JobNo As String, ByVal StockOrder As String, ByVal UserID As Integer, ByVal userS As String) Implements IplanningUpdates.StockOrderAllocationsupdate
        PlnUpdatesDB.StockOrderAllocationsupdate(JobNo, StockOrder, UserID, userS)

    End Sub
    Function loadCurrentWorkOrderIndex(ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IplanningUpdates.loadCurrentWorkOrderIndex
        ' The current index needs no filter. The archived index below needs a fromDate and
        ' tillDate range.
        Return PlnUpdatesDB.loadCurrentWOIndex(UserID, userS)


    End Function
    Function loadArchivedWorkOrderIndex(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IplanningUpdates.loadArchivedWorkOrderIndex
        Return PlnUpdatesDB.loadARwoIndex(gl.fromDate, gl.tillDate, UserID, userS)

    End Function
    Function loadWorkOrderLines(ByVal WorkOrderID As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IplanningUpdates.loadWorkOrderLines
        Return PlnUpdatesDB.loadCurrentWOStatus(WorkOrderID, UserID, userS)

    End Function
    Sub deleteWorkOrderLine(ByVal JobNo As String, ByVal UserID As Integer, ByVal userS As String) Implements IplanningUpdates.deleteWorkOrderLine
        ' Work order lines are changed by JobNo. Unlike the other line updates, the date updates
        ' take their values from plantWRCdata.
        PlnUpdatesDB.deleteWOLine(JobNo, UserID, userS)

    End Sub
    Sub WorkOrderAckDateupdate(ByVal oblelio As plantWRCdata, ByVal UserID As Integer, ByVal userS As String) Implements IplanningUpdates.WorkOrderAckDateupdate
        ' The acknowledgement date comes from Date1, keyed by JobNo.
        PlnUpdatesDB.updateLineAckDate(oblelio.JobNo, oblelio.Date1, UserID, userS)

    End Sub
    Sub WorkOrderLineDateupdate(ByVal oblelio As plantWRCdata, ByVal UserID As Integer, ByVal userS As String) Implements IplanningUpdates.WorkOrderLineDateupdate
        ' The required date update also passes strEntity and intEntity, so it takes strEntity,
        ' JobNo, Date1 and intEntity in that order.
        PlnUpdatesDB.updateLineDateReq(oblelio.strEntity, oblelio.JobNo, oblelio.Date1, oblelio.intEntity, UserID, userS)

    End Sub
    Sub operationsWIPcompletefinalupdate(ByVal JobNo As String, ByVal ItemNumber As String, ByVal Qtycomplete As Integer, ByVal StoreLocation As String, ByVal TransactionTypeID As Integer, ByVal rjQty As Integer, ByVal rjtypeID As Integer, ByVal UserID As Integer, ByVal UserS As String) Implements IplanningUpdates.operationsWIPcompletefinalupdate
        ' Sends the completed and rejected quantities together, with the location, transaction
        ' type and reject type, in one call.
        PlnUpdatesDB.updateWipCompleteFinalUpdate(JobNo, ItemNumber, Qtycomplete, StoreLocation, TransactionTypeID, rjQty, rjtypeID, UserID, UserS)

    End Sub
    Sub AddItemToAssemblyOrder(ByVal AccountID As Integer, ByVal WorkOrderID As String, ByVal ItemNumber As String, ByVal OrderQty As Integer, ByVal ParentItem As String, ByVal UserID As Integer, ByVal UserS As String) Implements IplanningUpdates.AddItemToAssemblyOrder
        ' Adds an item and quantity under ParentItem to an existing WorkOrderID for the account.
        PlnUpdatesDB.AddtoAssemblyOrder(AccountID, WorkOrderID, ItemNumber, OrderQty, ParentItem, UserID, UserS)

    End Sub
    Sub WorkOrderStatusIDupdate(ByVal JobNo As String, ByVal StatusID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IplanningUpdates.WorkOrderStatusIDupdate
        PlnUpdatesDB.updatelineStatusUpdate(JobNo, StatusID, UserID, userS)

    End Sub
    Sub saFunction(ByVal WorkOrderID As String, ByVal JobNo As String, ByVal ItemNumber As String, ByVal UseQty As Integer, ByVal UserID As Integer, ByVal UserS As String) Implements IplanningUpdates.saFunction
        ' Forwards the work order, job, item and UseQty to PlnUpdatesDB.saFunction unchanged.
        PlnUpdatesDB.saFunction(WorkOrderID, JobNo, ItemNumber, UseQty, UserID, UserS)

    End Sub
    Function InvoiceGrossProfitload(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IreportsPlanning.InvoiceGrossProfitload
        ' Declared under IreportsPlanning. Only fromDate and tillDate are read from gl.
        Return PlnReportsDB.loadInvoiceGrossProfit(gl.fromDate, gl.tillDate, UserID, userS)

    End Function
    Sub JobNoUpdateBuildBuy(ByVal JobNo As String, ByVal BuildBuy As Integer, ByVal UserID As Integer, ByVal UserS As String) Implements IplanningUpdates.JobNoUpdateBuildBuy
        ' Passes the BuildBuy integer for one JobNo.
        PlnUpdatesDB.JobNoUpdateBuildBuy(JobNo, BuildBuy, UserID, UserS)

    End Sub

    Function loadWorkOrderSubAssembly(ByVal ItemNumber As String, ByVal OrderQty As Integer, ByVal UserID As Integer, ByVal UserS As String) As DataTable Implements IplanningUpdates.loadWorkOrderSubAssembly
        ' The sub-assembly list depends on OrderQty as well as the item.
        Return PlnUpdatesDB.loadWorkOrderSubAssembly(ItemNumber, OrderQty, UserID, UserS)

    End Function
    Function loadJobNoDetails(ByVal JobNo As String, ByVal UserID As Integer, ByVal UserS As String) As DataTable Implements IplanningUpdates.loadJobNoDetails
        Return PlnUpdatesDB.loadJobNoDetails(JobNo, UserID, UserS)
    End Function

    Function loadPlantIndex(ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IPlant.loadPlantIndex
        Return PlantSetUpDB.loadPlantIndex(UserID, userS)


    End Function
    Sub Plantdelete(ByVal PlantID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IPlant.Plantdelete
        ' Plants are deleted and loaded by PlantID. newPlantinsert returns the new id as an
        ' Integer.
        PlantSetUpDB.deletePlant(PlantID, UserID, userS)

    End Sub
    Function newPlantinsert(ByVal PlantName As String, ByVal PlantTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As Integer Implements IPlant.newPlantinsert
        Return PlantSetUpDB.insertNewPlant(PlantName, PlantTypeID, UserID, userS)
    End Function
    Sub PlantDetailsupdate(ByVal PlantID As Integer, ByVal PlantName As String, ByVal ParentPlantID As Integer, ByVal ParentPlantName As String, ByVal PlantTypeID As String, ByVal notes As String, ByVal labourrate As String, ByVal labourratelastupdated As Date, ByVal plantexpensesrate As String,
    ByVal expensesratelastupdated As Date, ByVal ConsignmentStore As Integer, ByVal ConsignmentCustomer As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IPlant.PlantDetailsupdate
        ' PlantTypeID is a String here but an Integer in newPlantinsert. The rates are Strings
        ' with separate last-updated Dates, forwarded in signature order.
        PlantSetUpDB.updatePlantDetails(PlantID, PlantName, ParentPlantID, ParentPlantName, PlantTypeID, notes, labourrate, labourratelastupdated, plantexpensesrate, expensesratelastupdated, ConsignmentStore, ConsignmentCustomer, UserID, userS)

    End Sub
    Function loadPlantDetailsload(ByVal PlantID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IPlant.loadPlantDetailsload
        Return PlantSetUpDB.loadPlantDetails(PlantID, UserID, userS)
    End Function
    Function loadPlantDetailsWorkCentresload(ByVal PlantID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IPlant.loadPlantDetailsWorkCentresload
        ' Work centres of one plant are loaded separately from the plant's own details.
        Return PlantSetUpDB.loadPlantDetailsWorkCentres(PlantID, UserID, userS)
    End Function


    Function proRpt(ByVal CategoryID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IreportsPlanning.proRpt
        ' Production report by CategoryID alone.
        Return PlnReportsDB.proRpt(CategoryID, UserID, userS)
    End Function
    Function ProdDiscrepanciesByItemload(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IreportsPlanning.ProdDiscrepanciesByItemload
        Return PlnReportsDB.loadDiscrepancyByItemNumber(ItemNumber, UserID, userS)

    End Function
    Function ProdDiscrepanciesByTypeload(ByVal DiscrepancyTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IreportsPlanning.ProdDiscrepanciesByTypeload
        Return PlnReportsDB.loadDiscrepancyByType(DiscrepancyTypeID, UserID, userS)

    End Function
    Function PurchasingPeriodload(ByVal rp As dtDSParameters, ByVal AccountID As Integer, ByVal rpttype As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IreportsPlanning.PurchasingPeriodload
        ' AccountID and rpttype are separate arguments here, while the dates come from rp.
        Return PlnReportsDB.loadPeriodPurchasing(rp.Date1, rp.Date2, AccountID, rpttype, UserID, userS)

    End Function
    Function PeriodOrdersReceivedload(ByVal rp As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IreportsPlanning.PeriodOrdersReceivedload
        ' Orders received use Date1, Date2, AccountID and strEntity from rp.
        Return PlnReportsDB.loadPeriodOrdersReceived(rp.Date1, rp.Date2, rp.AccountID, rp.strEntity, UserID, userS)

    End Function
    Function ProdLatenessByCurrentDate(ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IreportsPlanning.ProdLatenessByCurrentDate
        ' Needs no range. The lateness is measured against the current date, as the DB method name
        ' states.
        Return PlnReportsDB.LateNessByCurrentDateload(UserID, userS)


    End Function
    Function ProdOrdersCompletedLoad(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IreportsPlanning.ProdOrdersCompletedLoad
        Return PlnReportsDB.loadOrdersCompleted(gl.fromDate, gl.tillDate, UserID, userS)
    End Function
    Function ProductionReportCustomerBackOrder(ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IreportsPlanning.ProductionReportCustomerBackOrder
        Return PlnReportsDB.assyRemaining(UserID, userS)
    End Function
    Function loadSalesSC(ByVal rp As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IreportsPlanning.loadSalesSC
        Return PlnReportsDB.loadSalesSC(rp.Date1, rp.Date2, rp.AccountID, UserID, userS)
    End Function
    Function loadPeriodRJ(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IreportsPlanning.loadPeriodRJ
        ' The RJ period report uses the range plus intEntity and intEntity2.
        Return PlnReportsDB.loadPeriodRJ(gl.fromDate, gl.tillDate, gl.intEntity, gl.intEntity2, UserID, userS)
    End Function
    Function loadPeriodBC(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IreportsPlanning.loadPeriodBC
        ' loadPeriodBC and loadPeriodBCcode take the same range and differ only in the
        ' PlnReportsDB method they call.
        Return PlnReportsDB.loadPeriodBC(gl.fromDate, gl.tillDate, UserID, userS)

    End Function
    Function loadPeriodBCcode(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IreportsPlanning.loadPeriodBCcode
        Return PlnReportsDB.loadPeriodBCcode(gl.fromDate, gl.tillDate, UserID, userS)
    End Function
    Function RptRawMaterialDemand(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IreportsPlanning.RptRawMaterialDemand
        Return PlnReportsDB.RptRawMaterialDemand(gl.fromDate, gl.tillDate, UserID, userS)
    End Function
    Function SalesPeriodload(ByVal rp As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IreportsPlanning.SalesPeriodload

        ' Sales by period add AccountID and intEntity to the range.
        Return PlnReportsDB.loadPeriodSales(rp.Date1, rp.Date2, rp.AccountID, rp.intEntity, UserID, userS)
    End Function
    Function InvoiceTrns(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Ipj.InvoiceTrns
        ' Purchase invoices are listed by date range only.
        Return pjDB.InvoicesLoad(sAd.fromDate, sAd.tillDate, UserID, userS)
    End Function
    Function loadDeliveryDetails(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Ipj.loadDeliveryDetails
        ' Delivery details are keyed by AccountID and strEntity.
        Return pjDB.loadDelivery(sAd.AccountID, sAd.strEntity, UserID, userS)
    End Function
    Function loadOsInvoices(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements Ipj.loadOsInvoices
        ' Outstanding invoices use AccountID and intEntity. The Isj counterpart osInvoicesLoad
        ' takes a tilldays integer instead.
        Return pjDB.osInvoicesLoad(sAd.AccountID, sAd.intEntity, UserID, userS)

    End Function
    Function loadAccountBalanceLogSu(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IplBalanceLogload.loadAccountBalanceLogSu
        ' Ledger log for the supplier side: the account, range and intEntity go to pjDB.
        ' loadAccountBalanceLogCu is the parallel call on sjDB.
        Return pjDB.loadLedgerLogSu(sAd.AccountID, sAd.fromDate, sAd.tillDate, sAd.intEntity, UserID, userS)

    End Function
    Function purchaseInvoiceUnique(ByVal InvoiceNo As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Ipj.purchaseInvoiceUnique

        ' Returns the rows matching InvoiceNo. An empty table means no existing invoice has that
        ' number.
        Return pjDB.purchaseInvoiceUnique(InvoiceNo, UserID, userS)

    End Function

    Function OrderLinesload(ByVal AccountID As Integer, ByVal StatusID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IpurchasingOrders.OrderLinesload
        ' Order lines are loaded per supplier account and StatusID.
        Return poDB.loadOrderLines(AccountID, StatusID, UserID, userS)
    End Function
    Sub OrderLinedelete(ByVal JobNo As String, ByVal UserID As Integer, ByVal userS As String) Implements IpurchasingOrders.OrderLinedelete
        poDB.deleteOrderLine(JobNo, UserID, userS)
    End Sub
    Sub OrderLineUpdate(ByVal dt As DataTable, ByVal ShipMethodID As Integer, ByVal AccountID As Integer, ByVal Reference As String, ByVal StatusID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IpurchasingOrders.OrderLineUpdate
        ' Updates the given lines together with shared ship method, account, reference and status
        ' values.
        poDB.OrderLineUpdate(dt, ShipMethodID, AccountID, Reference, StatusID, UserID, userS)

    End Sub
    Sub updatePrintedOrder(ByVal JobNo As String, ByVal OrderQty As Integer, ByVal SourceID As Integer, ByVal StatusID As Integer, ByVal AckDate As String, ByVal ContractNo As String, ByVal UserID As Integer, ByVal userS As String) Implements IpurchasingOrders.updatePrintedOrder
        ' AckDate is a String here, passed unchanged with the quantity, source, status and
        ' contract number.
        poDB.updatePrintedOrder(JobNo, OrderQty, SourceID, StatusID, AckDate, ContractNo, UserID, userS)
    End Sub

    Function loadrjJournaldetails(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IreturnsJournal.loadrjJournaldetails
        ' The returns journal is listed by range and intEntity. Its items load by AccountID, range
        ' and intEntity.
        Return rjDB.rjLoad(sAd.fromDate, sAd.tillDate, sAd.intEntity, UserID, userS)
    End Function
    Sub rjJournalItemsInsert(ByVal sAd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) Implements IreturnsJournal.rjJournalItemsInsert
        ' Inserts from GeneralPurpose plus strEntity, AccountID, intEntity and intEntity2, in that
        ' order.
        rjDB.ItemsInsert(sAd.GeneralPurpose, sAd.strEntity, sAd.AccountID, sAd.intEntity, sAd.intEntity2, UserID, userS)
    End Sub
    Function loadrjItemDetails(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IreturnsJournal.loadrjItemDetails
        Return rjDB.ItemsLoad(sAd.AccountID, sAd.fromDate, sAd.tillDate, sAd.intEntity, UserID, userS)
    End Function
    Function InvoiceLines(ByVal InvoiceNo As String, ByVal AccountID As Integer, ByVal Ledger As String, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements Isj.InvoiceLines

        ' Ledger is a String here, while getBalanceOnly and loadAdditionalTaxes take the ledger as
        ' an Integer.
        Return sjDB.InvoiceLinesInvoiceNo(InvoiceNo, AccountID, Ledger, UserID, userS)
    End Function
    Function Invoices(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Isj.Invoices
        Return sjDB.salesjournalInvoicesLoad(sAd.fromDate, sAd.tillDate, UserID, userS)

    End Function
    Function loadAccountBalanceLogCu(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IslBalanceLogload.loadAccountBalanceLogCu
        Return sjDB.loadLedgerLogCu(sAd.AccountID, sAd.fromDate, sAd.tillDate, sAd.intEntity, UserID, userS)

    End Function
    Sub addCodesModify(ByVal SourceID As Integer, ByVal AccountID As Integer, ByVal CodeID As Integer, ByVal ID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements Isj.addCodesModify
        ' Forwards SourceID, AccountID, CodeID and ID to sjDB.addCodesModify in signature order.
        sjDB.addCodesModify(SourceID, AccountID, CodeID, ID, UserID, userS)
    End Sub

    Function loadShippingRefs(ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Isj.loadShippingRefs
        Return sjDB.loadShippingRefs(UserID, userS)
    End Function
    Function loadShippingRefDetails(ByVal ShippingRefNo As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Isj.loadShippingRefDetails

        Return sjDB.loadShippingRefDetails(ShippingRefNo, UserID, userS)

    End Function
    Function osInvoicesLoad(ByVal AccountID As Integer, ByVal tilldays As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements Isj.osInvoicesLoad
        Return sjDB.osInvoicesLoad(AccountID, tilldays, UserID, userS)

    End Function
    Sub updateShipMethodID(ByVal SalesOrderRef As String, ByVal ShipMethodID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements Ishipping.updateShipMethodID
        ' Changes the ship method for every line the DB method matches on SalesOrderRef.
        ShippingDB.updateShipMethodID(SalesOrderRef, ShipMethodID, UserID, userS)
    End Sub
    Function vPick(ByVal JobNo As String, ByVal ItemNumber As String, ByVal Qty As Integer, ByVal UserID As Integer, ByVal userS As String) As Integer Implements Ishipping.vPick
        ' Returns the Integer result of ShippingDB.vPick for the job, item and quantity.
        Return ShippingDB.vPick(JobNo, ItemNumber, Qty, UserID, userS)
    End Function
    Function shippinggetRefNo(ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) As String Implements Ishipping.shippinggetRefNo
        ' The shipping reference is returned as a String for the account.
        Return ShippingDB.getShippingRefNo(AccountID, UserID, userS)

    End Function
    Sub updateShipping(ByVal itd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) Implements Ishipping.updateShipping
        ' Shipped lines come from GeneralPurpose, then intEntity, strEntity, strEntity2, AccountID
        ' and intEntity2, in that order.
        ShippingDB.shipLines(itd.GeneralPurpose, itd.intEntity, itd.strEntity, itd.strEntity2, itd.AccountID, itd.intEntity2, UserID, userS)

    End Sub
    Function OrderLines(ByVal SalesOrderRef As String, ByVal ShowAllOrders As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Ishipping.OrderLines
        ' ShowAllOrders is an integer flag passed through with the order reference.
        Return ShippingDB.loadShipping(SalesOrderRef, ShowAllOrders, UserID, userS)
    End Function
    Function SalesOrders(ByVal AccountID As Integer, ByVal ForwardWindow As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements Ishipping.SalesOrders
        ' ForwardWindow is an integer passed with the account to ShippingDB.SalesOrders.
        Return ShippingDB.SalesOrders(AccountID, ForwardWindow, UserID, userS)

    End Function
    Sub updateRef(ByVal ItemNumber As String, ByVal Location As String, ByVal Reference As String, ByVal UserID As Integer, ByVal userS As String) Implements IStores.updateRef
        ' Store records are addressed by item and location. updateRef, delLoc and ReOrderUpdate
        ' all take that pair first.
        StorDB.ReferenceUpdate(ItemNumber, Location, Reference, UserID, userS)

    End Sub
    Function verifyStoreLocation(ByVal ItemNumber As String, ByVal Location As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IStores.verifyStoreLocation
        Return StorDB.verifyLocation(ItemNumber, Location, UserID, userS)

    End Function
    Function loadNoLocations(ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IStores.loadNoLocations
        Return StorDB.NoLocations(UserID, userS)

    End Function
    Function storesLocationIndexload(ByVal ItemNumber As String, ByVal Search As Boolean, ByVal StartValue As String, ByVal Direction As Integer, ByVal findWhat As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IStores.storesLocationIndexload
        ' Search is a Boolean here, while other index loads in this class use integer flags.
        Return StorDB.getLocationIndex(ItemNumber, Search, StartValue, Direction, findWhat, UserID, userS)


    End Function
    Sub insertLoc(ByVal dt As DataTable, ByVal invBuffer As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IStores.insertLoc
        ' New locations are sent as a DataTable with one invBuffer value for all rows.
        StorDB.insertLocation(dt, invBuffer, UserID, userS)


    End Sub
    Sub delLoc(ByVal ItemNumber As String, ByVal ItemLocation As String, ByVal UserID As Integer, ByVal userS As String) Implements IStores.delLoc
        StorDB.deleteLocation(ItemNumber, ItemLocation, UserID, userS)

    End Sub
    Sub ReOrderUpdate(ByVal ItemNumber As String, ByVal Location As String, ByVal ReOrderLevel As Integer, ByVal ReOrderQty As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IStores.ReOrderUpdate
        StorDB.ReOrderUpdate(ItemNumber, Location, ReOrderLevel, ReOrderQty, UserID, userS)

    End Sub
    Sub deleteRecord(ByVal AccountID As Integer, ByVal UserID As Integer, ByVal userS As String) Implements IadminSupplier.deleteRecord
        suAdminDB.deleteRecord(AccountID, UserID, userS)

    End Sub
    ''' <summary>
    ''' The 1 suffix is needed because IadminCustomer already uses indexFind with the same parameter
    ''' types. The Implements clause binds it to IadminSupplier.indexFind regardless of the method
    ''' name.
    ''' </summary>
    Function indexFind1(ByVal Column As Integer, ByVal searchString As String, ByVal Direction As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IadminSupplier.indexFind
        Return suAdminDB.recordFind(Column, searchString, UserID, userS)
    End Function
    Function indexNext1(ByVal ValueString As String, ByVal Direction As Integer, ByVal column As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IadminSupplier.indexNext
        ' Same reordering as the customer version: the DB call takes Direction, column, then
        ' ValueString.
        Return suAdminDB.loadIndexSeamless(Direction, column, ValueString, UserID, userS)
    End Function
    Sub updateRecord(ByVal sAd As dtDSParameters, ByVal UserID As Integer, ByVal userS As String) Implements IadminSupplier.updateRecord
        ' Reads named columns from row 0 of GeneralPurpose, so an empty table throws. The order
        ' differs from the customer update: SupplierStatusID comes before SupplierTypeID, and
        ' RegionID goes last, after TaxCodeID.
        suAdminDB.updateAttributes(sAd.AccountID, sAd.GeneralPurpose.Rows(0).Item("AccountName"), sAd.GeneralPurpose.Rows(0).Item("SupplierStatusID"), sAd.GeneralPurpose.Rows(0).Item("SupplierTypeID"), sAd.GeneralPurpose.Rows(0).Item("CreditLimit"), sAd.GeneralPurpose.Rows(0).Item("ShipMethodID"), sAd.GeneralPurpose.Rows(0).Item("TaxNo"), sAd.GeneralPurpose.Rows(0).Item("TaxCodeID"), sAd.GeneralPurpose.Rows(0).Item("RegionID"), UserID, userS)

    End Sub
    Function checkPrimarySupplier(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IadminSupplier.checkPrimarySupplier
        ' Returns the primary supplier rows for one item.
        Return suAdminDB.checkPrimarySupplier(ItemNumber, UserID, userS)
    End Function
    Function insertRecord(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As glExtTransactionsdata Implements IadminSupplier.insertRecord
        ' Overwrites sAd.AccountID with the insert result and returns the same object. The first
        ' argument comes from ItemNumber, where insertRecordSL uses strEntity, and decVAT is not
        ' sent.
        sAd.AccountID = suAdminDB.insertRecord(sAd.ItemNumber, sAd.EntityType, sAd.CurrencyID, sAd.intEntity, sAd.intEntity2, sAd.intEntity3, sAd.intEntity4, UserID, userS)
        Return sAd
    End Function
    Function verifyName(ByVal accName As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IadminSupplier.verifyName
        Return suAdminDB.verifyName(accName, UserID, userS)

    End Function
    ''' <summary>
    ''' Suffixed for the same reason as indexFind1, because IadminCustomer also has importAccounts
    ''' taking a DataTable.
    ''' </summary>
    Sub importAccounts1(ByVal dt As DataTable, ByVal UserID As Integer, ByVal userS As String) Implements IadminSupplier.importAccounts
        suAdminDB.importAccounts(dt, UserID, userS)

    End Sub
    Function getAttributes(ByVal AccountID As Integer, ByVal ledger As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IadminSupplier.getAttributes
        ' ledger is a String filter passed with the account.
        Return suAdminDB.getAttributes(AccountID, ledger, UserID, userS)

    End Function
    Function indexFull(ByVal showBal As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IsuppReports.indexFull
        ' The supplier indexFull overload, with one showBal argument, is kept apart from the
        ' customer version by parameter count.
        Return suRptDB.loadIndexFull(showBal, UserID, userS)

    End Function
    Function purchasesAttribute(ByVal sad As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IsuppReports.purchasesAttribute
        ' The report by attribute passes strEntity, the range and AccountID, in that order.
        Return suRptDB.rptByAttribute(sad.strEntity, sad.fromDate, sad.tillDate, sad.AccountID, UserID, userS)
    End Function
    Function indexRptByBalance1(ByVal Balance As Decimal, ByVal Prefix As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IsuppReports.indexRptByBalance
        Return suRptDB.indexRptByBalance(Balance, Prefix, UserID, userS)
    End Function

    Function loadUserIndex(ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IUserMgt.loadUserIndex
        Return UserFormDB.loadUserIndex(UserID, userS)

    End Function
    Sub removeUser(ByVal UserID As Integer, ByVal UserIDSender As Integer, ByVal userS As String) Implements IUserMgt.RemoveUser
        ' Here UserID is the user being removed and UserIDSender is the caller, unlike most
        ' methods where UserID is the caller.
        UserFormDB.removeUser(UserID, UserIDSender, userS)

    End Sub
    Function insertUser(ByVal um As userMgtdata, ByVal UserID As Integer, ByVal userS As String) As userMgtdata Implements IUserMgt.insertUser
        ' The new id from UserFormDB.insertUser is written into um.UserID and the same object is
        ' returned. The UserID argument is the caller, not the new user.
        Dim usrDB As New UserFormDB
        um.UserID = UserFormDB.insertUser(um.UserName, um.Password, um.FirstName, um.LastName, um.UserTypeID, UserID, userS)
        Return um
    End Function
    Sub UpdateUser(ByVal um As userMgtdata, ByVal UserType As Integer, ByVal UserIDSender As Integer, ByVal userS As String) Implements IUserMgt.UpdateUser
        ' The user type comes from the UserType argument, not from um.UserTypeID. UserIDSender
        ' identifies the caller.
        UserFormDB.updateUser(um.UserID, um.UserName, um.Password, um.FirstName, um.LastName, UserType, UserIDSender, userS)
        
    End Sub

    Public Function verifyUser(ByVal Ln As Login) As DataTable Implements ILogInVerifyUser.verifyUser
        ' Login takes no caller UserID. The domain, domain user, machine, application, user name
        ' and UserS from the Login object are what the check receives.
        Return UserLoginDB.verifyUser(Ln.DomainName, Ln.DomainUserName, Ln.MachineName, Ln.Application, Ln.UserName, Ln.UserS)

    End Function
    Public Function loadPermissions(ByVal Login As Login) As DataSet Implements ILoadPermissions.loadPermissions
        ' Permissions are loaded for Login.UserID and formID, so a client needs the user id from a
        ' prior login step.
        Return UserLoginDB.userPermissions(Login.UserID, Login.formID, Login.UserS)
    End Function
    Public Function Connect() As DataTable Implements IUserMgt.Connect

        ' Takes no arguments and returns the DataTable from UserLoginDB.Connect.
        Return UserLoginDB.Connect()
        
    End Function

    Sub PlantEquipDetailsupdate(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) Implements IPlantEquip.PlantEquipDetailsUpdate
        ' Thirteen values from gl go to updateEquipmentDetails in this exact order, mixing ids,
        ' strings, AccountID, Date1, Notes and decVAT, with intEntity3 last.
        PlantEquipmentDB.updateEquipmentDetails(gl.intEntity, gl.strEntity, gl.strEntity2, gl.strEntity3, gl.strEntity4, gl.AccountID, gl.Date1, gl.intEntity2, gl.strEntity5, gl.strEntity6, gl.Notes, gl.decVAT, gl.intEntity3)
    
    End Sub
    Sub PlantEquipRefDelete(ByVal EquipID As Integer, ByVal attribute As String, ByVal UserID As Integer, ByVal userS As String) Implements IPlantEquip.PlantEquipRefDelete
        ' Equipment references are deleted by EquipID together with the attribute text.
        PlantEquipmentDB.EquipmentRefDelete(EquipID, attribute, UserID, userS)
    
    End Sub
    Function PlantEquipAttributeDetails(ByVal AttributeID As Integer, ByVal AttributeName As String, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IPlantEquip.PlantEquipAttributeDetails
        Return PlantEquipmentDB.loadEquipmentAttributeDetails(AttributeID, AttributeName)
    
    End Function
    Sub PlantEquipImageinsert(ByVal oblelio As oblelioImageData, ByVal UserID As Integer, ByVal userS As String) Implements IPlantEquip.PlantEquipImageinsert

        ' The image insert takes intEntity, the image bytes field, fileSize and strEntity from
        ' oblelioImageData.
        PlantEquipmentDB.insertNewEquipmentImage(oblelio.intEntity, oblelio.ItemImage, oblelio.fileSize, oblelio.strEntity)
    End Sub
    Function PlantEquipIndexload(ByVal AttributeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IPlantEquip.PlantEquipIndexload
        Return PlantEquipmentDB.loadEquipmentIndex(AttributeID, UserID, userS)
    End Function
    Function PlantEquipNewRefInsert(ByVal NewEquipRef As String, ByVal NewEquipName As String, ByVal NewEquipTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As Integer Implements IPlantEquip.PlantEquipNewRefInsert
        ' Returns the new equipment id as an Integer, for use with loadEquipmentRefDetails.
        Return PlantEquipmentDB.insertNewEquipReference(NewEquipRef, NewEquipName, NewEquipTypeID)
    End Function
    Function loadEquipmentRefDetails(ByVal EquipID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable Implements IPlantEquip.loadEquipmentRefDetails
        Return PlantEquipmentDB.loadEquipmentRefDetails(EquipID, UserID, userS)


    End Function

    ''' <summary>
    ''' The IadministrationOBLELIO methods mirror the Iadministration attribute methods but go to
    ''' WorkCentresDB. The argument layouts are identical, with UserID and userS first on insert.
    ''' </summary>
    Function loadAttributesOBLELIO(ByVal UserID As Integer, ByVal userS As String) As DataSet Implements IadministrationOBLELIO.loadAttributesOBLELIO

        Return WorkCentresDB.attributes(UserID, userS)

    End Function
    Sub insertAttribute(ByVal UserID As Integer, ByVal userS As String, ByVal NewAttribute As String, ByVal tableName As String, ByVal AttributeTypeID As Integer, ByVal AttributeCode As String, ByVal Value As String, ByVal Code As String) Implements IadministrationOBLELIO.insertAttribute
        ' Same positional layout as insertTypeAttribute, so the two DB methods must keep matching
        ' signatures if the interfaces are to stay interchangeable.
        WorkCentresDB.attribInsert(UserID, userS, NewAttribute, tableName, AttributeTypeID, AttributeCode, Value, Code)

    End Sub
    Sub removeAttribute(ByVal AttributeTypeID As Integer, ByVal Attribute As String, ByVal UserID As Integer, ByVal userS As String) Implements IadministrationOBLELIO.removeAttribute
        ' Attribute rows are removed by type id and attribute text, as in removeTypeAttribute.
        WorkCentresDB.attribDel(AttributeTypeID, Attribute, UserID, userS)
        
    End Sub
    Sub updateAttribute(ByVal AttributeTypeID As Integer, ByVal Attribute As String, ByVal Description As String, ByVal Value As String, ByVal Code As String, ByVal UserID As Integer, ByVal userS As String) Implements IadministrationOBLELIO.updateAttribute
        ' Updates with description, value and code in the same order as updateTypeAttribute.
        WorkCentresDB.attribUpdate(AttributeTypeID, Attribute, Description, Value, Code, UserID, userS)

    End Sub

End Class
