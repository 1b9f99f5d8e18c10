' Declares a wide set of Functions and Subs, mostly keyed by an ItemNumber or ItemNo String. Reads
' return a DataSet or DataTable, writes are Subs, and the bulk members take a whole DataTable or a
' dtDSParameters object. Most members end with UserID and userS, but loadLocations, insertTrn,
' insertTrTrn, SAins and SAIssue put them elsewhere, so positional calls must follow each list
' exactly. UnitPrice is a Decimal in the price members, while UnitValue and Units in the cost
' members, and OpeningValue in insertTrn, are Strings.
Imports System.data

Public Interface IInventoryForm
    ''' <summary>
    ''' Shares its name with IBse.loadDetails but takes different parameters and returns a DataSet.
    ''' A class implementing both interfaces maps each one to its own method through Implements.
    ''' </summary>
    Function loadDetails(ByVal ItemNumber As String, ByVal IsConsignmentLocation As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
    ''' <summary>
    ''' ItemString, wht and NextItem are three adjacent Strings, so swapping two of them compiles
    ''' without warning.
    ''' </summary>
    Function searchIndex(ByVal AttributeID As Integer, ByVal ItemString As String, ByVal wht As String, ByVal NextItem As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' Weight is the only Decimal. After it, ReOrderLevel through ItemMaterialID are seven Integers
    ''' in a row followed by the Integer UserID, so a misplaced positional argument among them
    ''' compiles.
    ''' </summary>
    Sub updateDetails(ByVal ItemNo As String, ByVal Itemdesc As String, ByVal SupplierDesc As String, ByVal BuildBuy As Integer, ByVal UnitDesc As String, ByVal Weight As Decimal, ByVal ReOrderLevel As Integer, ByVal ReOrderQty As Integer, ByVal BaseUnit As Integer, ByVal LevelsID As Integer, ByVal NonStock As Integer, ByVal ItemTypeID As Integer, ByVal ItemMaterialID As Integer, ByVal UserID As Integer, ByVal userS As String)
    Function stockAnalysis(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Sub updateStockAnalysis(ByVal ItemNumber As String, ByVal ItemDescription As String, ByVal SupplierDescription As String, ByVal ItemClassID As Integer, ByVal ItemTypeID As Integer, ByVal ItemMaterialID As Integer, ByVal Discontinued As Integer, ByVal UserID As Integer, ByVal userS As String)
    Function loadvBuild(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Sub updatevBuild(ByVal ItemNumber As String, ByVal ItemDescription As String, ByVal SupplierDescription As String, ByVal BuildDetails As String, ByVal BuildProcessID As String, ByVal LeadTime As Integer, ByVal ResetCosts As Integer, ByVal UserID As Integer, ByVal userS As String)
    Function loadMov(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function loadOrders(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function loadImage(ByVal itemImagedata As itemImageData, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub insertImage(ByVal ItemNumber As String, ByVal ImageID As String, ByVal UserID As Integer, ByVal userS As String)
    Sub deleteImage(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String)
    Sub deleteItem(ByVal ItemNumber As String, ByVal UserID As Integer, ByVal userS As String)
    Function loadUsage(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' UserID and userS come first here. StockTakeAllLocations is Optional with a default of 0, so
    ''' a call that passes only the first six arguments compiles and sends 0.
    ''' </summary>
    Function loadLocations(ByVal UserID As Integer, ByVal userS As String, ByVal ItemNumber As String, ByVal InvBuffer As Integer, ByVal IsConsignmentLocation As Integer, ByVal StoreID As Integer, Optional ByVal StockTakeAllLocations As Integer = 0) As DataTable
    ''' <summary>
    ''' UserS sits between TransactionTypeID and Reference, so UserS and Reference are adjacent
    ''' Strings that a positional call can swap, and UserID comes last. SetOpeningValue is an
    ''' Integer, but OpeningValue is a String.
    ''' </summary>
    Sub insertTrn(ByVal ItemNo As String, ByVal dc As String, ByVal Qty As Integer, ByVal StoreLocation As String, ByVal TransactionTypeID As Integer, ByVal UserS As String, ByVal Reference As String, ByVal SetOpeningValue As Integer, ByVal OpeningValue As String, ByVal UserID As Integer)
    ''' <summary>
    ''' FromLocation and ToLocation are adjacent Strings, and InvBufferFrom and InvBufferTo are
    ''' adjacent Integers, so swapping either pair compiles silently. UserS again sits in the middle
    ''' of the list.
    ''' </summary>
    Sub insertTrTrn(ByVal ItemNo As String, ByVal Qty As Integer, ByVal FromLocation As String, ByVal ToLocation As String, ByVal TransactionTypeID As Integer, ByVal UserS As String, ByVal Reference As String, ByVal InvBufferFrom As Integer, ByVal InvBufferTo As Integer, ByVal UserID As Integer)
    ''' <summary>
    ''' StoreID is an Integer and StoreLocation a String side by side. BuildBuy falls between UserID
    ''' and UserS, which comes last.
    ''' </summary>
    Sub SAins(ByVal WorkOrder As String, ByVal ItemNumber As String, ByVal Qty As Integer, ByVal StoreID As Integer, ByVal StoreLocation As String, ByVal ParentItem As String, ByVal TransactionTypeID As Integer, ByVal UserID As Integer, ByVal BuildBuy As Integer, ByVal UserS As String)
    Function loadCosts(ByVal ItemNumber As String, ByVal SingleItemToggle As String, ByVal SearchID As Integer, ByVal SearchAttribute As String, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub insertCosts(ByVal ItemNo As String, ByVal UnitValue As String, ByVal Units As String, ByVal CostTypeID As Integer, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' FixedCostID and CodeID are both Integers, so swapping them compiles. deleteCosts needs only
    ''' the FixedCostID.
    ''' </summary>
    Sub updateCosts(ByVal FixedCostID As Integer, ByVal CodeID As Integer, ByVal UnitValue As String, ByVal Units As String, ByVal UserID As Integer, ByVal userS As String)
    Sub deleteCosts(ByVal FixedCostID As Integer, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' ItemNumber through descriptiontext2 are five Strings in a row before the Integer
    ''' displayincatalog.
    ''' </summary>
    Sub SaveCatalogDescription(ByVal ItemNumber As String, ByVal ImageID As String, ByVal displaytitle As String, ByVal descriptiontext1 As String, ByVal descriptiontext2 As String, ByVal displayincatalog As Integer, ByVal UserID As Integer, ByVal userS As String)
    Sub SADelete(ByVal JobNo As String, ByVal ItemNumber As String, ByVal StoreLocation As String, ByVal Qtya As Integer, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' TransactionTypeID follows UserID here and userS comes last, which differs from the order in
    ''' SAins.
    ''' </summary>
    Sub SAIssue(ByVal JobNo As String, ByVal ItemNumber As String, ByVal StoreLocation As String, ByVal AllocatedQty As Integer, ByVal UserID As Integer, ByVal TransactionTypeID As Integer, ByVal userS As String)
    Function loadPrices(ByVal ItemNumber As String, ByVal SingleItem As String, ByVal ItemTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function loadItemCatalog(ByVal ItemTypeID As Integer, ByVal PriceTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' SalePriceBreakID is a Long, while deletePrices takes an Integer and insertPrices returns
    ''' one. An insertPrices result widens into this parameter implicitly, but passing this Long on
    ''' to deletePrices is a narrowing conversion.
    ''' </summary>
    Sub updatePrices(ByVal SalePriceBreakID As Long, ByVal UnitPrice As Decimal, ByVal SalesPriceTypeID As Integer, ByVal LeadTime As Integer, ByVal QtyBreak As Integer, ByVal UserID As Integer, ByVal userS As String)
    Sub deletePrices(ByVal SalesPriceBreakID As Integer, ByVal UserID As Integer, ByVal userS As String)
    Function insertPrices(ByVal ItemNo As String, ByVal UnitPrice As Decimal, ByVal SalesPriceTypeID As Integer, ByVal LeadTime As Integer, ByVal QtyBreak As Integer, ByVal UserID As Integer, ByVal userS As String) As Integer
    Sub AvgInvPriceUpdate(ByVal itd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' Count returns a DataTable, not a numeric value, so callers read its rows.
    ''' </summary>
    Function Count(ByVal itd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' StockTrnDatatable and DeptTransfers share one signature around a dtDSParameters object, so a
    ''' call made to the wrong one compiles.
    ''' </summary>
    Sub StockTrnDatatable(ByVal dt As dtDSParameters, ByVal UserID As Integer, ByVal UserS As String)
    Sub DeptTransfers(ByVal dt As dtDSParameters, ByVal UserID As Integer, ByVal UserS As String)
    Function LocationsRptByCategory(ByVal TypeID As Integer, ByVal Val As Integer, ByVal All As Integer, ByVal UserID As Integer, ByVal UserS As String) As DataTable
    ''' <summary>
    ''' ByVal on a DataTable copies only the reference. The implementation therefore works on the
    ''' caller's own table, and any row changes it makes stay visible to the caller afterwards.
    ''' </summary>
    Sub SPInsertBulk(ByVal dt As DataTable, ByVal UserID As Integer, ByVal userS As String)
    Sub overwriteItemStock(ByVal ItemNumber As String, ByVal qty As Integer, ByVal location As String, ByVal TransactionTypeID As Integer, ByVal UserID As Integer, ByVal userS As String)
    Function getItemStock(ByVal ItemNumber As String, ByVal LocationTypeID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet

End Interface
