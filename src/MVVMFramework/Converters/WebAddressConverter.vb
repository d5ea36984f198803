Imports System
Imports System.Globalization

Namespace MVVMFramework.Converters
''' <summary>
''' converts a text to a web address
''' </summary>
Public Class WebAddressConverter
	Inherits BaseMarkupConverter

	Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
		If value Is Nothing Then
			Return Nothing
		End If

		Dim textValue = TryCast(value, String)

		If textValue Is Nothing Then
			Return Nothing
		End If

		textValue = textValue.Trim

		If String.IsNullOrWhiteSpace(textValue) Then
			Return Nothing
		End If

		' The check ignores case and looks only at the first four letters, so text starting with
		' "HTTP" or "https" is kept as is.
		If Not textValue.ToLower.StartsWith("http") Then
			textValue = "http://" & textValue
		End If

		Return textValue
	End Function

	Public Overrides Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
		Throw New NotImplementedException()
	End Function
End Class
End Namespace
