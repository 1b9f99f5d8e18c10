' Checks that a named general-ledger default account is set up exactly once on the remote SrvMgr
' service, and records the account it finds. Every public verify method passes a fixed entity name
' to the private getAccount, which asks the server and, on a single match, stores the result in
' the public AccountID and AccountName fields. Those fields are shared by all verify calls, so
' after several calls they describe the last one that succeeded. A failed call leaves them
' unchanged. Failures show a message box and return False instead of throwing.
Imports rem_gen
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Public Class glDefault
    ''' <summary>
    ''' Set only when getAccount finds exactly one row. It keeps the earlier value after any failed
    ''' verify.
    ''' </summary>
    Public AccountID As Integer
    Public AccountName As String


    ''' <summary>
    ''' Each verify method sends My.Settings.UserID to the server, not its own m_UserID argument.
    ''' Only m_UserS is passed through.
    ''' </summary>
    Public Function verifyOutputTax(ByVal m_UserID As String, ByVal m_UserS As String) As Boolean

        Return getAccount("OutputTax", My.Settings.UserID, m_UserS)
    End Function
    Public Function verifyInputTax(ByVal m_UserID As String, ByVal m_UserS As String) As Boolean

        Return getAccount("InputTax", My.Settings.UserID, m_UserS)
    End Function


    Public Function verifySales(ByVal m_UserID As String, ByVal m_UserS As String) As Boolean

        Return getAccount("Sales", My.Settings.UserID, m_UserS)
    End Function


    Public Function verifySalesReturn(ByVal m_UserID As String, ByVal m_UserS As String) As Boolean

        Return getAccount("Sales-Returns", My.Settings.UserID, m_UserS)
    End Function

    Public Function verifyShippingSales(ByVal m_UserID As String, ByVal m_UserS As String) As Boolean

        Return getAccount("Sales-Shipping", My.Settings.UserID, m_UserS)
    End Function


    Public Function verifyCounterSales(ByVal m_UserID As String, ByVal m_UserS As String) As Boolean

        Return getAccount("Counter-Sales", My.Settings.UserID, m_UserS)
    End Function

    Public Function verifyPurchasingDirect(ByVal m_UserID As String, ByVal m_UserS As String) As Boolean

        Return getAccount("Purchasing-Direct", My.Settings.UserID, m_UserS)
    End Function

    Public Function verifyPurchasingReturn(ByVal m_UserID As String, ByVal m_UserS As String) As Boolean

        Return getAccount("Purchasing-Returns", My.Settings.UserID, m_UserS)
    End Function

    Public Function verifyPurchasingShipping(ByVal m_UserID As String, ByVal m_USerS As String) As Boolean

        Return getAccount("Purchasing-Shipping", My.Settings.UserID, m_USerS)
    End Function

    Public Function verifyDiscountAllowed(ByVal m_UserID As String, ByVal m_UserS As String) As Boolean

        Return getAccount("Discount-Allowed", My.Settings.UserID, m_UserS)
    End Function

    Public Function verifyDiscountReceived(ByVal m_UserID As String, ByVal m_UserS As String) As Boolean

        Return getAccount("Discount-Received", My.Settings.UserID, m_UserS)
    End Function

    Public Function verifyProfitLoss(ByVal m_UserID As String, ByVal m_UserS As String) As Boolean

        Return getAccount("ProfitLoss", My.Settings.UserID, m_UserS)
    End Function

    Public Function verifyTrading(ByVal m_UserID As String, ByVal m_UserS As String) As Boolean

        Return getAccount("Trading", My.Settings.UserID, m_UserS)
    End Function

    Public Function verifyClosingStock(ByVal m_UserID As String, ByVal m_UserS As String) As Boolean

        Return getAccount("Stock", My.Settings.UserID, m_UserS)
    End Function

    Public Function verifyCreditors(ByVal m_UserID As String, ByVal m_UserS As String) As Boolean

        Return getAccount("Creditors", My.Settings.UserID, m_UserS)
    End Function

    Public Function verifyDebtors(ByVal m_UserID As String, ByVal m_UserS As String) As Boolean

        Return getAccount("Debtors", My.Settings.UserID, m_UserS)
    End Function

    Public Function verifyBadDebt(ByVal m_UserID As String, ByVal m_UserS As String) As Boolean

        Return getAccount("BadDebts", My.Settings.UserID, m_UserS)
    End Function


    ''' <summary>
    ''' For example, verifySales sends "Sales". The call returns True and fills
    ''' AccountID/AccountName only if the server returns exactly one row. Zero rows, several rows or
    ''' any exception each show a message and return False.
    ''' </summary>
    Private Function getAccount(ByVal glDefault As String, ByVal m_UserID As String, ByVal m_usr As String) As Boolean

        Dim locationURI As String = My.Settings.ConnectProtocol.ToString & "://" & My.Settings.ConnectServer.ToString & ":" & My.Settings.ConnectPort.ToString & "/SrvMgr"
        Dim dt_Account As New DataTable
        Try
            ' Activator.GetObject only creates a remoting proxy. Connection errors appear when
            ' verifyGLAccountDefault is invoked and are handled by the Catch below.
            Dim glac As IglAccountsform = DirectCast(Activator.GetObject(GetType(IglAccountsform), locationURI), IglAccountsform)
            Dim gldtld As New glExtTransactionsdata
            gldtld.strEntity = glDefault
            dt_Account.Clear()
            ' The default name travels in strEntity. Copy gives this method its own table to read
            ' from.
            dt_Account = glac.verifyGLAccountDefault(gldtld, My.Settings.UserID, m_usr).Copy
            ' No rows means the default has not been configured.
            If dt_Account.Rows.Count = 0 Then
                MsgBox(" GL Default " & glDefault & "  account is not defined.")
                Return False
            End If
            ' Two or more rows make the match ambiguous, so neither field is updated.
            If dt_Account.Rows.Count > 1 Then
                MsgBox(" Error - more that one GL Default  " & glDefault & "  account has been defined.")
                Return False
            End If
            If dt_Account.Rows.Count = 1 Then
                ' The row values are converted implicitly. A DBNull in AccountName or AccountID
                ' throws, which is caught below and returns False before AccountName is set.
                Dim newName As String = dt_Account.Rows(0)("AccountName")
                AccountID = dt_Account.Rows(0)("AccountID")
                AccountName = newName
                Return True
            End If
        Catch ex As Exception
            ' Appends the server or connection error text to the message.
            MsgBox("Unable to verify GL " & glDefault & " default." & ex.Message)
            Return False
        End Try
        Return True
    End Function


End Class
