' Picks one side of a Thickness as a Double, chosen by a binding parameter that names the side.
Imports System
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace MVVMFramework.Converters
Public Class ThicknessToDoubleConverter
	Implements IValueConverter
	Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert

		If value Is Nothing Then
			Return Nothing
		End If

		' A value that is not a Thickness throws instead of returning Nothing, so a wrong binding
		' source fails at once.
		If Not TypeOf value Is Thickness Then
			Throw New ArgumentException("ThicknessToDoubleConverter.Convert: value must be of the type Thickness", "value")
		End If

		If parameter Is Nothing Then
			Return Nothing
		End If

		Dim t = CType(value, Thickness)

		' The side name is matched case-insensitively. For a Thickness of 1,2,3,4 (left, top,
		' right, bottom), the parameter "Top" gives 2.
		Select Case parameter.ToString.ToLower()
			Case "top"
				Return t.Top
			Case "bottom"
				Return t.Bottom
			Case "left"
				Return t.Left
			Case "right"
				Return t.Right
			Case Else
				' Unknown side names give the Integer 0, not a Double.
				Return 0
		End Select
	End Function

	Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
		Throw New NotImplementedException("ThicknessToDoubleConverter.ConvertBack: Not implemented")
	End Function
End Class
End Namespace
