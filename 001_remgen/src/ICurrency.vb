''' <summary>
''' Declares three members that each end with UserID and userS. insertCurrency returns an Integer
''' and takes ConversionRate as a String rather than a numeric type.
''' </summary>
Public Interface ICurrency
    Sub removeCurrency(ByVal CurrencyID As Integer, ByVal UserID As Integer, ByVal userS As String)
    Function insertCurrency(ByVal Currency As String, ByVal CurrencySymbol As String, ByVal BaseCurrency As String, ByVal ConversionRate As String, ByVal UserID As Integer, ByVal userS As String) As Integer
    Sub updateCurrency(ByVal gl As glExtTransactionsdata, ByVal UserID As Integer, ByVal userS As String)
End Interface
