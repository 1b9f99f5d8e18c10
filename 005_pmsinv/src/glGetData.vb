' Client-side wrappers that fetch ledger data from the remote SrvMgr service over .NET Remoting.
' Each method creates a proxy for one server interface at the instance's locationURI. It passes
' its arguments through, in some cases packed into a glExtTransactionsdata request, and returns
' the server's DataSet or DataTable as received. No method catches exceptions, so connection or
' server errors reach the caller.
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Partial Public Class glGetData

    ''' <summary>
    ''' Evaluated once when the instance is constructed. Settings changed later are not seen by this
    ''' instance.
    ''' </summary>
    Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
    ''' <summary>
    ''' Packs the account and the fromDate/till range into a glExtTransactionsdata and sends it to
    ''' loadAccountBalanceLogSu. The dates pass through as given.
    ''' </summary>
    Public Function balanceLogSuload(ByVal AccountID As Integer, ByVal fromDate As Date, ByVal till As Date, ByVal UserID As Integer, ByVal UserS As String) As DataSet
        Dim sbL As rem_gen.IplBalanceLogload = DirectCast(Activator.GetObject(GetType(rem_gen.IplBalanceLogload), locationURI), rem_gen.IplBalanceLogload)
        Dim glDt As New rem_gen.glExtTransactionsdata
        glDt.AccountID = AccountID
        glDt.fromDate = fromDate
        glDt.tillDate = till
        Return sbL.loadAccountBalanceLogSu(glDt, UserID, UserS)
    End Function

    ''' <summary>
    ''' Same request shape as balanceLogSuload, but sent through the IslBalanceLogload interface to
    ''' loadAccountBalanceLogCu.
    ''' </summary>
    Public Function balanceLogCuload(ByVal AccountID As Integer, ByVal fromDate As Date, ByVal till As Date, ByVal UserID As Integer, ByVal USerS As String) As DataSet

        Dim sbL As rem_gen.IslBalanceLogload = DirectCast(Activator.GetObject(GetType(rem_gen.IslBalanceLogload), locationURI), rem_gen.IslBalanceLogload)
        Dim gldt As New rem_gen.glExtTransactionsdata
        gldt.AccountID = AccountID
        gldt.fromDate = fromDate
        gldt.tillDate = till
        Return sbL.loadAccountBalanceLogCu(gldt, UserID, USerS)
    End Function
    Public Function AdditionalTaxes(ByVal AccountID As Integer, ByVal LedgerID As Integer, ByVal UserID As Integer, ByVal UserS As String) As DataTable
        Dim dtl As rem_gen.Isl_pl_AdditionalTaxes = DirectCast(Activator.GetObject(GetType(rem_gen.Isl_pl_AdditionalTaxes), locationURI), rem_gen.Isl_pl_AdditionalTaxes)
        Return dtl.loadAdditionalTaxes(AccountID, LedgerID, UserID, UserS)

    End Function
    
    ''' <summary>
    ''' Uses the same Isl_pl_AdditionalTaxes proxy type as AdditionalTaxes, but calls the balance
    ''' method, which returns a DataSet rather than a DataTable.
    ''' </summary>
    Public Function AdditionalTaxesBalance(ByVal AccountID As Integer, ByVal LedgerID As Integer, ByVal UserID As Integer, ByVal UserS As String) As DataSet
        Dim dtl As rem_gen.Isl_pl_AdditionalTaxes = DirectCast(Activator.GetObject(GetType(rem_gen.Isl_pl_AdditionalTaxes), locationURI), rem_gen.Isl_pl_AdditionalTaxes)
        Return dtl.loadAdditionalTaxesBalance(AccountID, LedgerID, UserID, UserS)
    End Function
    ''' <summary>
    ''' ledger goes through as the second argument of the IglCombinedLedgers call of the same name.
    ''' </summary>
    Public Function getBalanceOnly(ByVal AccountID As Integer, ByVal ledger As Integer, ByVal UserID As Integer, ByVal UserS As String) As DataTable
        Dim srvLedgers As rem_gen.IglCombinedLedgers = DirectCast(Activator.GetObject(GetType(rem_gen.IglCombinedLedgers), locationURI), rem_gen.IglCombinedLedgers)
        Return srvLedgers.getBalanceOnly(AccountID, ledger, UserID, UserS)
    End Function

End Class
