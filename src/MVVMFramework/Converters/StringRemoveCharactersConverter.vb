' Strips from the bound string every character listed in the string parameter. A value or
' parameter that is not a string is returned unchanged.
Namespace MVVMFramework.Converters
Public Class StringRemoveCharactersConverter
	Inherits BaseMarkupConverter

	Public Overrides Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object
		If value IsNot Nothing AndAlso Not TypeOf value Is String Then Return value

		Dim textValue = CStr(value)

		If parameter IsNot Nothing AndAlso Not TypeOf parameter Is String Then Return value

		Dim charRemove = CStr(parameter)

		' A Nothing value or parameter also returns the input as is.
		If textValue Is Nothing OrElse charRemove Is Nothing Then Return value

		' Each character is removed on its own, so a parameter of "-/" turns "12-34/56" into
		' "123456".
		For Each c In charRemove
			textValue = textValue.Replace(c, "")
		Next

		Return textValue
	End Function

	Public Overrides Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object
		Throw New NotImplementedException
	End Function
End Class

End Namespace
