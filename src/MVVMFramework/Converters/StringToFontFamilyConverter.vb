Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

Namespace MVVMFramework.Converters
Public Class StringToFontFamilyConverter
	Implements IValueConverter

	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
		' An existing FontFamily passes through. Nothing gives UnsetValue, so the binding falls
		' back. Any other value becomes a family built from its string form.
		If value Is Nothing Then Return System.Windows.DependencyProperty.UnsetValue
		If TypeOf value Is FontFamily Then
			Return value
		End If
		Return New FontFamily(value.ToString)
	End Function

	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		' Converting back yields the family's Source name, so a bound string property receives the
		' font name.
		If value IsNot Nothing AndAlso TypeOf value Is FontFamily Then
			Return CType(value, FontFamily).Source
		End If
		Return value
	End Function
End Class
End Namespace
