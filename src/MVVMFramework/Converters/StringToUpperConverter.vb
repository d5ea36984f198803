' Upper-cases the bound value for display, using the string form of values that are not strings.
' Nothing stays Nothing.
Imports System
Imports System.Globalization
Imports System.Windows

Namespace MVVMFramework.Converters
Public Class StringToUpperConverter
	Inherits BaseMarkupConverter

	Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object

		If value Is Nothing Then
			Return Nothing
		End If

		If TypeOf value Is String Then
			' ToUpper without arguments uses the current thread culture, not the culture the
			' binding passes in.
			Return CType(value, String).ToUpper
		End If

		Return value.ToString.ToUpper
	End Function

	Public Overrides Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
		Throw New NotImplementedException()
	End Function
End Class

End Namespace
