''' <summary>
''' Checks for a signed license file, offers an install dialog when none is found, and otherwise
''' falls back to an evaluation counter. The validator reads the license file against the embedded
''' RSA key and signatures, and the code treats a Nothing result as no license. When both the file
''' and the dialog give nothing, the evaluation monitor decides whether the WPF application shuts
''' down or shows its trial progress.
''' </summary>
Public Class purchase99
    Public Shared Function vp() As Boolean
        Dim myLicense As EncryptedLicense
        Dim validator As New EncryptedLicenseProvider()
        myLicense = validator.GetLicense("<LicenseParameters><RSAKeyValue><Modulus>tKBB7/jkF7SV1bEEXiPMeCsAiBZEfJkkDg0tX0KyBqMNu3gQ2csFy1iwgaifau2dsH1YIeIT6SCfLmTFJVmkzboSh8x3W1eQZ5O1Qe+cz+/7gfUuIlqcgoXc6RfxvxIA5ShaHFq4qNuV8yxE9vL9xmIyc/MsavSGba844T2mxw8=</Modulus> <Exponent>AQAB</Exponent></RSAKeyValue><DesignSignature>UrQFB/Ggw81pdSp7p3oFNG9hgQfXn0j0HKyyLXhMgz0rQ7Lj/H2hoFZ+iUu+vUpEA/liHp4iCHz70nbrT4JHNYE5wqkEr6ZjooHqh4X0mVW9OPk1FIdhTltM3VgIUQRn81p4DWKsscjf4dqBP5AQ1JC2Ht+WuG/mu2nH1oWELqw=</DesignSignature> <RuntimeSignature>jP/Uj2Uvdqu2ojL0hKl8BESLJ/EGOUTNqacKuHuA5+YTTCmkoeMFQYyb0iKVz1Lc+BKHXHZCObkZnu3+xC9DHZ77XsSEbxM2uDNEdKhmX9g/jmact2sjqkB/Xn23UXXICa1mXmxlCTq1lmLSA/PluiM+FMQDyzj32YjAd2Z/yZA=</RuntimeSignature></LicenseParameters> ", "4aPro.lic")
        If myLicense Is Nothing Then
            Dim licenseInstallDialog As New LicenseInstallForm()
            myLicense = licenseInstallDialog.ShowDialog("PMS Inventory and Production Pro", "www.vendor-site.example", "4aPro.lic")
        End If
        If myLicense Is Nothing Then
            Dim evaluation As New EvaluationMonitor("MPSNPRO4a")
            ' The limit is strict: a usage count of 30 still runs, and the 31st use, or an invalid
            ' evaluation, ends the application.
            If (evaluation.Invalid Or evaluation.UsageCount > 30) Then
                System.Windows.MessageBox.Show("Your evaluation has expired")
                System.Windows.Application.Current.Shutdown()
            Else
                System.Windows.MessageBox.Show(String.Format("You are on day {0} of your evaluation. Usage Trials {1} of 30", evaluation.DIU, evaluation.UsageCount))
            End If
        ElseIf myLicense.ProductInfo = "2.0" Then
            'license is valid, implement application.
        End If
    End Function
End Class
