' Multi-binding converter that passes on only its first value. The other bound values act as extra
' sources, and any change in them runs the binding again.
Imports System.Globalization
Imports System.Windows.Data

Namespace MVVMFramework.Converters
Public Class TriggerConverter
	Implements IMultiValueConverter

	''' <summary>
	''' This returns the first value in the multi value set
	''' </summary>
	Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
		If values.Length < 1 Then
			' An empty value set leaves the target as it is.
			Return Binding.DoNothing
		End If

		Return values(0)
	End Function

	Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
		Throw New NotImplementedException
	End Function
End Class
End Namespace
