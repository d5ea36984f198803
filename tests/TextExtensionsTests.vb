Imports GARTERO.Extensions

Public Class TextExtensionsTests

    <Fact>
    Public Sub ShortenString_CutsAtTheNextSpaceAndAppends()
        ' Length 3 falls inside "hello", so the cut moves on to the next space at 5 and the suffix
        ' is appended.
        Assert.Equal("hello...", "hello world again".ShortenString(3, False, "..."))
    End Sub

    <Theory>
    <InlineData("hi", 3, False, "hi")>
    <InlineData("hello world", 7, False, "hello world...")>
    <InlineData("abcdefghijkl", 10, True, "abcdefg...")>
    <InlineData("abc", 10, True, "abc")>
    <InlineData("abcdefghij", 10, True, "abcdefghij")>
    <InlineData("abcdef", 2, True, "abcdef...")>
    Public Sub ShortenString_Branches(text As String, length As Integer, absolute As Boolean, expected As String)
        ' "hello world" has no space after position 7, so the whole text is kept and still gets
        ' the suffix. In absolute mode the cut is the length minus the suffix's length (10 - 3 = 7
        ' letters). Text no longer than the length is left unchanged. A length of 2, below the
        ' suffix's 3, keeps the whole text and adds the suffix.
        Assert.Equal(expected, text.ShortenString(length, absolute, "..."))
    End Sub

    <Theory>
    <InlineData("the  quick mcDONALD", "The  Quick McDONALD")>
    <InlineData(Nothing, Nothing)>
    Public Sub ToTitleCase_CapitalisesFirstLetters(text As String, expected As String)
        ' Only the first letter of each word is raised. The other letters and the double space are
        ' kept as they are, and Nothing passes through.
        Assert.Equal(expected, text.ToTitleCase())
    End Sub

    <Theory>
    <InlineData("ThisIsATest", "This Is A Test")>
    <InlineData("HTMLParser", "HTML Parser")>
    <InlineData("Version2Beta", "Version 2 Beta")>
    <InlineData(Nothing, Nothing)>
    Public Sub SeparateCamelCase_SplitsWordsAndNumbers(text As String, expected As String)
        ' A run of capitals stays together until the capital that starts the next word ("HTML
        ' Parser"), and digits become a word of their own.
        Assert.Equal(expected, text.SeparateCamelCase())
    End Sub

    <Fact>
    Public Sub RemoveIllegalFilenameCharacters_RemovesOrReplaces()
        ' With no argument each illegal character is removed. With one it is replaced by the given
        ' text.
        Assert.Equal("ab", "a/b".RemoveIllegalFilenameCharacters())
        Assert.Equal("a_b", "a/b".RemoveIllegalFilenameCharacters("_"))
    End Sub

    <Fact>
    Public Sub ToCommaSeparatedString_JoinsWithCommaSpace()
        Assert.Equal("a, b, c", New List(Of String) From {"a", "b", "c"}.ToCommaSeparatedString())
        Assert.Equal("", New List(Of String)().ToCommaSeparatedString())
        ' An empty list gives an empty string, but Nothing gives Nothing.
        Assert.Null(CType(Nothing, IEnumerable(Of String)).ToCommaSeparatedString())
    End Sub

    <Fact>
    Public Sub ToStream_IsRewoundUtf8WithByteOrderMark()
        ' The first byte, &HEF, begins the UTF-8 byte order mark, so the stream is read from
        ' position 0 as returned. It is rewound before StreamReader reads the whole text back,
        ' accent included.
        Using s As Stream = "héllo".ToStream()
            Assert.Equal(&HEF, s.ReadByte())
            s.Position = 0
            Assert.Equal("héllo", New StreamReader(s).ReadToEnd())
        End Using
    End Sub

    <Fact>
    Public Sub EncryptDecrypt_RoundTripsOnlyWithTheSameEntropy()
        ' The encrypted text differs from the input and decrypts only with the same entropy. Other
        ' entropy, or input that is not Base64, gives Nothing rather than an exception, and
        ' Nothing input encrypts to Nothing.
        Dim encrypted As String = "secret café".Encrypt("salt")
        Assert.NotEqual("secret café", encrypted)
        Assert.Equal("secret café", encrypted.Decrypt("salt"))
        Assert.Null(encrypted.Decrypt("other"))
        Assert.Null("not base64!".Decrypt("salt"))
        Assert.Null(CStr(Nothing).Encrypt("salt"))
    End Sub

End Class
