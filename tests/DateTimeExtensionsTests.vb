Imports System.Globalization
Imports System.Threading
Imports GARTERO.Extensions

Public Class DateTimeExtensionsTests

    ' 2024-01-06 is a Saturday.
    <Fact>
    Public Sub NearestFriday_GivesTheNextFriday()
        ' Six days later gives the 12th, with the time of day kept.
        Assert.Equal(New DateTime(2024, 1, 12, 9, 30, 0), New DateTime(2024, 1, 6, 9, 30, 0).NearestFriday())
    End Sub

    <Theory>
    <InlineData(6, DayOfWeek.Saturday, 6)>
    <InlineData(3, DayOfWeek.Friday, 5)>
    Public Sub NearestDayOfTheWeek_NeverGoesBack(startDay As Integer, target As DayOfWeek, expectedDay As Integer)
        ' A date already on the target day is returned unchanged; from Wednesday the 3rd, the next
        ' Friday is the 5th.
        Assert.Equal(New DateTime(2024, 1, expectedDay), New DateTime(2024, 1, startDay).NearestDayOfTheWeek(target))
    End Sub

    <Theory>
    <InlineData(86400000, 86400)>
    <InlineData(600, 1)>
    Public Sub ToUnixEpochDate_CountsSecondsFrom1970Utc(millisecondsAfterEpoch As Long, expected As Long)
        Dim d As New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
        ' 86,400,000 ms is one day, or 86,400 seconds. 600 ms gives 1 rather than 0, so a fraction
        ' is not simply cut off.
        Assert.Equal(expected, d.AddMilliseconds(millisecondsAfterEpoch).ToUnixEpochDate())
    End Sub

    <Fact>
    Public Sub ToUnixEpochDate_ConvertsLocalTimeToUtc()
        Dim utc As New DateTime(2000, 1, 1, 0, 0, 0, DateTimeKind.Utc)
        ' A UTC instant and its local-time form must give the same count, so local values are
        ' converted to UTC before counting.
        Assert.Equal(utc.ToUnixEpochDate(), utc.ToLocalTime().ToUnixEpochDate())
    End Sub

    <Theory>
    <InlineData(10, 3, 0, 0, "1 week, 3 days, 3 hours")>
    <InlineData(14, 0, 1, 1, "2 weeks, 1 minute, 1 second")>
    <InlineData(1, 1, 2, 0, "1 day, 1 hour, 2 minutes")>
    <InlineData(0, 0, 0, 0, "")>
    Public Sub ToReadableTime_WholeSeconds(days As Integer, hours As Integer, minutes As Integer, seconds As Integer, expected As String)
        ' Every case adds 400 ms, which whole-second output drops. Ten days split into 1 week and
        ' 3 days, units are singular at 1, zero units are left out, and an all-zero span gives an
        ' empty string.
        Assert.Equal(expected, New TimeSpan(days, hours, minutes, seconds, 400).ToReadableTime())
    End Sub

    <Fact>
    Public Sub ToReadableTime_FractionalSeconds()
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        Try
            ' The culture is pinned to invariant so the decimal separator is a dot. It is restored
            ' in Finally so later code on this thread sees the original.
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
            Assert.Equal("1 minute, 2.5 seconds", New TimeSpan(0, 0, 1, 2, 500).ToReadableTime(False))
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub ToMajorMinor_DropsBuildAndRevision()
        ' Only the major and minor parts survive, so the result equals a two-part Version.
        Assert.Equal(New Version(1, 2), New Version(1, 2, 3, 4).ToMajorMinor())
    End Sub

End Class
