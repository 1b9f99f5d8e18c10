''' <summary>
''' Declares one contract in which every member except documentLogInsert ends with a UserID Integer
''' and a userS String, placed after its working arguments. Reads return a DataTable, or a DataSet
''' in the case of activitySummary. Writes are Subs with no result. newCp and insertBrName are the
''' only Functions that return an Integer.
''' </summary>
Public Interface IBse

    Function activitySummary(ByVal AccountID As Integer, ByVal ShippingWindow As Integer, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function loadTxCodes(ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' The logo members take itemImageData, not the oblelioImageData record that PlantEquipImageinsert
    ''' takes.
    ''' </summary>
    Function loadLogo(ByVal itemImagedata As itemImageData, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub deleteLogo(ByVal itemImagedata As itemImageData, ByVal UserID As Integer, ByVal userS As String)
    Sub insertLogo(ByVal itemImagedata As itemImageData, ByVal UserID As Integer, ByVal userS As String)
    Function loadDetails(ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' shStart pairs with shPrefix, and oeStart pairs with oePrefix. oePrefix, AccountName, curSymb
    ''' and curName are four Strings in a row, so a positional call that swaps any two of them still
    ''' compiles.
    ''' </summary>
    Function newCp(ByVal shStart As Integer, ByVal shPrefix As String, ByVal oeStart As Integer, ByVal oePrefix As String, ByVal AccountName As String, ByVal curSymb As String, ByVal curName As String, ByVal UserID As Integer, ByVal UserS As String) As Integer
    Sub updateDetails(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' updateOEStart and updateSHStart share one signature, AccountID then StartNo, so the compiler
    ''' cannot flag a call made to the wrong one.
    ''' </summary>
    Sub updateOEStart(ByVal AccountID As Integer, ByVal StartNo As Integer, ByVal UserID As Integer, ByVal userS As String)
    Sub updateSHStart(ByVal AccountID As Integer, ByVal StartNo As Integer, ByVal UserID As Integer, ByVal userS As String)
    Sub updateCompanyDetailsQuotationText(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String)
    Sub insertTaxCode(ByVal TaxCode As String, ByVal TaxRate As Decimal, ByVal TaxDescription As String, ByVal TaxType As Integer, ByVal TaxShipping As Integer, ByVal accum As Integer, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' Here TaxCodeID leads and TaxRate comes before TaxCode, the reverse of insertTaxCode. Calls
    ''' built from the same values must follow each member's own order.
    ''' </summary>
    Sub updateTaxCode(ByVal TaxCodeID As Integer, ByVal TaxRate As Decimal, ByVal TaxCode As String, ByVal TaxDescription As String, ByVal TaxType As Integer, ByVal TaxShipping As Integer, ByVal accum As Integer, ByVal UserID As Integer, ByVal userS As String)
    Sub deleteTaxCode(ByVal TaxCodeID As Integer, ByVal UserID As Integer, ByVal userS As String)
    Sub updateItemTaxCodeMapping(ByVal ItemNumber As String, ByVal TaxCodeID As Integer, ByVal UserID As Integer, ByVal userS As String)
    Function insertBrName(ByVal AccountName As String, ByVal UserID As Integer, ByVal userS As String) As Integer
    Sub updateBR(ByVal accountID As Integer, ByVal AccountName As String, ByVal task As Integer, ByVal UserID As Integer, ByVal userS As String)
    Function loadBranchIndex(ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub updateExtAccsStart(ByVal AccountID As Integer, ByVal customerStart As Integer, ByVal SupplierStart As Integer, ByVal UserID As Integer, ByVal userS As String)
    ''' <summary>
    ''' Every argument but UserID is a String, and MachineName and docType stand at the end where
    ''' userS sits elsewhere, so only named arguments guard against reordering.
    ''' </summary>
    Sub documentLogInsert(ByVal docName As String, ByVal filepath As String, ByVal sourceID As String, ByVal UserID As Integer, ByVal MachineName As String, ByVal docType As String)
    Function loadDocsSent(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
End Interface
