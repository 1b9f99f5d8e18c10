Imports pms_inv
Imports Licensing

' The client's start: the password check FirstPage makes at login and the licence check purchase99.vp
' makes before it. Both run here without WPF; FirstPage and the MessageBoxes of purchase99 do not.
Public Class ClientStartTests

    ' As FirstPage.vp does: the stored value is the SHA1 hash of password & salt, followed by the
    ' 8-character salt; the salt is cut off its end and the typed password hashed with it again.
    Private Shared Function firstPageAccepts(ByVal stored As String, ByVal typed As String) As Boolean
        Dim salT As String = stored.Substring(stored.Length - 8)
        Return Auth.pwh(typed, salT).Equals(stored)
    End Function

    <Fact>
    Public Sub LoginAcceptsTheRightPasswordAndRefusesAWrongOne()
        Const stored As String = "F70B3BD5A9BC576D3A3E0A079BB3F2507C203824AbCdEf12"
        Assert.True(firstPageAccepts(stored, "Secret1"))
        Assert.False(firstPageAccepts(stored, "secret1"))
        Assert.False(firstPageAccepts(stored, ""))
    End Sub

    <Fact>
    Public Sub ANewSaltIsTheEightCharactersFirstPageCutsOff()
        Dim salt As String = Auth.slt(6)
        Assert.Equal(8, salt.Length)
        Assert.True(firstPageAccepts(Auth.pwh("Secret1", salt), "Secret1"))
    End Sub

    <Fact>
    Public Sub LicenceCheckFindsNoLicenceAndAnExpiredEvaluation()
        ' The same calls, in the same order, that purchase99.vp makes.
        Dim validator As New EncryptedLicenseProvider()
        Dim myLicense As EncryptedLicense = validator.GetLicense("<LicenseParameters></LicenseParameters>", "4aPro.lic")
        Assert.Null(myLicense)
        Dim licenseInstallDialog As New LicenseInstallForm()
        myLicense = licenseInstallDialog.ShowDialog("PMS Inventory and Production Pro", "www.vendor-site.example", "4aPro.lic")
        Assert.Null(myLicense)
        Dim evaluation As New EvaluationMonitor("MPSNPRO4a")
        Assert.True(evaluation.Invalid Or evaluation.UsageCount > 30)
    End Sub

End Class

' The client's permission checks on what the server's landetor.ILoadPermissions hands back. A
' refused user is told so in a message box, which the WinFormsDriver answers.
<Collection("WinForms")>
Public Class PermissionsTests

    ' Stands for the server's answer to landetor.ILoadPermissions (the user_permissions procedure):
    ' table 0 the user's access to the form, table 1 the permission IDs the user holds there.
    ' Permissions reaches it at the ServerURI of the tests' App.config.
    Public Class PermissionsServer
        Inherits MarshalByRefObject
        Implements landetor.ILoadPermissions

        Private Shared ReadOnly registered As New Lazy(Of Boolean)(
            Function()
                System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(New System.Runtime.Remoting.Channels.Tcp.TcpChannel(40019), False)
                System.Runtime.Remoting.RemotingServices.Marshal(New PermissionsServer, "Permissions")
                Return True
            End Function)

        Public Shared Sub Register()
            Dim done As Boolean = registered.Value
        End Sub

        Public Function loadPermissions(ByVal Login As landetor.Login) As DataSet Implements landetor.ILoadPermissions.loadPermissions
            Dim ds As New DataSet
            Dim form As DataTable = ds.Tables.Add("Table")
            form.Columns.Add("FormID", GetType(Integer))
            Dim ids As DataTable = ds.Tables.Add("Table1")
            ids.Columns.Add("PermissionsID", GetType(String))
            If Login.formID = 12 Then
                form.Rows.Add(12)
                If Login.UserID = 1 Then ids.Rows.Add("SIJ2")
                ids.Rows.Add("PRJ2")
            End If
            Return ds
        End Function
    End Class

    <Fact>
    Public Sub APermissionPassesForTheUserWhoHoldsItAndNotForOneWhoLacksIt()
        PermissionsServer.Register()
        Using driver As New WinFormsDriver
            Dim holder As New Permissions
            Assert.True(holder.loadPermissions(1, 12))
            Assert.True(holder.verifyPermission("SIJ2"))
            Dim lacking As New Permissions
            Assert.True(lacking.loadPermissions(2, 12))
            Assert.True(lacking.verifyPermission("PRJ2"))
            Assert.False(lacking.verifyPermission("SIJ2"))
            Assert.Equal("You do not have permission to do this action.(4)", driver.Messages.Single())
        End Using
    End Sub

End Class
