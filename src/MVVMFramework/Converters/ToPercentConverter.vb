Imports System.Globalization

Namespace MVVMFramework.Converters
Public Class ToPercentConverter
	Inherits BaseMarkupConverter

	''' <summary>
	''' Converts the value to a string formatted as a percentage
	''' </summary>
	''' <param name="value">The value.</param>
	Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
		If value Is Nothing Then Return Nothing

		' P0 multiplies by 100 and rounds to a whole number. For example, 0.256 shows as 26 with
		' the culture's percent sign.
		Return String.Format("{0:P0}", value)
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
