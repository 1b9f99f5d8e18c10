''' <summary>
''' Declares journal and template members whose reads return a DataSet or DataTable. GJTrnID returns
''' an Integer, the same type as the transactionID taken by gjTrnLoad, gjTemplateInsert,
''' loadGJTemplate and deleteTemplate.
''' </summary>
Public Interface IcJgJ
    Function loadCJRrecon(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet
    Function cjTrnsLoad(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Function gjTrnsLoad(ByVal sAd As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String) As DataSet
    ''' <summary>
    ''' gjTrnLoad is a Sub and returns nothing. It receives a DataSet reference plus pl and Notes,
    ''' two adjacent Strings.
    ''' </summary>
    Sub gjTrnLoad(ByVal transactionID As Integer, ByVal ds As DataSet, ByVal pl As String, ByVal Notes As String, ByVal UserID As Integer, ByVal userS As String)
    Function GJTrnID(ByVal Template As Integer, ByVal UserID As Integer, ByVal userS As String) As Integer
    Sub gjTemplateInsert(ByVal dttransaction As DataTable, ByVal tempName As String, ByVal transactionID As Integer, ByVal UserID As Integer, ByVal userS As String)
    Function loadGJTemplateIndex(ByVal TemplateType As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    ''' <summary>
    ''' loadGJTemplate and deleteTemplate both take a template type Integer then TransactionID, two
    ''' Integers that a positional call can swap.
    ''' </summary>
    Function loadGJTemplate(ByVal TemplateTypeID As Integer, ByVal TransactionID As Integer, ByVal UserID As Integer, ByVal userS As String) As DataTable
    Sub deleteTemplate(ByVal TemplateType As Integer, ByVal TransactionID As Integer, ByVal UserID As Integer, ByVal userS As String)
    Sub blTemplateInsert(ByVal dtds As dtDSParameters, ByVal UserID As Integer, ByVal userS As String)
End Interface
