Imports System.IO

Namespace IO.Installer
<Serializable>
Public Class DownloadIndex
    ''' <summary>
    ''' Downloading is the first member and so the default, which a freshly built index keeps until
    ''' a hash check sets a result.
    ''' </summary>
    Public Enum DownloadIndexStatusEnum
        Downloading
        HashInvalid
        Complete
        [Error]
        CannotComputeHash
    End Enum
    Public Property [Status] As DownloadIndexStatusEnum

    Public Property Version As Version

    Public Property Chunks As New List(Of DownloadChunk)

    ''' <summary>
    ''' Returns the first chunk in list order that is neither finished nor claimed, or Nothing when
    ''' none is left.
    ''' </summary>
    Public Function GetNextAvailableChunk() As DownloadChunk
        For Each chunk In Chunks
            If chunk.IsComplete = False AndAlso chunk.IsDownloading = False Then
                Return chunk
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Also resets a chunk marked complete whose file is gone, so it is fetched again. An empty
    ''' chunk list counts as complete.
    ''' </summary>
    Public Function IsDownloadComplete(installerPath As String) As Boolean
        Dim errorCount = 0
        For Each chunk In Chunks
            If chunk.IsComplete Then
                If File.Exists(chunk.GetChunkFilenameWithPath(Version, installerPath)) = False Then
                    chunk.IsComplete = False
                    errorCount += 1
                End If
            Else
                errorCount += 1
            End If
        Next
        Return errorCount = 0
    End Function

    Public Function GetInstallerFilenameWithPath(installerPath As String) As String
        Dim installerFilename = Version.GetInstallerFilename()
        If String.IsNullOrWhiteSpace(installerPath) Then
            Return installerFilename
        Else 
            Return $"{installerPath}\{installerFilename}"
        End If
    End Function

    ''' <summary>
    ''' Plain string equality, so the stored hash must be in ComputeHash's lowercase hex form; a
    ''' blank value on either side throws instead of returning False.
    ''' </summary>
    Public Function CompareHash(hash As String) As Boolean
        If String.IsNullOrWhiteSpace(hash) Then
            Throw New ArgumentNullException("hash")
        End If

        If String.IsNullOrWhiteSpace(Version.Hash) Then
            Throw New NullReferenceException("Version.Hash cannot empty or null")
        End If
        Return hash = Version.Hash
    End Function
End Class
End Namespace
