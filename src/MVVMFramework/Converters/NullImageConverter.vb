' Stops null or empty image sources from reaching the target by returning UnsetValue instead. The
' binding then falls back as if no value were set.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace MVVMFramework.Converters
Public Class NullImageConverter
    Inherits BaseMarkupConverter

    Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        If (value Is Nothing) Then
            Return DependencyProperty.UnsetValue
        End If
        ' An empty string would not be a usable image source, so it is treated like null.
        If (TypeOf value Is String) AndAlso (String.IsNullOrEmpty(CType(value, String))) Then
            Return DependencyProperty.UnsetValue
        End If
        ' Anything else, including an actual image object, is returned unchanged.
        Return value
    End Function

    Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        ' The source is never updated from the target.
        Return Binding.DoNothing
    End Function
End Class

End Namespace
