Imports System.Net
Imports System.Threading
Imports GARTERO.IO.Installer
Imports Strategy = GARTERO.IO.Installer.DownloadManager.CheckForUpdateEnum
Imports Result = GARTERO.IO.Installer.DownloadManager.NewVersionResultEnum

Public Class DownloadManagerTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under the temp path, so parallel or repeated runs
    ''' never share an index or installer file; Dispose removes the whole tree.
    ''' </summary>
    Private ReadOnly _root As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Private ReadOnly _folder As String = System.IO.Path.Combine(_root, "dl")
    ''' <summary>
    ''' 2500 bytes of i Mod 251, so a chunk size of 1000 gives three chunks (1000, 1000 and 500
    ''' bytes), and because 251 does not divide 1000 a chunk joined at the wrong offset would change
    ''' the file.
    ''' </summary>
    Private ReadOnly _data As Byte() = Enumerable.Range(0, 2500).Select(Function(i) CByte(i Mod 251)).ToArray()
    Private ReadOnly _listener As New HttpListener()
    Private ReadOnly _url As String
    ' The Range header of each request the server got, "" for none.
    Private ReadOnly _ranges As New Concurrent.ConcurrentQueue(Of String)
    Private _md5 As String
    ' A request with this Range header ("" for none) is answered once with 500.
    Private _failRange As String

    Public Sub New()
        Directory.CreateDirectory(_root)
        ' Binding port 0 lets the OS choose a free port, and stopping the probe releases it so the
        ' HttpListener can take that port just after.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        _listener.Prefixes.Add($"http://127.0.0.1:{port}/")
        _listener.Start()
        _url = $"http://127.0.0.1:{port}/files/setup.exe"
        ' Tests may replace _md5 before starting a manager; Serve reads the field on every
        ' request, so the new value is what clients see.
        _md5 = Md5Base64(_data)
        ' Serve runs on a pool thread for the life of the instance; closing the listener in
        ' Dispose is what ends it.
        Task.Run(AddressOf Serve)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Close()
        Directory.Delete(_root, True)
    End Sub

    Private Shared Function Md5Base64(data As Byte()) As String
        Using md5 = System.Security.Cryptography.MD5.Create()
            Return Convert.ToBase64String(md5.ComputeHash(data))
        End Using
    End Function

    ' Serves _data with Content-MD5, honouring "Range: bytes=from-to".
    Private Sub Serve()
        Do
            Dim context As HttpListenerContext
            Try
                ' GetContext throws once the listener is closed, and that exception is the only
                ' exit from the loop.
                context = _listener.GetContext()
            Catch
                Return
            End Try
            Dim response = context.Response
            Try
                Dim range = If(context.Request.Headers("Range"), "")
                ' Each request is recorded before any failure is decided, so a request answered
                ' with 500 still shows up in _ranges.
                _ranges.Enqueue(range)
                Dim first = 0, count = _data.Length
                If _failRange IsNot Nothing AndAlso range = _failRange Then
                    ' Clearing the field makes the failure one-shot: a later request with the same
                    ' header is served normally, and this is what lets a resumed download succeed.
                    _failRange = Nothing
                    response.StatusCode = 500
                    count = 0
                ElseIf range <> "" Then
                    Dim bounds = range.Substring("bytes=".Length).Split("-"c)
                    first = CInt(bounds(0))
                    ' The end is clamped to the last byte; for "bytes=1000-1999" count is 1999 -
                    ' 1000 + 1 = 1000, and Content-Range reads "bytes 1000-1999/2500".
                    count = Math.Min(CInt(bounds(1)), _data.Length - 1) - first + 1
                    response.StatusCode = 206
                    response.AddHeader("Content-Range", $"bytes {first}-{first + count - 1}/{_data.Length}")
                End If
                ' The hash of the whole file is sent on every response, ranged or failed, and the
                ' manager checks the joined file against it.
                response.AddHeader("Content-MD5", _md5)
                response.ContentLength64 = count
                response.OutputStream.Write(_data, first, count)
                response.Close()
            Catch ' the client may close before the body is sent
            End Try
        Loop
    End Sub

    Private Function NewManager(strategy As Strategy, Optional latestMajor As Integer = 2, Optional supportExpiry As Date = #1/1/2030#) As DownloadManager
        Dim manager As New DownloadManager(_folder,
            Function() New NewVersionAvailableResult With {.Success = True, .NewVersionAvailable = New Version(latestMajor, 0, 0, 0) With {.DownloadUrl = _url, .ReleaseDate = #1/1/2020#}},
            New System.Version(1, 0, 0, 0), strategy, supportExpiry)
        ' 1000-byte chunks split the 2500-byte file into the three ranges the tests expect.
        manager.SetChunkSize(1000)
        Return manager
    End Function

    ' Reads the index the download chain saves until it meets the condition.
    Private Function WaitForIndex(manager As DownloadManager, condition As Func(Of DownloadIndex, Boolean)) As DownloadIndex
        Dim deadline = Date.Now.AddSeconds(30)
        Do
            Try
                ' Opening with ReadWrite and Delete sharing lets the download chain keep writing
                ' or replacing the index while the test reads it.
                Using reader As New FileStream($"{_folder}\index.dat", FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
                    Dim index = DirectCast(manager.Serializer.Deserialize(reader), DownloadIndex)
                    If condition(index) Then Return index
                End Using
            Catch ' missing or being written
            End Try
            ' Fails the test once 30 seconds pass without the condition holding; until then it
            ' polls every 50 ms.
            Assert.True(Date.Now < deadline, "The download did not reach the expected state.")
            Thread.Sleep(50)
        Loop
    End Function

    <Fact>
    Public Sub Start_DownloadsTheInstallerInRangeChunksAndJoinsIt()
        Dim manager = NewManager(Strategy.DownloadUpdates)

        ' Start returns while the chunks are still being fetched in the background.
        Assert.Equal(Result.InstallerDownloading, manager.Start())

        WaitForIndex(manager, Function(i) i.Status = DownloadIndex.DownloadIndexStatusEnum.Complete)
        Assert.Equal(_data, File.ReadAllBytes(manager.GetInstallerFilenameWithPath()))
        ' A single request without a Range header comes first, then one ranged request per chunk,
        ' in order.
        Assert.Equal({"", "bytes=0-999", "bytes=1000-1999", "bytes=2000-2499"}, _ranges.ToArray())
        ' A second manager over the same folder finds the completed index and reports the
        ' installer ready without any further requests.
        Assert.Equal(Result.InstallerReady, NewManager(Strategy.DownloadUpdates).Start())
    End Sub

    <Fact>
    Public Sub Start_AgainFetchesOnlyTheChunkThatFailed()
        ' Only the middle chunk fails, once.
        _failRange = "bytes=1000-1999"
        Dim errors As New Concurrent.ConcurrentQueue(Of String)
        Dim manager = NewManager(Strategy.DownloadUpdates)
        manager.OnErrorAction = Sub(message) errors.Enqueue(message)

        Assert.Equal(Result.InstallerDownloading, manager.Start())
        ' The chunk at index 2 still completes after the earlier chunk failed, and the error is
        ' reported through OnErrorAction.
        WaitForIndex(manager, Function(i) i.Chunks(2).IsComplete)
        Assert.NotEmpty(errors)
        Assert.Equal(Result.InstallerDownloading, NewManager(Strategy.DownloadUpdates).Start())

        WaitForIndex(manager, Function(i) i.Status = DownloadIndex.DownloadIndexStatusEnum.Complete)
        Assert.Equal(_data, File.ReadAllBytes(manager.GetInstallerFilenameWithPath()))
        Assert.Equal({"", "bytes=0-999", "bytes=1000-1999", "bytes=2000-2499", "", "bytes=1000-1999"}, _ranges.ToArray())
    End Sub

    <Fact>
    Public Sub Start_MarksTheIndexHashInvalidWhenTheJoinedFileDoesNotMatchContentMD5()
        ' Set before the manager starts, so every response carries a hash that the joined file
        ' cannot match.
        _md5 = Md5Base64(New Byte() {1, 2, 3})
        Dim manager = NewManager(Strategy.DownloadUpdates)

        manager.Start()

        WaitForIndex(manager, Function(i) i.Status = DownloadIndex.DownloadIndexStatusEnum.HashInvalid)
    End Sub

    <Theory>
    <InlineData(Strategy.DoNotCheckForUpdates, 2, 2030, Nothing, Result.VersionCheckSkipped)>
    <InlineData(Strategy.CheckForUpdates, 1, 2030, Nothing, Result.NoNewVersion)>
    <InlineData(Strategy.CheckForUpdates, 2, 2030, "", Result.NoNewVersion)>
    <InlineData(Strategy.CheckForUpdates, 2, 2019, Nothing, Result.VersionAvailableOnlineButSupportExpired)>
    <InlineData(Strategy.CheckForUpdates, 2, 2030, Nothing, Result.VersionAvailableOnline)>
    Public Sub Start_ReturnsEarlyWithoutDownloading(strategy As Strategy, latestMajor As Integer, supportExpiryYear As Integer, failRange As String, expected As Result)
        ' With "" the first request without a Range header is answered with 500. Start then
        ' reports NoNewVersion even though version 2 is newer.
        _failRange = failRange

        Assert.Equal(expected, NewManager(strategy, latestMajor, New Date(supportExpiryYear, 1, 1)).Start())

        ' The short wait gives any background download time to send a ranged request before the
        ' check.
        Thread.Sleep(200)
        Assert.DoesNotContain(_ranges, Function(r) r <> "")
    End Sub

    <Theory>
    <InlineData("2.0.0.0", True)>
    <InlineData("1.2.0.0", True)>
    <InlineData("1.1.2.0", True)>
    <InlineData("1.1.1.2", True)>
    <InlineData("1.1.1.1", False)>
    <InlineData("1.1.1.0", False)>
    <InlineData("1.1.0.9", False)>
    <InlineData("1.0.9.9", False)>
    <InlineData("0.9.9.9", False)>
    Public Sub Version_IsNewerThanComparesMajorMinorBuildRevisionInTurn(version As String, expected As Boolean)
        Dim v = System.Version.Parse(version)

        Assert.Equal(expected, New Version(v.Major, v.Minor, v.Build, v.Revision).IsNewerThan(New Version(1, 1, 1, 1)))
    End Sub

    <Theory>
    <InlineData(1, 2, 3, 4, "u", "h", 5L, True)>
    <InlineData(9, 2, 3, 4, "u", "h", 5L, False)>
    <InlineData(1, 9, 3, 4, "u", "h", 5L, False)>
    <InlineData(1, 2, 9, 4, "u", "h", 5L, False)>
    <InlineData(1, 2, 3, 9, "u", "h", 5L, False)>
    <InlineData(1, 2, 3, 4, "x", "h", 5L, False)>
    <InlineData(1, 2, 3, 4, "u", "x", 5L, False)>
    <InlineData(1, 2, 3, 4, "u", "h", 9L, False)>
    Public Sub Version_IsEqualComparesNumbersUrlHashAndLength(major As Integer, minor As Integer, build As Integer, revision As Integer, url As String, hash As String, length As Long, expected As Boolean)
        Dim other As New Version(major, minor, build, revision) With {.DownloadUrl = url, .Hash = hash, .FileLength = length}

        ' Each False row changes exactly one of the numbers, DownloadUrl, Hash or FileLength, so
        ' IsEqual needs all of them to match.
        Assert.Equal(expected, New Version(1, 2, 3, 4) With {.DownloadUrl = "u", .Hash = "h", .FileLength = 5}.IsEqual(other))
    End Sub

End Class
