' Prefixes a string with the mailto scheme so it can serve as a link target. Any non-string value
' gives Nothing.
Imports System.Globalization

Namespace MVVMFramework.Converters
Public Class MailToConverter
    Inherits BaseMarkupConverter

    Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        If (value Is Nothing) Then Return Nothing

        If (TypeOf (value) Is String) Then
            ' A string "x" becomes "mailto:x". An empty string gives just "mailto:", with no check
            ' on its content.
            Return "mailto:" + CStr(value)
        Else
            Return Nothing
        End If
    End Function

    Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        ' Display only. Writing back throws.
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
