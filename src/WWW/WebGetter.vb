' Downloads a URL with HTTP GET through RequestFactory, using the application's proxy settings and
' no user credentials. The body is returned as a saved file, as a string with double quotes
' removed, or as the root element of parsed XML. Failures are caught and logged, and the message
' is kept in ErrorDescription, so callers see False or Nothing. The URL is fixed at construction,
' so one instance serves repeated calls to the same address.
Imports System.IO
Imports System.Net
Imports System.Xml
Imports GARTERO.WWW

Namespace WWW
Public Class WebGetter

    ''' <summary>
    ''' Reset at the start of each download and set only when that download fails.
    ''' </summary>
    Private _errorDescription As String
    Private _url As String

    Public ReadOnly Property ErrorDescription() As String
        Get
            Return _errorDescription
        End Get
    End Property

    ''' <summary>
    ''' Returns True only after a 200 OK body has been copied into the file, which File.Create
    ''' replaces if it already exists. A non-OK status that raises no exception returns False and
    ''' leaves ErrorDescription empty.
    ''' </summary>
    Public Function GetItAndSaveToFile(localFilename As String) As Boolean
        _errorDescription = ""
        Try
            Dim Request As HttpWebRequest = RequestFactory.BuildRequest(CoreApplicationServices.GetProxyConfiguration, _url, "GET")
            Request.AllowAutoRedirect = True
            Request.KeepAlive = False
            Using resp As HttpWebResponse = CType(Request.GetResponse(), HttpWebResponse)
                If (resp.StatusCode = System.Net.HttpStatusCode.OK) Then
                    Using file As FileStream = System.IO.File.Create(localFilename)
                        Using receiveStream As Stream = resp.GetResponseStream
                            receiveStream.CopyTo(file)
                            Return True
                        End Using
                    End Using
                End If
            End Using
        Catch ex As WebException
            ' Having no response means the failure happened before any HTTP reply, such as a
            ' name-resolution or connection error, so only the exception message is recorded.
            If ex.Response Is Nothing Then
                _errorDescription = ex.Message
                CoreApplicationServices.LogManager.GetLogger.ErrorException("WebGetter.GetItAndSaveToFile:" & _url, ex)
            Else
                ' When a response exists, the server's error body and status code go into the log,
                ' while ErrorDescription still receives only the exception message.
                Using stream As Stream = ex.Response.GetResponseStream
                    Using reader As StreamReader = New StreamReader(stream)
                        Dim httpStatusCode As String = "HttpStatusCode: " & CInt(CType(ex.Response, HttpWebResponse).StatusCode)
                        Dim errorMessage As String = reader.ReadToEnd
                        Dim status As HttpStatusCode = CType(ex.Response, HttpWebResponse).StatusCode
                        _errorDescription = ex.Message
                        CoreApplicationServices.LogManager.GetLogger.ErrorException(String.Format("WebGetter.GetItAndSaveToFile: {0} {1} ErrorMessage: {2} httpStatusCode: {3}{4}", _url, httpStatusCode, errorMessage, status, Environment.NewLine), ex)
                    End Using
                End Using
            End If
        Catch ex As Exception
            _errorDescription = ex.Message
            CoreApplicationServices.LogManager.GetLogger.ErrorException("WebGetter.GetItAndSaveToFile:" & _url, ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns the first element node at document level, skipping the XML declaration, comments and
    ''' whitespace before it. An empty body or a parse error gives Nothing, and a parse error also
    ''' sets ErrorDescription.
    ''' </summary>
    Public Function GetItAndReturnXml() As XmlNode
        Dim xmlString As String = Me.GetItInternal
        Dim rtnNode As XmlNode = Nothing
        Dim doc As XmlDocument
        Dim node As XmlNode

        Try
            If Not String.IsNullOrEmpty(xmlString) Then
                doc = New XmlDocument
                doc.LoadXml(xmlString)
                node = doc.FirstChild
                Do Until node Is Nothing
                    If node.NodeType = XmlNodeType.Element Then
                        rtnNode = node
                        Exit Do
                    End If
                    node = node.NextSibling
                Loop
            End If
        Catch ex As Exception
            _errorDescription = ex.Message
            CoreApplicationServices.LogManager.GetLogger.ErrorException("WebGetter.GetItAndReturnXml", ex)
            rtnNode = Nothing
        End Try
        Return rtnNode
    End Function

    Public Function GetItAndReturnString() As String
        Dim rtn As String = Me.GetItInternal
        If Not String.IsNullOrEmpty(rtn) Then
            ' Strips every double quote in the body, not only the surrounding ones: "x" comes back
            ' as x, and a"b as ab.
            rtn = rtn.Replace(Chr(34), "") ' get rid of quotes
        End If
        Return rtn
    End Function

    ''' <summary>
    ''' Shared by the string and XML methods: returns the full body on 200 OK and Nothing otherwise.
    ''' GetResponse raises WebException for error statuses, so the Else branch handles the remaining
    ''' non-OK codes and records the numeric code and description.
    ''' </summary>
    Private Function GetItInternal() As String
        Dim Request As HttpWebRequest

        _errorDescription = ""
        Try
            Request = RequestFactory.BuildRequest(CoreApplicationServices.GetProxyConfiguration, _url, "GET")
            Request.AllowAutoRedirect = True
            Request.KeepAlive = False
            Dim resp As HttpWebResponse = CType(Request.GetResponse(), HttpWebResponse)
            If (resp.StatusCode = System.Net.HttpStatusCode.OK) Then
                Dim result As String = Nothing
                Using sr As StreamReader = New StreamReader(resp.GetResponseStream)
                    result = sr.ReadToEnd
                End Using
                resp.Close()
                Return result
            Else
                _errorDescription = "ServerStatusCode=" & CInt(resp.StatusCode) & ":" & resp.StatusDescription
                resp.Close()
                Return Nothing
            End If
        Catch ex As WebException
            If ex.Response Is Nothing Then
                _errorDescription = ex.Message
                CoreApplicationServices.LogManager.GetLogger.ErrorException("WebGetter.GetItInternal:" & _url, ex)
                Return Nothing
            Else
                Using stream As Stream = ex.Response.GetResponseStream
                    Using reader As StreamReader = New StreamReader(stream)
                        Dim httpStatusCode As String = "HttpStatusCode: " & CInt(CType(ex.Response, HttpWebResponse).StatusCode)
                        Dim errorMessage As String = reader.ReadToEnd
                        Dim status As HttpStatusCode = CType(ex.Response, HttpWebResponse).StatusCode
                        _errorDescription = ex.Message
                        CoreApplicationServices.LogManager.GetLogger.ErrorException(String.Format("WebGetter.GetItInternal: {0} {1} ErrorMessage: {2} httpStatusCode: {3}{4}", _url, httpStatusCode, errorMessage, status, Environment.NewLine), ex)
                    End Using
                End Using
                Return Nothing
            End If
        Catch ex As Exception
            _errorDescription = ex.Message
            CoreApplicationServices.LogManager.GetLogger.ErrorException("WebGetter.GetItInternal:" & _url, ex)
            Return Nothing
        End Try
    End Function

    Public Sub New(url As String)
        _url = url
    End Sub

End Class
End Namespace
