Imports GARTERO.IO

Public Class DirectoryHelperTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a unique folder under the temp path. Dispose deletes it recursively, but only
    ''' if the test created it.
    ''' </summary>
    Private ReadOnly _root As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(_root) Then Directory.Delete(_root, True)
    End Sub

    ''' <summary>
    ''' Writes a zero-filled file of size bytes below _root, creating any missing folders first, and
    ''' returns the full path. New Byte(size - 1) has size elements, so size 10 writes 10 bytes.
    ''' </summary>
    Private Function Write(relativeName As String, size As Integer) As String
        Dim name = System.IO.Path.Combine(_root, relativeName)
        Directory.CreateDirectory(System.IO.Path.GetDirectoryName(name))
        File.WriteAllBytes(name, New Byte(size - 1) {})
        Return name
    End Function

    <Fact>
    Public Sub CopyDirectory_CopiesTheTreeThatIsThenSizedAndCounted()
        Write("src/a.txt", 10)
        Write("src/sub/deeper/b.bin", 20)
        Dim source = System.IO.Path.Combine(_root, "src")
        Dim destination = System.IO.Path.Combine(_root, "dst")

        ' The destination does not exist beforehand. The copy must create it and the nested
        ' sub/deeper folders, leaving 10 + 20 = 30 bytes in two files.
        DirectoryHelper.CopyDirectory(source, destination)

        Assert.Equal(20L, New FileInfo(System.IO.Path.Combine(destination, "sub/deeper/b.bin")).Length)
        Assert.Equal(30L, DirectoryHelper.CalculateFolderSize(destination))
        Assert.Equal(2, DirectoryHelper.GetFileCount(destination))
    End Sub

    <Fact>
    Public Sub CopyDirectory_OverwritesOnlyOlderTargetsAndKeepsExtraOnes()
        Dim newer = Write("src/newer.txt", 1)
        Dim older = Write("src/older.txt", 1)
        Dim staleTarget = Write("dst/newer.txt", 5)
        Dim freshTarget = Write("dst/older.txt", 5)
        Write("dst/extra.txt", 5)
        ' The stale target is made an hour older than its source and must be replaced, so its
        ' length drops from 5 to 1. The fresh target is an hour newer and must keep its 5 bytes.
        ' extra.txt has no source and must remain.
        File.SetLastWriteTime(staleTarget, File.GetLastWriteTime(newer).AddHours(-1))
        File.SetLastWriteTime(freshTarget, File.GetLastWriteTime(older).AddHours(1))

        DirectoryHelper.CopyDirectory(System.IO.Path.Combine(_root, "src"), System.IO.Path.Combine(_root, "dst"))

        Assert.Equal(1L, New FileInfo(staleTarget).Length)
        Assert.Equal(5L, New FileInfo(freshTarget).Length)
        Assert.True(File.Exists(System.IO.Path.Combine(_root, "dst/extra.txt")))
    End Sub

    <Fact>
    Public Sub CalculateFolderSizeAndGetFileCount_HonourSubFoldersPatternAndMissingFolder()
        Write("a.txt", 10)
        Write("b.bin", 100)
        Write("sub/c.txt", 1000)

        ' Without subfolders only a.txt and b.bin count, 10 + 100 = 110. The *.txt overload also
        ' descends, adding sub/c.txt for 1010. A missing folder yields 0 instead of throwing.
        Assert.Equal(110L, DirectoryHelper.CalculateFolderSize(_root, False))
        Assert.Equal(1010L, DirectoryHelper.CalculateFolderSize(_root, "*.txt"))
        Assert.Equal(2, DirectoryHelper.GetFileCount(_root, False))
        Assert.Equal(0L, DirectoryHelper.CalculateFolderSize(System.IO.Path.Combine(_root, "missing")))
        Assert.Equal(0, DirectoryHelper.GetFileCount(System.IO.Path.Combine(_root, "missing")))
    End Sub

    <Fact>
    Public Sub CreateDirectory_CreatesEveryMissingParent()
        Dim nested = System.IO.Path.Combine(_root, "a/b/c")

        DirectoryHelper.CreateDirectory(nested)

        Assert.True(Directory.Exists(nested))
    End Sub

    <Fact>
    Public Sub GetRelativePath_ReturnsThePathBelowTheRootIgnoringCaseOrNothingOutsideIt()
        Dim name = Write("Sub/a.txt", 1)

        ' The root is passed in upper case while the result keeps the file's own case, so root
        ' matching ignores case. A path through ".." is normalised before comparing, and a root
        ' the file is not under gives Nothing.
        Assert.Equal("Sub/a.txt", DirectoryHelper.GetRelativePath(name, _root.ToUpper()))
        Assert.Equal("Sub/a.txt", DirectoryHelper.GetRelativePath(System.IO.Path.Combine(_root, "Sub", "..", "Sub", "a.txt"), _root))
        Assert.Null(DirectoryHelper.GetRelativePath(name, System.IO.Path.Combine(_root, "other")))
    End Sub

    <Theory>
    <InlineData("/a", "/b", "/a/b")>
    <InlineData("/a", "b", "/a/b")>
    <InlineData("/a", "", "/a")>
    <InlineData("", "b", Nothing)>
    Public Sub PathCombine_StripsOneLeadingSeparatorAndHandlesEmptyParts(path1 As String, path2 As String, expected As String)
        ' A leading separator on the second part is stripped instead of making it absolute. An
        ' empty second part returns the first unchanged, and an empty first part gives Nothing.
        Assert.Equal(expected, DirectoryHelper.PathCombine(path1, path2))
    End Sub

    <Fact>
    Public Sub GetRandomTempFile_GivesATempNameWithOneDotBeforeTheExtension()
        ' The extension is passed without a dot. The name must be eight lowercase letters or
        ' digits, then a single dot, then that extension.
        Dim name = DirectoryHelper.GetRandomTempFile("txt")

        Assert.StartsWith(System.IO.Path.GetTempPath(), name)
        Assert.Matches("^[a-z0-9]{8}\.txt$", System.IO.Path.GetFileName(name))
    End Sub

    <Fact>
    Public Sub FolderLocations_TakeTheRegistryValueAndFallBackOnABlankOne()
        ' FolderLocations reads the registry once, in its shared constructor, so no other test may use it.
        Const key As String = "HKEY_CURRENT_USER\Software\GARTERO"
        Dim names = {"SharedDataFolder", "UserRoamingDataFolder"}
        ' Original values are read first. Registry.GetValue returns the given default, Nothing,
        ' for a missing value, which later tells the cleanup to delete rather than restore.
        Dim saved = names.Select(Function(n) Microsoft.Win32.Registry.GetValue(key, n, Nothing)).ToArray()
        Microsoft.Win32.Registry.SetValue(key, names(0), _root)
        ' A whitespace-only value must count as blank, so RoamingAppDataFolder falls back to
        ' GARTERO\ under the roaming application data folder.
        Microsoft.Win32.Registry.SetValue(key, names(1), "  ")
        Try
            Assert.Equal(_root, FolderLocations.SharedDataFolder)
            Assert.Equal(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "GARTERO\"), FolderLocations.RoamingAppDataFolder)
        Finally
            Using k = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\GARTERO", True)
                For i = 0 To 1
                    If saved(i) Is Nothing Then k.DeleteValue(names(i)) Else k.SetValue(names(i), saved(i))
                Next
                ' The key is removed only when no values or subkeys remain, so it is left in place
                ' whenever it holds anything besides the test's values.
                If k.ValueCount + k.SubKeyCount = 0 Then Microsoft.Win32.Registry.CurrentUser.DeleteSubKey("Software\GARTERO")
            End Using
        End Try
    End Sub

End Class
