' Extension methods on DateTime. Seven weekday helpers each pass a fixed DayOfWeek to
' NearestDayOfTheWeek, which rolls a date forward to that weekday. ToUnixEpochDate gives whole
' seconds since 1970 UTC.
Imports System.Runtime.CompilerServices

Namespace Extensions
    Public Module DateTimeExtensions

        <Extension()>
        Public Function NearestDayOfTheWeek(ByVal [date] As DateTime, ByVal dayOfWeek As System.DayOfWeek) As DateTime
            Dim day As DayOfWeek = [date].DayOfWeek
            Dim newDate As DateTime

            If day < dayOfWeek Then
                ' Monday (1) towards Friday (5) adds 4 days.
                newDate = [date].AddDays(dayOfWeek - day)
            ElseIf day > dayOfWeek Then
                ' Friday (5) towards Monday (1) adds 1 - 5 + 7 = 3 days, giving the following
                ' Monday.
                newDate = [date].AddDays(dayOfWeek - day + 7)
            Else
                newDate = [date]
            End If

            Return newDate
        End Function

        <Extension()>
        Function NearestFriday(ByVal [date] As DateTime) As DateTime
            Return [date].NearestDayOfTheWeek(DayOfWeek.Friday)
        End Function

        <Extension()>
        Function NearestMonday(ByVal [date] As DateTime) As DateTime
            Return [date].NearestDayOfTheWeek(DayOfWeek.Monday)
        End Function

        <Extension()>
        Function NearestSaturday(ByVal [date] As DateTime) As DateTime
            Return [date].NearestDayOfTheWeek(DayOfWeek.Saturday)
        End Function

        <Extension()>
        Function NearestSunday(ByVal [date] As DateTime) As DateTime
            Return [date].NearestDayOfTheWeek(DayOfWeek.Sunday)
        End Function

        <Extension()>
        Function NearestThursday(ByVal [date] As DateTime) As DateTime
            Return [date].NearestDayOfTheWeek(DayOfWeek.Thursday)
        End Function

        <Extension()>
        Function NearestTuesday(ByVal [date] As DateTime) As DateTime
            Return [date].NearestDayOfTheWeek(DayOfWeek.Tuesday)
        End Function

        <Extension()>
        Function NearestWednesday(ByVal [date] As DateTime) As DateTime
            Return [date].NearestDayOfTheWeek(DayOfWeek.Wednesday)
        End Function

        <Extension()>
        Function ToUnixEpochDate(ByVal [date] As DateTime) As Long
            ' The date is converted to UTC first, so Local and Unspecified kinds are shifted by
            ' the local offset. VB's Double-to-Long conversion rounds any fractional second, and
            ' dates before 1970 give negative values.
            Return CType((CType([date].ToUniversalTime, DateTimeOffset) - New DateTimeOffset(1970, 1, 1, 0, 0, 0, TimeSpan.Zero)).TotalSeconds, Long)
        End Function


    End Module
End Namespace
