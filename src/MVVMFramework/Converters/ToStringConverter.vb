Imports System.Globalization

Namespace MVVMFramework.Converters
Public Class ToStringConverter
	Inherits BaseMarkupConverter

	''' <summary>
	''' Converts the value to a string according to the format in the parameter value. A parameter of "C" formats like "{0:C}"
	''' </summary>
	''' <param name="value">The value.</param>
	''' <param name="targetType">The target type.</param>
	''' <param name="parameter">The parameter.</param>
	''' <param name="culture">The culture.</param>
	''' <returns>
	''' The formatted value, or Nothing if the value is Nothing.
	''' </returns>
	Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
		If value Is Nothing Then Return Nothing
		If parameter Is Nothing Then
			Return value.ToString
		End If

		' The parameter is placed inside a composite format item. A parameter of "N2" turns 1234.5
		' into "1,234.50" when the current culture is English.
		If TypeOf parameter Is String Then
			Return String.Format("{0:" & CStr(parameter) & "}", value)
		End If

		' A parameter that is not a string is ignored, and plain ToString is used.
		Return value.ToString
	End Function

	''' <summary>
	''' This method does nothing and throws an exception if called.
	''' </summary>
	''' <exception cref="System.NotImplementedException"></exception>
	Public Overrides Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
		Throw New NotImplementedException
	End Function

End Class
End Namespace
