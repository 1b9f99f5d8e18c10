Imports System.Web.Security
Public Class Auth

    ''' <summary>
    ''' Fills six bytes from the cryptographic generator and Base64-encodes them, giving an
    ''' eight-character salt string.
    ''' </summary>
    Public Shared Function slt(ByVal size As Integer) As String

        Dim rng As New System.Security.Cryptography.RNGCryptoServiceProvider
        Dim buf(5) As Byte
        rng.GetBytes(buf)
        Return System.Convert.ToBase64String(buf)
    End Function

    ''' <summary>
    ''' Appends the salt to the SHA1 hex hash of password plus salt, so the stored value carries its
    ''' own salt.
    ''' </summary>
    Public Shared Function pwh(ByVal pwd As String, ByVal slt As String) As String

        Dim pwp = pwd & slt 'Concatenate pwd and salt
        Dim hashValue As String = FormsAuthentication.HashPasswordForStoringInConfigFile(pwp, "SHA1") 'Hash pwp
        Dim saltedHash = hashValue & slt 'Append salt to resulting hash
        Return saltedHash
    End Function
End Class
