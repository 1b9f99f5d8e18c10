Imports System
Imports rem_gen
Imports System.Runtime.Remoting
Imports System.Data
Public Class Addresses

    Private locationURI As String = My.Settings.ConnectProtocol.ToString() & "://" & My.Settings.ConnectServer.ToString() & ":" & My.Settings.ConnectPort.ToString() & "/SrvMgr"

    ''' <summary>
    ''' Asks the administration service for the address-type list; exceptions are not caught here.
    ''' </summary>
    Public Function loadAddressTypes(ByVal UserID As Integer, ByVal UserS As String) As DataTable
        ' Activator.GetObject only builds a transparent proxy; the server is contacted when the
        ' method is called, so connection errors surface on that call.
        Dim obj As Iadministration = CType(Activator.GetObject(GetType(Iadministration), locationURI), Iadministration)
        Return obj.loadAddressTypes(UserID, UserS)
    End Function
    ''' <summary>
    ''' Passes AccountID and EntityType to the server in a glExtTransactionsdata carrier and returns
    ''' the server's table as is; remoting failures reach the caller.
    ''' </summary>
    Public Function loadAddress(ByVal AccountID As Integer, _
                            ByVal EntityType As Integer, _
                            ByVal UserID As Integer, _
                            ByVal UserS As String) As DataTable

        Dim obj As Iaddresses = CType(Activator.GetObject(GetType(Iaddresses), locationURI), Iaddresses)
        Dim util As New glExtTransactionsdata

        util.AccountID = AccountID
        util.EntityType = EntityType
        Return obj.load(util, UserID, UserS)
    End Function
    ''' <summary>
    ''' Returns the server's table for a single address ID, without exception handling.
    ''' </summary>
    Public Function loadAddressID(ByVal AddressID As Integer, _
                        ByVal UserID As Integer, _
                        ByVal UserS As String) As DataTable
        Dim obj As Iaddresses = CType(Activator.GetObject(GetType(Iaddresses), locationURI), Iaddresses)
        Return obj.loadID(AddressID, UserID, UserS)
    End Function
    ''' <summary>
    ''' Sends the ID as intEntity for deletion; any exception is logged through ErrorMsgWrite and
    ''' reported as False, otherwise True.
    ''' </summary>
    Public Function AddressDelete(ByVal AddressID As Integer, _
                                ByVal UserID As Integer, _
                                ByVal UserS As String) As Boolean
        Try
            Dim obj As Iaddresses = CType(Activator.GetObject(GetType(Iaddresses), locationURI), Iaddresses)
            Dim util As New glExtTransactionsdata
            util.intEntity = AddressID
            obj.delete(util, UserID, UserS)
        Catch ex As Exception
            Dim message As String = "Error - unable to delete Address "
            ErrorMsgWrite.WriteMsg(message, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    Public Function updateAddressDetails(ByVal dtDetails As DataTable, _
                        ByVal UserID As Integer, _
                        ByVal UserS As String) As Boolean
        Try
            Dim obj As Iaddresses = CType(Activator.GetObject(GetType(Iaddresses), locationURI), Iaddresses)
            Dim util As New dtDSParameters
            ' The table is copied before being wrapped, so the caller's DataTable is not the one
            ' placed in the parameters sent to the server.
            util.GeneralPurpose = dtDetails.Copy
            obj.update(util, UserID, UserS)
        Catch ex As Exception
            Dim message As String = "Error - unable to update Address Details."
            ErrorMsgWrite.WriteMsg(message, ex.Message, True)
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Forwards all address fields to the server insert and returns its integer result.
    ''' </summary>
    Public Function insertAddressDetails(ByVal sourceID As Integer, _
                        ByVal AccountID As Integer, _
                        ByVal addresstypeID As Integer, _
                        ByVal addLine1 As String, _
                        ByVal addLine2 As String, _
                        ByVal addline3 As String, _
                        ByVal postcode As String, _
                        ByVal country As String, _
                        ByVal telno As String, _
                        ByVal email As String, _
                        ByVal FaxNo As String, _
                        ByVal contact As String, _
                        ByVal UserID As Integer, _
                        ByVal userS As String) As Integer
        Try
            Dim obj As Iaddresses = CType(Activator.GetObject(GetType(Iaddresses), locationURI), Iaddresses)
            Return obj.insert(sourceID, AccountID, addresstypeID, addLine1, addLine2, addline3, postcode, country, telno, email, FaxNo, contact, UserID, userS)
        Catch ex As Exception
            Dim message As String = "Error - unable to load new Address"
            ErrorMsgWrite.WriteMsg(message, ex.Message, True)
            ' Nothing converts to 0 for an Integer return, so callers see 0 when the insert fails.
            Return Nothing
        End Try
    End Function
End Class
