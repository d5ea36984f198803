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
        ' The tokens are turned back into the placeholders: "Page [current] of [total]" becomes
        ' "Page {0} of {1}".
        If Not TypeOf (value) Is String Then Return value
        Return CStr(value).Replace("[current]", "{0}").Replace("[total]", "{1}")
    End Function
End Class
End Namespace
