Imports System.Security.Cryptography
Imports GARTERO.Security

Public Class HashingTests

    <Fact>
    Public Sub ComputeHash_PrependsTheSaltToTheInput()
        Using md5 As New MD5CryptoServiceProvider()
            Dim expected As String = BitConverter.ToString(md5.ComputeHash(New Byte() {1, 2, 97, 98}))
            Assert.Equal(expected, HashHelper.ComputeHash("ab", md5, New Byte() {1, 2}))
        End Using
    End Sub

End Class
