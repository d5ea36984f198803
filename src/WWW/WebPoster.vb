' Sends the name and value pairs in WebParameters as a URL-encoded form POST to the URL given to
' the constructor. The reply comes back either as a string with double quotes stripped or as the
' first XML element of the reply. Both public methods go through PostItInternal, which clears
' ErrorDescription on each call; on a non-OK status or any exception it sets ErrorDescription and
' returns Nothing instead of throwing, and it logs only the exceptions. Callers fill WebParameters
' before posting, and each post rebuilds the body from the current pairs.
Imports GARTERO.WWW.Http
Imports System.Xml

Namespace WWW
Public Class WebPoster

    ''' <summary>
    ''' Created with the instance and never replaced, so the collection returned by the
    ''' WebParameters property is the one read at post time.
    ''' </summary>
    Private _webParameters As New WebParameters
    Private _errorDescription As String
    Private _url As String


    ''' <summary>
    ''' Empty after a successful post and otherwise describes the failure of the last call;
    ''' PostItAndReturnXml can also overwrite it with a parse error.
    ''' </summary>
    Public ReadOnly Property ErrorDescription As String
        Get
            Return _ErrorDescription
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the post failed. Every double-quote character is removed, so a reply of
    ''' "OK" in quotes comes back as OK, and quotes inside the text are removed too.
    ''' </summary>
    Public Function PostItAndReturnString() As String
        Dim str As String

        str = PostItInternal()

        ' The check skips Replace when the post returned Nothing, which would otherwise throw; an
        ' empty reply is returned unchanged.
        If Not String.IsNullOrEmpty(str) Then
            str = str.Replace("""", "")
        End If

        PostItAndReturnString = str

    End Function



    Private Function PostItInternal() As String
        Dim request As Net.HttpWebRequest
        Dim response As Net.HttpWebResponse
        Dim parameters As String = ""

        ' Cleared first, so a message left by an earlier failed call never survives a later
        ' success.
        _ErrorDescription = ""

        Try
            request = RequestFactory.BuildRequest(CoreApplicationServices.GetProxyconfiguration, _url, "POST")
            ' Redirects are followed, so the status checked below belongs to the final response;
            ' KeepAlive False asks for the connection to be closed after this reply.
            request.AllowAutoRedirect = True
            request.KeepAlive = False

            ' Joins the pairs as name=value separated by &, each part encoded by
            ' WebUtility.UrlEncode. For example, (user, "a b") and (code, "x&y") give
            ' user=a+b&code=x%26y. An empty collection leaves an empty body.
            For index As Integer = 0 To _webParameters.Count - 1
                If index = 0 Then
                    parameters = Net.WebUtility.UrlEncode(_webParameters(index).Name) & "=" & Net.WebUtility.UrlEncode(_webParameters(index).Value)
                Else
                    parameters = parameters & "&" & Net.WebUtility.UrlEncode(_webParameters(index).Name) & "=" & Net.WebUtility.UrlEncode(_webParameters(index).Value)
                End If

            Next

            ' ASCII is enough because UrlEncode output contains only ASCII characters, with
            ' non-ASCII text already percent-encoded.
            Dim byteArray() As Byte = System.Text.Encoding.ASCII.GetBytes(parameters)


            request.Headers.Add(Net.HttpRequestHeader.Pragma, "no-cache")
            request.ContentType = "application/x-www-form-urlencoded"
            ' ContentLength must be set before the request stream is opened and must equal the
            ' number of bytes written.
            request.ContentLength = byteArray.Length

            ' Disposing the stream completes the body before GetResponse is called.
            Using dataStream As System.IO.Stream = request.GetRequestStream
                dataStream.Write(byteArray, 0, byteArray.Length)
            End Using

            ' HttpWebRequest throws a WebException for error statuses such as 404 or 500, so only
            ' statuses it returns normally reach the check below.
            response = request.GetResponse

            ' Only 200 counts as success; a status such as 204 goes to the Else branch.
            If response.StatusCode = Net.HttpStatusCode.OK Then
                Dim responseString As String = Nothing
                Using reader As New System.IO.StreamReader(response.GetResponseStream())
                    responseString = reader.ReadToEnd()
                End Using

                ' Closing the response releases the connection before the body is returned.
                response.Close()


                Return responseString
            Else
                ' Example: a 204 reply gives "ServerStatusCode=204:No Content". This path sets the
                ' message but writes nothing to the log.
                _ErrorDescription = "ServerStatusCode=" & CType((response.StatusCode), Integer) & ":" & response.StatusDescription
                response.Close()

                Return Nothing
            End If

        Catch ex1 As Net.WebException
            'this try catch DOES handle 404 errors

            If ex1.Response IsNot Nothing Then
                ' With an error response present, the server's body is read and logged along with
                ' the URL, the numeric status and the status name, for example 404 and NotFound.
                Using responseStream = ex1.Response.GetResponseStream()
                    Using responseReader = New System.IO.StreamReader(responseStream)
                        Dim httpStatusCode = "HttpStatusCode: " & CType((CType((ex1.Response), Net.HttpWebResponse).StatusCode), Integer)

                        Dim errorMessage = responseReader.ReadToEnd()
                        Dim status = CType((ex1.Response), Net.HttpWebResponse).StatusCode

                        ' Only the exception message goes into ErrorDescription; the server's
                        ' error body appears only in the log.
                        _ErrorDescription = ex1.Message
                        CoreApplicationServices.LogManager.GetLogger().ErrorException(String.Format("WebPoster.PostItInternal: {0} {1} ErrorMessage: {2} httpStatusCode: {3}{4}", _url, httpStatusCode, errorMessage, status, Environment.NewLine), ex1)

                    End Using
                End Using
            Else
                ' Reached when there is no response at all, for example when the connection could
                ' not be made.
                _ErrorDescription = ex1.Message
                CoreApplicationServices.LogManager.GetLogger().ErrorException("WebPoster.PostItInternal:" & _url, ex1)
            End If

            ' Every WebException ends with Nothing, so callers see failure only through the return
            ' value and ErrorDescription.
            Return Nothing

        Catch ex2 As Exception
            ' Any other exception, including one raised while the request is built, is handled the
            ' same way.
            _ErrorDescription = ex2.Message
            CoreApplicationServices.LogManager.GetLogger().ErrorException("WebPoster.PostItInternal:" & _url, ex2)
            Return Nothing
        End Try
    End Function

    Public Function PostItAndReturnXml() As XmlNode
        Dim str As String
        Dim node As XmlNode = Nothing

        ' A failed post leaves str as Nothing, so parsing is skipped and the ErrorDescription set
        ' by PostItInternal stays in place.
        str = PostItInternal()

        Try
            If Not String.IsNullOrEmpty(str) Then
                Dim xmlDoc As XmlDocument = New XmlDocument
                ' A reply that is not well-formed XML makes LoadXml throw, which the Catch turns
                ' into a Nothing result.
                xmlDoc.LoadXml(str)

                ' //server_time matches the first such element anywhere in the reply. If CDate
                ' cannot read its text, the whole call returns Nothing even though the XML parsed.
                node = xmlDoc.SelectSingleNode("//server_time")
                If Not node Is Nothing Then
                    CoreApplicationServices.AccessController.MetaInfo.SetServerTime(CDate(node.InnerText))
                End If

                ' Walks the top-level children and skips the declaration, comments and whitespace
                ' to return the root element; for <?xml ...?><reply/>, the reply element is
                ' returned.
                node = xmlDoc.FirstChild
                While Not node Is Nothing
                    If node.NodeType = XmlNodeType.Element Then
                        Return node
                    End If
                    node = node.NextSibling
                End While
            End If

        Catch ex As Exception
            _ErrorDescription = ex.Message
            CoreApplicationServices.LogManager.GetLogger().ErrorException("WebPoster.PostItAndReturnXml", ex)
            Return Nothing
        End Try

        ' Reached only for an empty or failed reply, because a document that loads always has a
        ' root element, which the loop returns.
        Return Nothing
    End Function

    ''' <summary>
    ''' Stores the URL without checking it; a bad URL surfaces only as a failure when posting.
    ''' </summary>
    Sub New(url As String)
        _url = url
    End Sub

    ''' <summary>
    ''' Always returns the same collection, so pairs added to it before a post are the ones sent.
    ''' </summary>
    Public ReadOnly Property WebParameters As WebParameters
        Get
            Return _webParameters
        End Get
    End Property

End Class
End Namespace
