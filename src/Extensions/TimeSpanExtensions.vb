Imports System.Runtime.CompilerServices

Namespace Extensions
    Public Module TimeSpanExtensions

        ''' <summary>
        ''' Converts the specified <paramref name="timeSpan"/> to a string formatted as weeks, days, hours, minutes, and seconds
        ''' </summary>
        ''' <param name="timeSpan">The time interval to convert to a readable string</param>
        ''' <param name="wholeSeconds">When true, returns the number of seconds as an integer; when false, returns the number of seconds as a floating point number</param>
        <Extension()>
        Public Function ToReadableTime(timeSpan As TimeSpan, Optional wholeSeconds As Boolean = True) As String
            Dim timeSpanAsString As String = ""

            ' Days / 7 is floating-point division, so Floor is needed to get whole weeks. Example:
            ' 10 days 3 hours gives "1 week, 3 days, 3 hours".
            If timeSpan.Days >= 7 Then
                Dim weeks As Double = Math.Floor(timeSpan.Days / 7)
                timeSpanAsString &= ", " & weeks.ToString() & " week" & IIf(weeks > 1, "s", "").ToString
                ' Each unit is subtracted once it is written, so that later parts show only what
                ' remains.
                timeSpan = timeSpan.Subtract(New TimeSpan(CInt(weeks) * 7, 0, 0, 0))
            End If

            If timeSpan.Days > 0 Then
                timeSpanAsString &= ", " & timeSpan.Days.ToString() & " day" & IIf(timeSpan.Days > 1, "s", "").ToString
                timeSpan = timeSpan.Subtract(New TimeSpan(timeSpan.Days, 0, 0, 0))
            End If

            If timeSpan.Hours > 0 Then
                timeSpanAsString &= ", " & timeSpan.Hours.ToString() & " hour" & IIf(timeSpan.Hours > 1, "s", "").ToString
                timeSpan = timeSpan.Subtract(New TimeSpan(0, timeSpan.Hours, 0, 0))
            End If

            If timeSpan.Minutes > 0 Then
                timeSpanAsString &= ", " & timeSpan.Minutes.ToString() & " minute" & IIf(timeSpan.Minutes > 1, "s", "").ToString
                timeSpan = timeSpan.Subtract(New TimeSpan(0, 0, timeSpan.Minutes, 0))
            End If

            ' With whole seconds, a zero remainder adds nothing, so TimeSpan.Zero gives an empty
            ' string and milliseconds are dropped. Otherwise the seconds part is always added,
            ' including the fraction.
            If wholeSeconds Then
                If timeSpan.Seconds > 0 Then timeSpanAsString &= ", " & timeSpan.Seconds.ToString() & " second" & IIf(timeSpan.Seconds > 1, "s", "").ToString

            Else
                timeSpanAsString &= ", " & timeSpan.TotalSeconds.ToString() & " second" & IIf(timeSpan.Seconds > 1, "s", "").ToString
            End If

            ' Strips the leading ", " that comes before the first part.
            If timeSpanAsString.Length > 0 Then timeSpanAsString = timeSpanAsString.Substring(2)

            Return timeSpanAsString
        End Function


    End Module
End Namespace
