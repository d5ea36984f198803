' Turns a resource key from a binding into the matching resource, looking first in the
' application's resources and then through the main window's resource lookup. Image sources pass
' through untouched, and Nothing stays Nothing.
Imports System
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Media

Namespace MVVMFramework.Converters
Public Class StaticResourceConverter
	Inherits BaseMarkupConverter

	Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
		If value IsNot Nothing Then
			If TypeOf value Is ImageSource Then
				Return value
			End If

			Dim stringValue = CType(value, String)

			Dim resource = Application.Current.Resources(stringValue)

			If resource IsNot Nothing Then Return resource

			' Returns Nothing when neither lookup finds the key.
			Return Application.Current.MainWindow.TryFindResource(stringValue)
		Else
			Return Nothing
		End If
	End Function

	Public Overrides Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object
		Throw New Exception("The method or operation is not implemented.")
	End Function
End Class
End Namespace
