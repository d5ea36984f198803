Imports System.Security.Cryptography
Imports GARTERO.Security

Public Class HashingTests

    <Fact>
    Public Sub ComputeHash_PrependsTheSaltToTheInput()
        Using md5 As New MD5CryptoServiceProvider()
            ' The expected bytes are the salt {1, 2} followed by the bytes of "ab" (97, 98).
            Dim expected As String = BitConverter.ToString(md5.ComputeHash(New Byte() {1, 2, 97, 98}))
            ' The result uses BitConverter's format: uppercase hex pairs joined by hyphens.
            Assert.Equal(expected, HashHelper.ComputeHash("ab", md5, New Byte() {1, 2}))
        End Using
    End Sub

    <Fact>
    Public Sub ComputeHash_OfBytesPrependsTheSaltToo()
        Using sha As SHA256 = SHA256.Create()
            Dim expected As String = BitConverter.ToString(sha.ComputeHash(New Byte() {1, 2, 3, 4}))
            Assert.Equal(expected, HashHelper.ComputeHash(New Byte() {3, 4}, sha, New Byte() {1, 2}))
        End Using
    End Sub

    <Fact>
    Public Sub ComputeMD5Hash_HashesTheWholeStreamFromItsStart()
        Using stream As New MemoryStream(New Byte() {97, 98, 99})
            ' The stream is already at its end, yet the expected value is the MD5 of all three
            ' bytes.
            stream.Position = 3
            Assert.Equal("90-01-50-98-3C-D2-4F-B0-D6-96-3F-7D-28-E1-7F-72", HashHelper.ComputeMD5Hash(stream))
        End Using
    End Sub

    <Fact>
    Public Sub GetMD5HashAndGetSHA256Hash_GiveUppercaseHexOfTheUtf8Text()
        Assert.Equal("900150983CD24FB0D6963F7D28E17F72", HashHelper.GetMD5Hash("abc"))
        Assert.Equal("BA7816BF8F01CFEA414140DE5DAE2223B00361A396177A9CB410FF61F20015AD", HashHelper.GetSHA256Hash("abc"))
        ' "é" must be hashed as its UTF-8 bytes C3 A9, giving unhyphenated uppercase hex.
        Assert.Equal(HashHelper.GetMD5Hash("é"), BitConverter.ToString(MD5.Create().ComputeHash(New Byte() {&HC3, &HA9})).Replace("-", ""))
        ' An empty string gives Nothing rather than the hash of no bytes.
        Assert.Null(HashHelper.GetSHA256Hash(""))
    End Sub

End Class
