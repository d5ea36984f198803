' Maps a binding value to one of two configured values, based only on whether it is null. The
' generic base does the test, and the typed subclasses exist so each result type can be set in
' XAML.
Imports System.Globalization
Imports System.Windows

Namespace MVVMFramework.Converters
Public Class NullObjectToValueConverter(Of T)
    Inherits BaseMarkupConverter

    ''' <summary>
    ''' Neither property is given a default, so both start at the default of T.
    ''' </summary>
    Public Property NullValue As T

    Public Property InstanceValue As T

    Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        If value Is Nothing Then
            Return NullValue
        End If
        ' Any non-null value, including an empty string or False, gives InstanceValue.
        Return InstanceValue
    End Function

    Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        Throw New NotImplementedException()
    End Function
End Class

Public Class NullObjectToBooleanConverter
    Inherits NullObjectToValueConverter(Of Boolean)

    Public Overrides Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object
        ' Only delegates to the base, so the behaviour is identical.
        Return MyBase.Convert(value, targetType, parameter, culture)
    End Function

End Class

''' <summary>
''' With no values set, both results are Nothing, so the target gets Nothing either way.
''' </summary>
Public Class NullObjectToStringConverter
    Inherits NullObjectToValueConverter(Of String)
End Class

''' <summary>
''' Visibility's default is Visible, so an unconfigured instance yields Visible for both null and
''' non-null values.
''' </summary>
Public Class NullObjectToVisibilityConverter
    Inherits NullObjectToValueConverter(Of Visibility)
End Class
End Namespace
