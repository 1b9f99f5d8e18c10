' Stand-in for the licensing library that purchase99.vp checks the client's licence with. It always
' refuses: no licence is ever found or installed, and the evaluation always reports itself invalid.
' It reads no key, file, setting or date, and nothing in it can be made to pass.

' A licence. None is ever made: no member here returns one.
Public NotInheritable Class EncryptedLicense
    Private Sub New()
    End Sub

    Public ReadOnly Property ProductInfo As String
End Class

Public Class EncryptedLicenseProvider
    Public Function GetLicense(ByVal licenseParameters As String, ByVal licenseFile As String) As EncryptedLicense
        Return Nothing
    End Function
End Class

Public Class LicenseInstallForm
    Public Function ShowDialog(ByVal productName As String, ByVal website As String, ByVal licenseFile As String) As EncryptedLicense
        Return Nothing
    End Function
End Class

Public Class EvaluationMonitor
    Public Sub New(ByVal productId As String)
    End Sub

    Public ReadOnly Property Invalid As Boolean
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property UsageCount As Integer
    ' Days in use.
    Public ReadOnly Property DIU As Integer
End Class
