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
