Imports System.Net

Namespace IO.Installer
''' <summary>
''' Result of the check function given to DownloadManager, which reads only Success and
''' NewVersionAvailable.
''' </summary>
Public Class NewVersionAvailableResult
    Public Success As Boolean
    Public NewVersionAvailable As Version
    Public ErrorStatus As String
    Public ErrorMessage As String

    Public HttpStatusCode As HttpStatusCode
    Public WebExceptionStatus As WebExceptionStatus
End Class
End Namespace
