Imports NLog.Targets
Imports GARTERO.Logging

Public Class LoggerTests

    ''' <summary>
    ''' Each event is written as level, logger name, message and exception message joined by bars,
    ''' so a call with no exception leaves the last field empty and its expected line ends in a bar.
    ''' </summary>
    Private ReadOnly _target As New MemoryTarget With {.Layout = "${level}|${logger}|${message}|${exception:format=Message}"}

    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test installs its own configuration that
    ''' sends every level to this instance's memory target, and Logs starts empty.
    ''' </summary>
    Public Sub New()
        Dim config As New NLog.Config.LoggingConfiguration()
        config.AddRuleForAllLevels(_target)
        NLog.LogManager.Configuration = config
    End Sub

    <Fact>
    Public Sub EachLevel_ReachesTheLogWithItsMessageAndException()
        Dim log As New Logger("Host.Jobs.Worker")

        log.Debug("d")
        log.Info("i {0}", 1)
        log.Warn("w")
        log.Warn("w {0}", 2)
        log.Error("e {0}", 3)
        ' This is the only call that passes an exception, so it is the only expected line whose
        ' last field is filled, with "boom".
        log.ErrorException("failed", New InvalidOperationException("boom"))

        Assert.Equal({"Debug|Host.Jobs.Worker|d|", "Info|Host.Jobs.Worker|i 1|", "Warn|Host.Jobs.Worker|w|", "Warn|Host.Jobs.Worker|w 2|",
                      "Error|Host.Jobs.Worker|e 3|", "Error|Host.Jobs.Worker|failed|boom"}, _target.Logs.ToArray())
    End Sub

    <Fact>
    Public Sub SingleArgumentForms_LogTheTextUnformatted()
        Dim log As New Logger("L")

        ' A single-argument call is expected to log brace text literally rather than read it as a
        ' format string.
        log.Debug("{0}")
        log.Info("{0}")
        log.Error("{0}")

        Assert.All(_target.Logs, Sub(line) Assert.Contains("|{0}|", line))
        Assert.Equal(3, _target.Logs.Count)
    End Sub

    <Fact>
    Public Sub Write_CutsTheLoggerNameTo249Characters()
        Call New Logger(New String("n"c, 300)).Info("x")

        ' The 300-character name is expected to be logged as its first 249 characters.
        Assert.Equal("Info|" & New String("n"c, 249) & "|x|", _target.Logs.Single())
    End Sub

    <Fact>
    Public Sub ShortName_IsTheLastDottedPart()
        Assert.Equal("Worker", New Logger("Host.Jobs.Worker").ShortName)
    End Sub

End Class
