' Builds a Rect at 0,0 whose size comes from the first two multi-binding values, read as width and
' then height.
Imports System
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace MVVMFramework.Converters
Public Class WidthAndHeightToRectConverter
	Implements IMultiValueConverter

	Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
		' If either value is still unset, this returns Nothing. The Or evaluates both sides, so at
		' least two values must be present.
		If values(0) Is DependencyProperty.UnsetValue Or values(1) Is DependencyProperty.UnsetValue Then Return Nothing

		Dim actualWidth = CType(values(0), Double)
		Dim actualHeight = CType(values(1), Double)

		' Values of 120 and 40 give Rect(0, 0, 120, 40).
		Return New Rect(0, 0, actualWidth, actualHeight)
	End Function

	Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
		Throw New NotImplementedException
	End Function
End Class
End Namespace
