' Replaces a null binding value with a configured substitute and passes every other value through
' unchanged.
Imports System.Globalization

Namespace MVVMFramework.Converters
Public Class NullObjectToValueOtherwisePassBindingValueConverter(Of T)
    Inherits BaseMarkupConverter

    Public Property NullValue As T

    Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        If value Is Nothing Then
            Return NullValue
        End If
        ' The value is not converted to T, so a non-null value of another type reaches the target
        ' as it is.
        Return value
    End Function

    Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        Throw New NotImplementedException()
    End Function
End Class
''' <summary>
''' NullValue starts at 0 unless it is set, so null becomes 0.
''' </summary>
Public Class NullObjectToIntegerOtherwisePassBindingValueConverter
    Inherits NullObjectToValueOtherwisePassBindingValueConverter(Of Integer)
End Class
End Namespace
