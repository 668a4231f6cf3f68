Public Class BMSEncrypt
    'from the microsoft kb page: http://support.microsoft.com/default.aspx?scid=kb%3ben-us%3b307010
    'key (24 bytes) and iv (8 bytes): drawn at random once for the user, kept in HKCU under DPAPI
    Private key() As Byte = UserKey(0, 24)
    Private iv() As Byte = UserKey(24, 8)

    Private Shared Function UserKey(ByVal Start As Integer, ByVal Length As Integer) As Byte()
        Dim reg As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\NorvoVik\PriveTro")
        Dim stored() As Byte = TryCast(reg.GetValue("CipherKey"), Byte())
        If stored Is Nothing Then
            Dim fresh(31) As Byte
            Dim rng As New System.Security.Cryptography.RNGCryptoServiceProvider
            rng.GetBytes(fresh)
            stored = System.Security.Cryptography.ProtectedData.Protect(fresh, Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser)
            reg.SetValue("CipherKey", stored)
        End If
        Dim keyiv() As Byte = System.Security.Cryptography.ProtectedData.Unprotect(stored, Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser)
        Dim part(Length - 1) As Byte
        Array.Copy(keyiv, Start, part, 0, Length)
        Return part
    End Function

    Public Function Encrypt(ByVal plainText As String) As Byte()
        ' Create a UTFText object which will be used to encode
        ' the string into a Byte() because the Computer doesn't 
        ' understand strings ;-)
        Dim UTFText As New System.Text.UTF8Encoding()

        ' Create the actual Byte() which will hold the plaintext
        Dim plainBytes() As Byte = UTFText.GetBytes(plainText)

        'Create a TripleDESCryptoServiceProvider object to be used
        'for the actually encoding.
        Dim tdesProvider As New System.Security.Cryptography.TripleDESCryptoServiceProvider()

        'Create a CryptoStream to put the Byte() under.
        'Remember: data under the CryptoStream will be encrypted.
        Dim cryptoTransform As System.Security.Cryptography.ICryptoTransform = _
            tdesProvider.CreateEncryptor(key, iv)
        Dim memStream As New System.IO.MemoryStream()
        Dim cryptStream As New System.Security.Cryptography.CryptoStream( _
            memStream, cryptoTransform, System.Security.Cryptography.CryptoStreamMode.Write)

        ' Write the Byte() to the CryptoStream, encoding them into
        ' the underlying MemoryStream (which will then contain the
        ' cyphertext).
        cryptStream.Write(plainBytes, 0, plainBytes.Length)
        cryptStream.FlushFinalBlock()
        memStream.Position = 0

        ' Simply pump the encoded Byte()s out of the MemoryStream and
        ' put them into the Byte() which will be returned by this 
        ' method.
        Dim result(CInt(memStream.Length - 1)) As Byte
        memStream.Read(result, 0, CInt(memStream.Length))

        'Close the stream and clean potential traces in memory 
        cryptStream.Close()

        Return result
    End Function

    Public Function Decrypt(ByVal inputInBytes() As Byte) As String
        ' Create a UTFText object which will be used to decode
        ' the Byte() returned by the decrypting process.
        Dim UTFText As New System.Text.UTF8Encoding()

        'Create a TripleDESCryptoServiceProvider object to be used
        'for the actually decoding.
        Dim tdesProvider As New System.Security.Cryptography.TripleDESCryptoServiceProvider()

        'Create a CryptoStream to put the Byte() under.
        'Remember: data under the CryptoStream will be decoded.
        Dim cryptoTransform As System.Security.Cryptography.ICryptoTransform = _
            tdesProvider.CreateDecryptor(key, iv)
        Dim memStream As New System.IO.MemoryStream()
        Dim cryptStream As New System.Security.Cryptography.CryptoStream( _
            memStream, cryptoTransform, System.Security.Cryptography.CryptoStreamMode.Write)

        ' Write the Byte() to the CryptoStream, encoding them into
        ' the underlying MemoryStream (which will then contain the
        ' plaintext).
        cryptStream.Write(inputInBytes, 0, inputInBytes.Length)
        cryptStream.FlushFinalBlock()
        memStream.Position = 0

        ' Simply pump the encoded Byte()s out of the MemoryStream and
        ' put them into the Byte() which will be returned by this 
        ' method.
        Dim result(CInt(memStream.Length - 1)) As Byte
        memStream.Read(result, 0, CInt(memStream.Length))

        'Close the stream and clean potential traces in memory 
        cryptStream.Close()

        'try to display the results
        Dim plainTextEncoding As New System.Text.UTF8Encoding()
        Return plainTextEncoding.GetString(result)
    End Function
    'Generates a unique 6 character ID
    Friend Overloads Shared Function GetUniqueID() As String
        Dim mlocSize As Integer = 16
        Dim ResultLength As Integer = 6
        Dim AllowedChars As String = "ABCDEFGHJKLMNPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz1234567890"

        Dim mChars() As Char = AllowedChars.ToCharArray
        Dim intSize As Integer = mlocSize
        Dim data() As Byte = System.Text.Encoding.ASCII.GetBytes(mChars)
        Dim crypto As New System.Security.Cryptography.RNGCryptoServiceProvider
        crypto.GetNonZeroBytes(data)
        intSize = mlocSize
        crypto.GetNonZeroBytes(data)
        Dim result1 As New System.Text.StringBuilder(intSize)

        Dim b As Byte = CByte(0)
        For Each b In data
            result1.Append(mChars(b Mod (mChars.Length - 1)))
        Next
        GetUniqueID = Left(result1.ToString, ResultLength)


    End Function
End Class
