Imports System.Globalization
Imports System.Windows.Data

Namespace MVVMFramework.Converters
Public Class NullableValueConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object _
          Implements IValueConverter.Convert
        ' Source values reach the target untouched, Nothing included; only the back direction
        ' alters anything.
        Return value
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object _
          Implements IValueConverter.ConvertBack
        ' The null-conditional call yields Nothing for a Nothing value, so one check covers both
        ' cases: an empty text box string returns Nothing, while "0" returns "0" unchanged.
        Dim valueAsString = value?.ToString()

        ' Nothing and empty text go to the source as Nothing; any other value goes unchanged.
        If String.IsNullOrEmpty(valueAsString) Then Return Nothing

        Return value
    End Function
End Class
End Namespace
