' Formats a TimeSpan as text such as "2 days, 3 hours, 5 minutes". Leading units that are zero are
' dropped, and a count of one uses the singular word.
Namespace MVVMFramework.Converters
Public Class TimespanToReadableStringConverter
	Inherits BaseMarkupConverter
	Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object
		If value Is Nothing Then Return Nothing
		If Not TypeOf value Is TimeSpan Then Return Nothing

		Dim ts = CType(value, TimeSpan)

		Dim daysPluralPostfix = If(ts.Days = 1, "day", "days")
		Dim hoursPluralPostfix = If(ts.Hours = 1, "hour", "hours")
		Dim minutesPluralPostfix = If(ts.Minutes = 1, "minute", "minutes")

		' The custom specifiers %d, %h and %m print the day, hour and minute parts, so 1.02:01:00
		' gives "1 day, 2 hours, 1 minute".
		If ts.Days <> 0 Then
			Return String.Format("{0:%d} {1}, {0:%h} {2}, {0:%m} {3}",
								 ts, daysPluralPostfix, hoursPluralPostfix, minutesPluralPostfix)
		ElseIf ts.Hours <> 0 Then
			Return String.Format("{0:%h} {1}, {0:%m} {2}",
								 ts, hoursPluralPostfix, minutesPluralPostfix)
		ElseIf ts.TotalMinutes < 1 Then
			Return "Less than 1 minute"
		Else
			Return String.Format("{0:%m} {1}",
								 ts, minutesPluralPostfix)
		End If
	End Function

	Public Overrides Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object
		Throw New NotImplementedException
	End Function
End Class
End Namespace
