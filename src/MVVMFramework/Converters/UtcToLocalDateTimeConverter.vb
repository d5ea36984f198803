Namespace MVVMFramework.Converters
Public Class UtcToLocalDateTimeConverter
	Inherits BaseMarkupConverter

	''' <summary>
	''' Converts the specified value.
	''' </summary>
	''' <param name="value">The value.</param>
	''' <param name="targetType">Type of the target.</param>
	''' <param name="parameter">The parameter.</param>
	''' <param name="culture">The culture.</param>
	Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object
		If value Is Nothing Then Return Nothing
		If Not TypeOf value Is Date Then Return Nothing

		' ToLocalTime treats an Unspecified kind as UTC and returns a Local kind unchanged. Only
		' Utc and Unspecified values shift by the local offset.
		Return CType(value, Date).ToLocalTime
	End Function

	''' <summary>
	''' Not implemented
	''' </summary>
	Public Overrides Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object
		Throw New NotImplementedException
	End Function
End Class
End Namespace
