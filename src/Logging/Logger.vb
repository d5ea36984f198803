' Wraps an NLog logger behind ILogger: the constructor fetches the named NLog logger once and
' every method forwards to it. Error, Debug and Info go through Write, which builds a LogEventInfo
' with the logger name cut to at most 249 characters; Warn and the exception methods call NLog
' directly, so they skip that cut. ShowErrorException also shows a message box through
' CoreApplicationServices.MessageBoxDelegate after logging.
Imports System.Diagnostics
Imports System.Windows.Forms
Imports GARTERO.CoreApplicationServices
Imports NLog.LogLevel

Namespace Logging
    Public Class Logger
        Implements ILogger

        ''' <summary>
        ''' Set once in the constructor and used by every logging method.
        ''' </summary>
        Private _logger As NLog.Logger

        <DebuggerStepThrough()> _
        Public Sub New(ByVal loggerName As String)
            _logger = NLog.LogManager.GetLogger(loggerName)
        End Sub

        Public ReadOnly Property Name() As String Implements ILogger.Name
            Get
                Return _logger.Name
            End Get
        End Property

        Public ReadOnly Property ShortName() As String Implements ILogger.ShortName
            Get
                ' Last dot-separated segment: "App.IO.Compression" gives "Compression"; a name
                ' without dots is returned whole.
                Return Name.Split(New Char() {"."c}).Last
            End Get
        End Property

        <DebuggerStepThrough()> _
        Public Sub [Error](ByVal message As String) Implements ILogger.Error
            Write(NLog.LogLevel.Error, message, Nothing)
        End Sub

        <DebuggerStepThrough()> _
        Public Sub [Error](ByVal message As String, ByVal ParamArray args() As Object) Implements ILogger.Error
            Write(NLog.LogLevel.Error, message, args)
        End Sub

        <DebuggerStepThrough()> _
        Public Sub Debug(ByVal message As String) Implements ILogger.Debug
            Write(NLog.LogLevel.Debug, message, Nothing)
        End Sub

        <DebuggerStepThrough()> _
        Public Sub Debug(ByVal message As String, ByVal ParamArray args() As Object) Implements ILogger.Debug
            Write(NLog.LogLevel.Debug, message, args)
        End Sub

        <DebuggerStepThrough()> _
        Public Sub ErrorException(ByVal message As String, ByVal ex As Exception) Implements ILogger.ErrorException
            ' The exception is passed to NLog as the event's exception rather than formatted into
            ' the message.
            _logger.Error(ex, message, Nothing)
        End Sub

        <DebuggerStepThrough()> _
        Public Sub Info(ByVal message As String) Implements ILogger.Info
            Write(NLog.LogLevel.Info, message, Nothing)
        End Sub

        <DebuggerStepThrough()> _
        Public Sub Info(ByVal message As String, ByVal ParamArray args() As Object) Implements ILogger.Info
            Write(NLog.LogLevel.Info, message, args)
        End Sub

        <DebuggerStepThrough()> _
        Public Sub ShowErrorException(ByVal message As String, ByVal title As String, ByVal ex As Exception) Implements ILogger.ShowErrorException
            _logger.Error(ex, message, Nothing)
            ' Runs after the log call, so the error is recorded before the box appears; the box
            ' has an OK button, the Hand icon and no owner window.
            CoreApplicationServices.MessageBoxDelegate.Invoke(message, title, IntPtr.Zero, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Sub

        <DebuggerStepThrough()> _
        Public Sub Warn(ByVal message As String) Implements ILogger.Warn
            _logger.Warn(message)
        End Sub

        <DebuggerStepThrough()> _
        Public Sub Warn(ByVal message As String, ByVal ParamArray args() As Object) Implements ILogger.Warn
            _logger.Warn(message, args)
        End Sub

        <DebuggerStepThrough()> _
        Private Sub Write(ByVal level As NLog.LogLevel, ByVal message As String, ByVal ParamArray args() As Object)
            ' A 300-character name keeps only its first 249 characters.
            Dim loggerName = _logger.Name.Substring(0, If(_logger.Name.Length < 249, _logger.Name.Length, 249))
            Dim logEvent As New NLog.LogEventInfo(level, loggerName, Nothing, message, args)

            _logger.Log(logEvent)
        End Sub
    End Class
End Namespace
