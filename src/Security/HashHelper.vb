' Produces hexadecimal digests with .NET hash algorithms. The ComputeHash overloads prepend a salt
' to UTF-8 text or raw bytes, or hash a whole stream, and return BitConverter's hyphenated form
' such as "0A-1B-...". GetMD5Hash and GetSHA256Hash drop the hyphens, and GenerateSaltForPassword
' builds a random integer from four non-zero bytes. An algorithm passed in by the caller is not
' disposed here; only the helpers that create their own dispose it.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Security
Public Class HashHelper
    ''' <summary>
    ''' A Nothing salt or input throws before any hashing.
    ''' </summary>
    Public Shared Function ComputeHash(ByVal input As String, ByVal algorithm As HashAlgorithm, ByVal salt() As Byte) As String
        ' Convert the input string to a byte array and compute the hash.
        Dim data() As Byte = Encoding.UTF8.GetBytes(input)
        'Prepend salt
        Dim buffer() As Byte = New Byte(salt.Length + data.Length - 1) {}
        salt.CopyTo(buffer, 0)
        data.CopyTo(buffer, salt.Length)
        Return BitConverter.ToString(algorithm.ComputeHash(buffer))
    End Function
    Public Shared Function ComputeHash(ByVal inputBytes() As Byte, ByVal algorithm As HashAlgorithm, ByVal salt() As Byte) As String
        'This version takes the raw input byte array instead of a typed string
        'Prepend salt
        Dim buffer() As Byte = New Byte(salt.Length + inputBytes.Length - 1) {}
        salt.CopyTo(buffer, 0)
        inputBytes.CopyTo(buffer, salt.Length)
        Return BitConverter.ToString(algorithm.ComputeHash(buffer))
    End Function
    Public Shared Function ComputeHash(ByVal stream As Stream, ByVal algorithm As HashAlgorithm) As String
        ' Rewinds so the whole stream is hashed whatever was read before, which requires a
        ' seekable stream.
        stream.Position = 0
        Return BitConverter.ToString(algorithm.ComputeHash(stream))
    End Function
    Public Shared Function ComputeMD5Hash(ByVal stream As Stream) As String
        Using provider = New MD5CryptoServiceProvider
            Return ComputeHash(stream, provider)
        End Using
    End Function
    Public Shared Function GenerateSaltForPassword() As Integer
        Using rng = New RNGCryptoServiceProvider
            Dim bytes() As Byte = New Byte(3) {}
            rng.GetNonZeroBytes(bytes)
            ' The bytes combine big-endian, so 1,2,3,4 gives 16909060. A first byte of 128 or more
            ' sets the sign bit, so the salt can be negative. It is never zero, since no byte is
            ' zero.
            Return (CInt(bytes(0)) << 24) + (CInt(bytes(1)) << 16) + (CInt(bytes(2)) << 8) + (bytes(3))
        End Using
    End Function
    Public Shared Function GetMD5Hash(ByVal text As String) As String
        Using md5Hash = MD5.Create()
            Dim hash = md5Hash.ComputeHash(Encoding.UTF8.GetBytes(text))
            ' The result is 32 uppercase hex digits.
            Return BitConverter.ToString(hash).Replace("-", String.Empty)
        End Using
    End Function
    Public Shared Function GetSHA256Hash(ByVal text As String) As String
        ' Nothing or empty text returns Nothing instead of a hash; any other text gives 64
        ' uppercase hex digits.
        If String.IsNullOrEmpty(text) Then Return Nothing
        Using crypt = New SHA256Managed()
            Dim data() As Byte = Encoding.UTF8.GetBytes(text)
            Dim hashString As String
            Dim crypto() As Byte = crypt.ComputeHash(data)
            hashString = BitConverter.ToString(crypto)
            Return hashString.Replace("-", String.Empty)
        End Using
    End Function
End Class
End Namespace
