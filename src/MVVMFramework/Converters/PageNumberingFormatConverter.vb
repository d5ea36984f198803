Imports System.Globalization

Namespace MVVMFramework.Converters
Public Class PageNumberingFormatConverter
    Inherits BaseMarkupConverter

    Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        If value Is Nothing Then Return Nothing

        ' Replaces placeholders: "Page {0} of {1}" becomes "Page [current] of [total]".
        If Not TypeOf (value) Is String Then Return value

        'Ersetzen der Platzhalter im Format-String
        Return CStr(value).Replace("{0}", "[current]").Replace("{1}", "[total]")
    End Function

    Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        ' The tokens are not turned back into {0} and {1}; edited text goes back as typed.
        Return value
    End Function
End Class
End Namespace
