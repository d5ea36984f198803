' Tells whether a bound value is one of WPF's internal placeholder objects, giving True for those
' and False for everything else, including null.
Imports System.Globalization
Imports System.Windows.Data

Namespace MVVMFramework.Converters
Public Class NamedObjectToBooleanConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        If (value Is Nothing) Then Return False
        ' The type is internal to WPF and cannot be referenced from this code, so it is matched by
        ' its full name string.
        If (value.GetType().FullName = "MS.Internal.NamedObject") Then
            Return True
        End If
        Return False
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Display only. Writing back throws.
        Throw New NotImplementedException("NamedObjectToBooleanConverter.ConvertBack: Not Implemented")
    End Function
End Class
End Namespace
