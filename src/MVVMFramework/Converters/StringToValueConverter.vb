' Base for converters that compare the bound string with StringValue and return TrueValue on a
' match, FalseValue otherwise. Subclasses fix the two result values.
Imports System
Imports System.Globalization
Imports System.Windows

Namespace MVVMFramework.Converters
Public MustInherit Class StringToValueConverter(Of T)
	Inherits BaseMarkupConverter

	Public Property FalseValue() As T
	Public Property TrueValue() As T
	Public Property StringValue() As String
	Public Property IsCaseSensitive() As Boolean

	Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object

		If value Is Nothing Then
			Return FalseValue
		End If

		If String.IsNullOrWhiteSpace(StringValue) Then
			Return FalseValue
		End If

		' Inputs that are not strings become Nothing here and so give FalseValue, as do empty or
		' whitespace-only strings.
		Dim stringInputValue = TryCast(value, String)
		
		If String.IsNullOrWhiteSpace(stringInputValue) Then
			Return FalseValue
		End If

		If IsCaseSensitive Then
			Return If(StringValue = stringInputValue, TrueValue, FalseValue)
		Else
			' A case-insensitive match lowers both sides, so "Open" equals "OPEN".
			Return If(StringValue.ToLower = stringInputValue.ToLower, TrueValue, FalseValue)
		End If
	End Function

	Public Overrides Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
		Throw New NotImplementedException()
	End Function
End Class
End Namespace
