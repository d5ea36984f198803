Namespace IO.Installer
''' <summary>
''' Stored inside the saved index; XmlSerializer writes the read/write properties, so VersionNumber
''' is not stored.
''' </summary>
<Serializable>
Public Class Version
    Public Property Major As Integer
    Public Property Minor As Integer
    Public Property Build As Integer
    Public Property Revision As Integer
    Public Property [ReleaseDate] As Date
    Public Property DownloadUrl As String
    Public Property MoreInfoUrl As String
    Public Property ReleaseNotes As String
    Public Property Hash As String
    ''' <summary>
    ''' Set from the server's Content-Length before the download; BuildIndexFile splits this many
    ''' bytes into chunks.
    ''' </summary>
    Public Property FileLength As Long

    ''' <summary>
    ''' Used for the ordering checks in DownloadManager; System.Version throws on a negative part.
    ''' </summary>
    Public Function ToDotNetVersion() As System.Version
        Return New System.Version(Major, Minor, Build, Revision)
    End Function

    Public Sub New()
    End Sub

    Public Sub New(major As Integer, minor As Integer, build As Integer, revision As Integer)
        Me.Major = major
        Me.Minor = minor
        Me.Build = build
        Me.Revision = revision
    End Sub

    ''' <summary>
    ''' Takes the text after the last slash, so a URL ending in /files/setup.exe names the installer
    ''' setup.exe. DownloadUrl must not be Nothing.
    ''' </summary>
    Public Function GetInstallerFilename() As String
        Return DownloadUrl.Split("/"c).Last()
    End Function

    Public Function IsNewerThan(currentVersion As Version) As Boolean
        If Major > currentVersion.Major Then Return True
        If Major < currentVersion.Major Then Return False

        If Minor > currentVersion.Minor Then Return True
        If Minor < currentVersion.Minor Then Return False

        If Build > currentVersion.Build Then Return True
        If Build < currentVersion.Build Then Return False

        If Revision > currentVersion.Revision Then Return True
        If Revision < currentVersion.Revision Then Return False

        Return False
    End Function

    Public ReadOnly Property VersionNumber As String
        Get
            Return $"{Major}.{Minor}.{Build}.{Revision}"
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return VersionNumber
    End Function

    ''' <summary>
    ''' Also compares DownloadUrl, Hash and FileLength, so a re-published file under the same number
    ''' makes a saved index stale; ReleaseDate and the note fields are ignored.
    ''' </summary>
    Public Function IsEqual(compareTo As Version) As Boolean
        If Major <> compareTo.Major Then Return False
        If Minor <> compareTo.Minor Then Return False
        If Build <> compareTo.Build Then Return False
        If Revision <> compareTo.Revision Then Return False

        If DownloadUrl <> compareTo.DownloadUrl Then Return False
        If Hash <> compareTo.Hash Then Return False
        If FileLength <> compareTo.FileLength Then Return False
        Return True
    End Function
End Class
End Namespace
