Namespace Logging
    ''' <summary>
    ''' Every level has a plain-message form and a form with extra arguments.
    ''' </summary>
    Public Interface ILogger


        ' The name of the logger, which is usually the full name of the class, but can be anything.
        ReadOnly Property Name As String

        ' A short version of the name that is easier to read in the app as opposed to what you see in logs, which can be
        ' much more verbose. The regular name includes full namespace and class name, while the short name includes only
        ' the class name.
        ReadOnly Property ShortName As String

        ' Debug messages include anything that is helpful when trying to solve a problem
        Sub Debug(ByVal message As String)
        ''' <summary>
        ''' The args overloads take values to combine with the message.
        ''' </summary>
        Sub Debug(ByVal message As String, ByVal ParamArray args() As Object)

        ' Warn messages imply that something bad could happen in the future, but it hasn't happened yet.
        Sub Warn(ByVal message As String)
        Sub Warn(ByVal message As String, ByVal ParamArray args() As Object)

        ' Indicates failure in the current activity.
        Sub ShowErrorException(ByVal message As String, ByVal title As String, ByVal ex As Exception)
        ''' <summary>
        ''' Logs the message with the exception, while ShowErrorException also takes a title for
        ''' display.
        ''' </summary>
        Sub ErrorException(ByVal message As String, ByVal ex As Exception)

        ' Each log level show up in the log output, although some may be supressed when showing them in on-screen log viewer.
        Sub [Error](ByVal message As String)
        Sub [Error](ByVal message As String, ByVal ParamArray args() As Object)

        ' Info messages like WAY too many of these and you'll get lost in all the noise!
        Sub Info(ByVal message As String)
        Sub Info(ByVal message As String, ByVal ParamArray args() As Object)


    End Interface
End Namespace
