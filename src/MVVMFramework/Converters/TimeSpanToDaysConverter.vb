' Exposes the whole-day part of a bound TimeSpan. Values that are not TimeSpans give Nothing.
Namespace MVVMFramework.Converters
''' <summary>
''' This converted converts a timespan object to it's Days property
''' </summary>
Public Class TimeSpanToDaysConverter
	Inherits BaseMarkupConverter

	Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object
		If value Is Nothing Then Return Nothing
		If Not TypeOf value Is TimeSpan Then Return Nothing

		' Days drops the hours and rounds toward zero, so 1.23:00 gives 1 and -1.23:00 gives -1.
		Return CType(value, TimeSpan).Days
	End Function

	Public Overrides Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object
		Throw New NotImplementedException
	End Function
End Class
End Namespace
