Imports System.IO

Namespace IO.Installer
Public Class DownloadManager
    Private Const MIN_CHUNK_SIZE As Long = 1000

    Public Enum CheckForUpdateEnum
        DoNotCheckForUpdates
        CheckForUpdates
        DownloadUpdates
    End Enum

    Public Enum NewVersionResultEnum
        NoNewVersion
        InstallerReady
        InstallerDownloading
        [Error]
        Unknown
        VersionCheckSkipped
        VersionAvailableOnline
        VersionAvailableOnlineButSupportExpired
        CannotComputeHash
    End Enum

    Private _checkForNewVersionFunction As Func(Of NewVersionAvailableResult)
    Private _currentVersion As System.Version
    Private _downloadFolder As String
    Private _indexFile As String = "index.dat"
    ''' <summary>
    ''' Set only in Start, so LoadIndex and SaveIndex need Start to have run first.
    ''' </summary>
    Private _indexFileWithPath As String
    Private _latestVersion As Version
    Private _serializer As Xml.Serialization.XmlSerializer
    Private _updateStrategy As CheckForUpdateEnum
    Private _supportExpiryDate As Date
    ''' <summary>
    ''' Raised from the background download task whether or not the chunk succeeded. Its handler,
    ''' attached in the constructor, runs on that same task and starts the next chunk, so the chunks
    ''' from one Start are fetched one after another.
    ''' </summary>
    Private Event ChunkDownloadComplete(chunk As DownloadChunk, index As DownloadIndex)

    ''' <summary>
    ''' Bytes per chunk, 25,000,000 unless changed by SetChunkSize; read only when BuildIndexFile
    ''' splits the file.
    ''' </summary>
    Private Property CHUNK_SIZE As Long = 25000000

    Public Sub New(downloadFolder As String, checkForNewVersionFunction As Func(Of NewVersionAvailableResult), currentVersion As System.Version, updateStrategy As CheckForUpdateEnum, supportExpiryDate As Date)
        _downloadFolder = downloadFolder
        _currentVersion = currentVersion
        _checkForNewVersionFunction = checkForNewVersionFunction
        _updateStrategy = updateStrategy
        _supportExpiryDate = supportExpiryDate
        AddHandler ChunkDownloadComplete, AddressOf ChunkDownloadCompleteHandler
    End Sub

    Public ReadOnly Property CurrentVersion As System.Version
        Get
            Return _currentVersion
        End Get
    End Property

    Public ReadOnly Property DownloadFolder As String
        Get
            Return _downloadFolder
        End Get
    End Property

    Public ReadOnly Property LatestVersion As Version
        Get
            Return _latestVersion
        End Get
    End Property

    Public Property LoggerAction As Action(Of String)
    Public Property OnErrorAction As Action(Of String)

    ''' <summary>
    ''' Created on first use and reused for every load and save of the index file; as an
    ''' XmlSerializer it writes the public read/write properties of DownloadIndex.
    ''' </summary>
    Public ReadOnly Property Serializer As Xml.Serialization.XmlSerializer
        Get
            If _serializer Is Nothing Then
                _serializer = New Xml.Serialization.XmlSerializer(GetType(DownloadIndex))
            End If
            Return _serializer
        End Get
    End Property

    ''' <summary>
    ''' Deletes every file directly in the download folder, including the index file and any
    ''' installer, but leaves subfolders alone.
    ''' </summary>
    Public Sub ClearInstallerFolder()
        If String.IsNullOrWhiteSpace(DownloadFolder) Then
            Throw New NullReferenceException("InstallerPath")
        End If
        If Directory.Exists(DownloadFolder) Then
            For Each filename In Directory.EnumerateFiles(DownloadFolder)
                File.Delete(filename)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Values below MIN_CHUNK_SIZE are raised to it, so SetChunkSize(500) stores 1000. Only indexes
    ''' built afterwards use the new size; a saved index keeps its chunk layout.
    ''' </summary>
    Public Sub SetChunkSize(size As Long)
        If size < MIN_CHUNK_SIZE Then
            size = MIN_CHUNK_SIZE
        End If
        CHUNK_SIZE = size
    End Sub

    ''' <summary>
    ''' Runs one update pass and returns at the first settled result. With DownloadUpdates it reuses
    ''' a saved index for the same version or builds a new one. It returns InstallerReady when a
    ''' hash-checked installer exists or can be joined from finished chunks. Otherwise it starts one
    ''' background chunk download and returns InstallerDownloading at once, and the remaining chunks
    ''' follow through the completion event after Start has returned.
    ''' </summary>
    Public Function Start() As NewVersionResultEnum
        If CurrentVersion Is Nothing Then
            Throw New ArgumentNullException("currentVersion")
        End If
        If String.IsNullOrWhiteSpace(DownloadFolder) Then
            Throw New NullReferenceException("InstallerPath")
        End If

        Log("DownloadManager.Start")
        ' If we do not check for updates then exit early
        If _updateStrategy = CheckForUpdateEnum.DoNotCheckForUpdates Then
            Return NewVersionResultEnum.VersionCheckSkipped
        End If

        ' Cleared first so that a failure before the check leaves no value from an earlier Start.
        _latestVersion = Nothing
        _indexFileWithPath = $"{DownloadFolder}\{_indexFile}"

        ' Validate installer path
        If Directory.Exists(DownloadFolder) = False Then
            Directory.CreateDirectory(DownloadFolder)
        End If

        ' Step 1: Determine if there is a newer version, return if no new version to download
        _latestVersion = CheckForNewVersionDownload()
        If LatestVersion Is Nothing Then
            Return NewVersionResultEnum.NoNewVersion
        End If

        ' A newer release dated after the support expiry is reported but never downloaded.
        If LatestVersion.ReleaseDate > _supportExpiryDate Then
            Return NewVersionResultEnum.VersionAvailableOnlineButSupportExpired
        End If

        ' Reaching here means the strategy is CheckForUpdates: the version is only reported, and
        ' leftover downloads are deleted.
        If _updateStrategy <> CheckForUpdateEnum.DownloadUpdates Then
            ClearInstallerFolder()
            Return NewVersionResultEnum.VersionAvailableOnline
        End If

        ' Step 2: Check if a valid index file exists
        _currentDownloadIndex = GetValidExistingIndexFile()
        If _currentDownloadIndex IsNot Nothing Then
            ' Step 2.1 Check if installer is complete, if yes return
            If DoesValidInstallerExist(_currentDownloadIndex) Then
                Log("DownloadManager.InstallerReady")
                Return NewVersionResultEnum.InstallerReady
            End If

            ' Step 2.2 Otherwise check if existing index file chunks are valid, build installer if they are valid
            If _currentDownloadIndex.IsDownloadComplete(DownloadFolder) Then
                If BuildInstaller(_currentDownloadIndex) = True Then
                    Log("DownloadManager.InstallerReady")
                    Return NewVersionResultEnum.InstallerReady
                End If
            End If
        Else
            ' Step 3 Build new index file
            _currentDownloadIndex = BuildIndexFile()
            ' A new index can still match an installer left in the folder when only the index file
            ' was absent.
            If DoesValidInstallerExist(_currentDownloadIndex) Then
                Log("DownloadManager.InstallerReady")
                Return NewVersionResultEnum.InstallerReady
            End If
        End If

        ' Any status besides Downloading and CannotComputeHash, such as HashInvalid, ends as
        ' Unknown with no download started; the next Start clears the folder and resets such an
        ' index.
        If _currentDownloadIndex.Status = DownloadIndex.DownloadIndexStatusEnum.Downloading Then
            DownloadNextChunk(_currentDownloadIndex)
            Log("DownloadManager.InstallerDownloading")
            Return NewVersionResultEnum.InstallerDownloading
        ElseIf _currentDownloadIndex.Status = DownloadIndex.DownloadIndexStatusEnum.CannotComputeHash Then
            Log("DownloadManager.CannotComputeHash")
            Return NewVersionResultEnum.CannotComputeHash
        Else
            Log("DownloadManager.Unknown")
            Return NewVersionResultEnum.Unknown
        End If
    End Function

    Private Sub ChunkDownloadCompleteHandler(chunk As DownloadChunk, index As DownloadIndex)
        ' Saving first records the finished chunk in the index file, so a later session resumes
        ' after it.
        SaveIndex(index)
        Dim hasNextChunk = DownloadNextChunk(index)
        If hasNextChunk = False Then
            ' A chunk that failed leaves the download incomplete. It is fetched again at the next
            ' Start, so the installer is built only once every chunk is in.
            If DoesValidInstallerExist(index) = False AndAlso index.IsDownloadComplete(DownloadFolder) Then
                BuildInstaller(index)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Download the next available chunk on a thread pool thread
    ''' </summary>
    ''' <returns>True if there is another chunk available for download, false if there are no chunks available for download</returns>
    Private Function DownloadNextChunk(index As DownloadIndex) As Boolean
        Dim chunk = index.GetNextAvailableChunk()
        If chunk Is Nothing Then Return False

        ' Setting the flag before the task starts keeps GetNextAvailableChunk from returning this
        ' chunk again.
        chunk.IsDownloading = True
        ' The task is not awaited; the caller returns while the chunk downloads.
        Task.Run(Sub()
                     StartDownloadChunkTask(chunk, index)
                 End Sub)
        Return True
    End Function

    Private Sub StartDownloadChunkTask(chunk As DownloadChunk, index As DownloadIndex)
        Dim lStreamWriter As FileStream = Nothing
        Dim lResponseStream As Stream = Nothing
        Try
            Dim lRequest = DirectCast(Net.HttpWebRequest.Create(index.Version.DownloadUrl), Net.HttpWebRequest)
            ' AddRange takes an inclusive end byte, hence the minus one: a chunk at Position
            ' 25,000,000 with Length 25,000,000 asks for bytes 25,000,000 through 49,999,999.
            lRequest.AddRange(chunk.Position, chunk.Position + chunk.Length - 1)
            lRequest.Credentials = Net.CredentialCache.DefaultCredentials
            Dim lResponse = DirectCast(lRequest.GetResponse(), Net.HttpWebResponse)
            lResponseStream = lResponse.GetResponseStream()
            Dim fileSize = lResponse.ContentLength
            ' FileMode.Create overwrites a partial file left by an earlier attempt at this chunk.
            lStreamWriter = New FileStream(chunk.GetChunkFilenameWithPath(index.Version, DownloadFolder), FileMode.Create, FileAccess.Write, FileShare.None)
            Dim readCount As Integer = 0
            Dim buffer As Byte() = New Byte(2048 - 1) {}
            ' Copies in 2,048-byte blocks until Read returns 0 at the end of the response.
            While True
                readCount = lResponseStream.Read(buffer, 0, buffer.Length)
                If readCount = 0 Then
                    Exit While
                End If
                lStreamWriter.Write(buffer, 0, readCount)
            End While
            ' The flags change only after the whole body was written; on an exception the chunk
            ' stays incomplete.
            chunk.IsComplete = True
            chunk.IsDownloading = False
        Catch ex As Exception
            LogError(ex)

        Finally
            If lResponseStream IsNot Nothing Then
                lResponseStream.Close()
            End If
            If lStreamWriter IsNot Nothing Then
                lStreamWriter.Close()
            End If
        End Try
        ' Raised outside the Try so the chain continues after a failed chunk as well.
        RaiseEvent ChunkDownloadComplete(chunk, index)
    End Sub

    ''' <summary>
    ''' Splits LatestVersion.FileLength into consecutive pieces of CHUNK_SIZE with a shorter last
    ''' piece, then saves the index. For 60,000,000 bytes and a size of 25,000,000: chunk 0 at 0,
    ''' chunk 1 at 25,000,000, chunk 2 at 50,000,000 with length 10,000,000. An exact multiple such
    ''' as 50,000,000 gives two full chunks and no empty one.
    ''' </summary>
    Private Function BuildIndexFile() As DownloadIndex
        Dim index As New DownloadIndex With {.Version = LatestVersion}
        Dim remainingSize = LatestVersion.FileLength
        Dim position As Long = 0
        Dim i As Integer = 0
        Do
            Dim chunk = New DownloadChunk
            index.Chunks.Add(chunk)
            chunk.Index = i
            chunk.Position = position
            If remainingSize > CHUNK_SIZE Then
                chunk.Length = CHUNK_SIZE
                remainingSize -= CHUNK_SIZE
            Else
                chunk.Length = remainingSize
                Exit Do
            End If
            position += chunk.Length
            i += 1
        Loop
        SaveIndex(index)
        Return index
    End Function

    ''' <summary>
    ''' Returns Nothing when no index file is saved yet; a file the serializer cannot read makes it
    ''' throw.
    ''' </summary>
    Private Function LoadIndex() As DownloadIndex
        If File.Exists(_indexFileWithPath) = False Then
            Return Nothing
        End If
        Using sr As New StreamReader(_indexFileWithPath)
            Return DirectCast(Serializer.Deserialize(sr), DownloadIndex)
        End Using
    End Function

    ''' <summary>
    ''' Overwrites the whole index file; called after each state change so the download can resume
    ''' after a restart.
    ''' </summary>
    Private Sub SaveIndex(index As DownloadIndex)
        Using sw As New StreamWriter(_indexFileWithPath)
            Serializer.Serialize(sw, index)
        End Using
    End Sub

    Private _currentDownloadIndex As DownloadIndex

    ''' <summary>
    ''' Returns the saved index only if it describes exactly LatestVersion, meaning number, URL,
    ''' hash and length. Otherwise it clears the folder and returns Nothing so Start builds a new
    ''' index.
    ''' </summary>
    Private Function GetValidExistingIndexFile() As DownloadIndex
        Dim index = LoadIndex()
        If index Is Nothing Then Return Nothing

        If index.Version.IsEqual(LatestVersion) = False Then
            ClearInstallerFolder()
            Return Nothing
        End If

        ' A failed hash or an error restarts the download in place: the folder is cleared but this
        ' index is kept, and IsDownloadComplete later resets each chunk whose file is now gone.
        If index.Status = DownloadIndex.DownloadIndexStatusEnum.HashInvalid OrElse
            index.Status = DownloadIndex.DownloadIndexStatusEnum.Error Then
            ClearInstallerFolder()
            index.Status = DownloadIndex.DownloadIndexStatusEnum.Downloading
        End If
        Return index
    End Function

    ''' <summary>
    ''' Joins the chunk files in list order into the installer unless the installer already exists,
    ''' then hashes it and records Complete, HashInvalid or CannotComputeHash in the saved index.
    ''' Throws if any chunk is unfinished or its file is missing.
    ''' </summary>
    Public Function BuildInstaller(index As DownloadIndex) As Boolean
        Dim installerPath As String = index.GetInstallerFilenameWithPath(DownloadFolder)
        If File.Exists(installerPath) = False Then
            Dim filenames As New List(Of String)
            For Each chunk In index.Chunks
                ' All chunks are checked before the installer file is created, so a missing chunk
                ' leaves no partial installer behind.
                If chunk.IsComplete = False Then Throw New Exception("BuildInstaller: Chunk not complete")
                Dim chunkFilename = chunk.GetChunkFilenameWithPath(index.Version, DownloadFolder)
                If File.Exists(chunkFilename) = False Then
                    Throw New Exception($"BuildInstaller: chunk file does not exist: {chunkFilename}")
                End If
                filenames.Add(chunkFilename)
            Next
            Using destinationStream = File.Create(installerPath)
                For Each filename In filenames
                    Using sourceStream = File.OpenRead(filename)
                        sourceStream.CopyTo(destinationStream)
                    End Using
                Next
            End Using
        End If

        Dim computedHash = ComputeHash(installerPath)
        If computedHash Is Nothing Then
            index.Status = DownloadIndex.DownloadIndexStatusEnum.CannotComputeHash
        Else
            If index.CompareHash(computedHash) = False Then
                index.Status = DownloadIndex.DownloadIndexStatusEnum.HashInvalid
            Else
                index.Status = DownloadIndex.DownloadIndexStatusEnum.Complete
            End If
        End If
        SaveIndex(index)

        ' Delete chunk files
        For Each cChunk In index.Chunks
            ' Chunk files are removed whatever the hash result; after HashInvalid the next Start
            ' clears the folder and downloads every chunk again.
            Dim cChunkFilename = cChunk.GetChunkFilenameWithPath(index.Version, DownloadFolder)
            If File.Exists(cChunkFilename) Then
                File.Delete(cChunkFilename)
            End If
        Next

        Return index.Status = DownloadIndex.DownloadIndexStatusEnum.Complete
    End Function

    ''' <summary>
    ''' Changes state as it checks: on a hash problem it records the status in the saved index, and
    ''' on a mismatch it deletes the installer.
    ''' </summary>
    Public Function DoesValidInstallerExist(index As DownloadIndex) As Boolean
        Dim installerPath As String = index.GetInstallerFilenameWithPath(DownloadFolder)
        If File.Exists(installerPath) = False Then Return False

        Dim computedHash = ComputeHash(installerPath)
        If computedHash Is Nothing Then
            index.Status = DownloadIndex.DownloadIndexStatusEnum.CannotComputeHash
            SaveIndex(index)
            Return False
        End If

        If index.CompareHash(computedHash) = False Then
            index.Status = DownloadIndex.DownloadIndexStatusEnum.HashInvalid
            SaveIndex(index)
            ' A stale installer is removed so that BuildInstaller joins the chunks again.
            File.Delete(installerPath)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Relies on _currentDownloadIndex, which Start sets only once it gets past the version checks;
    ''' called before that, this throws a NullReferenceException.
    ''' </summary>
    Public Function GetInstallerFilenameWithPath() As String
        Return _currentDownloadIndex.GetInstallerFilenameWithPath(DownloadFolder)
    End Function

    Public Function CheckForNewVersionDownload() As Version
        Dim latestVersionAvailable = GetLatestDownloadVersionFromServer()
        If latestVersionAvailable Is Nothing Then Return Nothing
        If latestVersionAvailable.ToDotNetVersion() <= CurrentVersion Then Return Nothing
        Return latestVersionAvailable
    End Function

    Private Function GetLatestDownloadVersionFromServer() As Version
        Dim result As NewVersionAvailableResult = _checkForNewVersionFunction.Invoke()
        If result Is Nothing Then Return Nothing
        If Not result.Success Then Return Nothing
        If result.NewVersionAvailable Is Nothing Then Return Nothing
        Dim newVersion = result.NewVersionAvailable
        If CurrentVersion >= newVersion.ToDotNetVersion() Then Return Nothing

        ' go find the actual file size and stuff we need
        Dim response As Net.HttpWebResponse = Nothing
        Try
            ' A plain request for the whole file, used only for its headers: ContentLength gives
            ' the size BuildIndexFile splits, and Content-MD5 the hash the installer is checked
            ' against. The response is closed without reading the body.
            Dim request As Net.HttpWebRequest = Net.WebRequest.Create(newVersion.DownloadUrl)
            response = request.GetResponse()
            newVersion.FileLength = response.ContentLength
            ' ContentLength is -1 when the server sends no length; the throw is caught below, so
            ' the result is Nothing and Start reports NoNewVersion.
            If newVersion.FileLength <= 0 Then Throw New InvalidOperationException("FileLength is zero or unknown")

            ' Without this header, Hash keeps whatever value the check function supplied.
            If response.Headers.AllKeys.Contains("Content-MD5") Then
                Dim MD5Header = response.GetResponseHeader("Content-MD5")
                If String.IsNullOrWhiteSpace(MD5Header) Then
                    LogError(New InvalidOperationException("Content-MD5 header empty"))
                End If
                ' Content-MD5 carries the MD5 digest as Base64; CompareHash later matches the
                ' stored value against ComputeHash's lowercase hex text.
                newVersion.Hash = Utils.GetHexStringFromBase64(MD5Header)
            Else
                LogError(New InvalidOperationException("No Content-MD5 header found"))
            End If
        Catch ex As Exception
            LogError(ex)
            Return Nothing
        Finally
            If response IsNot Nothing Then
                response.Close()
            End If
        End Try
        Return newVersion
    End Function

    Private Sub Log(message As String)
        If LoggerAction IsNot Nothing Then LoggerAction.Invoke(message)
    End Sub

    ''' <summary>
    ''' Reports the exception and then, recursively, each inner exception, outermost first; does
    ''' nothing when OnErrorAction is not set.
    ''' </summary>
    Private Sub LogError(ex As Exception)
        If ex Is Nothing OrElse OnErrorAction Is Nothing Then Return
        OnErrorAction.Invoke($"DownloadManager: {ex.Message}")
        If ex.InnerException IsNot Nothing Then LogError(ex.InnerException)
    End Sub

    Private Const MAX_RETRY_COUNT = 10

    ''' <summary>
    ''' Returns the file's MD5 as lowercase hex without dashes. It makes up to 11 attempts
    ''' (retryCount 0 to 10) with 100 ms between them, and returns Nothing if all of them fail.
    ''' </summary>
    Public Function ComputeHash(filename As String) As String
        Dim computedHash As String = Nothing
        For retryCount = 0 To MAX_RETRY_COUNT
            Try
                Using reader As New FileStream(filename, FileMode.Open, FileAccess.Read)
                    Using md5 As New System.Security.Cryptography.MD5CryptoServiceProvider
                        Dim result = md5.ComputeHash(reader)
                        computedHash = BitConverter.ToString(result).Replace("-", String.Empty).ToLower
                    End Using
                End Using
            Catch ex As Exception ' if the afterburner process is still running then this will throw an exception in rare occasions
                LogError(ex)
                Threading.Thread.Sleep(100)
                Continue For
            End Try
            ' Reached only after a successful hash, ending the retries.
            Exit For
        Next
        Return computedHash
    End Function
End Class
End Namespace
