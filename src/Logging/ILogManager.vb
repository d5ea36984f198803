' Hands out loggers, either unnamed or by name, and exposes the log folder and the session's log
' file name.
Namespace Logging
Public Interface ILogManager

  Function GetLogger() As ILogger
  Function GetLogger(name As String) As ILogger

  ReadOnly Property LogFolder As String
  ReadOnly Property SessionLogFileName As String

End Interface
End Namespace
