Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Configuration

''' <summary>
''' RSA encryption with a key pair held in the key container named by the CryptKey app setting.
''' </summary>
Public Class clsCryptography

    ''' <summary>
    ''' Decrypts the given string using Public and Private keys obtained from
    ''' the Cocnfiguration file.
    ''' </summary>
    ''' <param name="sEncryptedString">The Base64 encoded string of the encrypted data</param>
    ''' <returns>The decrypted string (in UTF8 encoding)</returns>
    Public Shared Function Decrypt(ByVal sEncryptedString As String) As String
        ' Expects the Base64 text produced by Encrypt(String).
        Return Decrypt(sEncryptedString, True)
    End Function

    ''' <summary>
    ''' Decrypts the given string using Public and Private keys obtained from
    ''' the Cocnfiguration file.
    ''' </summary>
    ''' <param name="sEncryptedString">The string of encrypted data</param>
    ''' <param name="bBase64Encoded">A boolean flag indicating whether the 
    ''' string is Base64-encoded or not. Base64 encoding is useful for 
    ''' transmission of encrypted data.</param>
    ''' <returns>The decrypted string (in UTf8 encoding)</returns>
    Public Shared Function Decrypt(ByVal sEncryptedString As String, ByVal bBase64Encoded As Boolean) As String
        Try
            Dim lyInputBytes() As Byte
            ' The flag must match the one used when encrypting, or the bytes passed to RSA will
            ' differ.
            If bBase64Encoded Then
                'Convert the Base64 string into an array of bytes.
                lyInputBytes = Convert.FromBase64String(sEncryptedString)
            Else
                ' Convert the string into an array of bytes.
                lyInputBytes = Encoding.GetEncoding(28591).GetBytes(sEncryptedString)
            End If
            'Create cryptoservice and initialize it with the key in the container
            Dim lxCryptoService As New CspParameters
            ' Encrypt and Decrypt must resolve the same container name. A different name gives a
            ' different key, and decryption then throws CryptographicException.
            lxCryptoService.KeyContainerName = ConfigurationSettings.AppSettings("CryptKey")
            Using rsaSP As New RSACryptoServiceProvider(lxCryptoService)
                ' Decrypt this array of bytes.
                Dim lyResultBytes As Byte() = rsaSP.Decrypt(lyInputBytes, False)
                'Return the decrypted array of bytes as a string (UTF8 encoding).
                Return Encoding.UTF8.GetString(lyResultBytes)
            End Using

        Catch lxExp As Exception
            Dim sSource As String
            Dim lxFccException As New fccException
            sSource = " :- Decrypt."
            lxFccException.GetErrorMessage(lxExp, sSource)
            ' The error is logged and then thrown again for the caller.
            Throw lxExp
        End Try
    End Function

    ''' <summary>
    ''' Encrypts the given string using Public and Private keys obtained from
    ''' the Configuration file.
    ''' </summary>
    ''' <param name="sPlainString">The string to encrypt</param>
    ''' <returns>The Base64-encoded string of the encrypted data</returns>
    Public Shared Function Encrypt(ByVal sPlainString As String) As String
        Return Encrypt(sPlainString, True)
    End Function

    ''' <summary>
    ''' Encrypts the given string using Public and Private keys obtained from
    ''' the Cocnfiguration file.
    ''' </summary>
    ''' <param name="sPlainString">The string to encrypt</param>
    ''' <param name="bBase64Encode">A boolean flag indicating whether the
    ''' resulting string should be Base64-encoded or not. Base64 encoding is
    ''' useful for representation and transmission of encrypted data.</param>
    ''' <returns>The string of encrypted data</returns>
    Public Shared Function Encrypt(ByVal sPlainString As String, ByVal bBase64Encode As Boolean) As String
        Try
            Dim lyResultBytes() As Byte
            'Create cryptoservice and initialize it with key in container
            Dim lxCryptoService As New CspParameters
            lxCryptoService.KeyContainerName = ConfigurationSettings.AppSettings("CryptKey")
            Using rsaSP As New RSACryptoServiceProvider(lxCryptoService)
                ' Encrypt this array of bytes.
                lyResultBytes = rsaSP.Encrypt(Encoding.UTF8.GetBytes(sPlainString), False)
            End Using
            ' The Base64 form is what Decrypt(String) expects.
            If bBase64Encode Then
                'Convert the resulting array of bytes into a Base64 string.
                Return Convert.ToBase64String(lyResultBytes)
            Else
                'Return the resulting array of bytes as a string, one character per byte.
                Return Encoding.GetEncoding(28591).GetString(lyResultBytes)
            End If
        Catch lxExp As Exception
            Dim sSource As String
            Dim lxFccException As New fccException
            sSource = " :- Encrypt."
            lxFccException.GetErrorMessage(lxExp, sSource)
            Throw lxExp
        End Try
    End Function

End Class
