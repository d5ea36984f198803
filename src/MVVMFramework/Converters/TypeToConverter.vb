' Base for converters that test whether the bound value is of the configured Type and return
' TrueValue or FalseValue.
Imports System
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace MVVMFramework.Converters
Public MustInherit Class TypeToConverter(Of T)
	Implements IValueConverter

	Public Property Type() As Type
	Public Property TrueValue() As T
	Public Property FalseValue() As T

	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
		If value Is Nothing Then
			Return FalseValue
		End If

		' With no Type set, every value counts as a mismatch.
		If Me.Type Is Nothing Then
			Return FalseValue
		End If

		' This tests for the exact type, so an instance of a subclass of Type gives FalseValue,
		' unlike a TypeOf check.
		Return If(value.GetType.Equals(Me.Type), Me.TrueValue, Me.FalseValue)
	End Function

	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Throw New NotImplementedException()
	End Function
End Class
End Namespace
