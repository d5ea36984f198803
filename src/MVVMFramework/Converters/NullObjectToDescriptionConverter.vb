' Shows a placeholder text for null values and the value's own text otherwise, for one-way
' display.
Imports System.Globalization
Imports System.Windows.Data

Namespace MVVMFramework.Converters
Public Class NullObjectToDescriptionConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object _
          Implements IValueConverter.Convert
        If value Is Nothing Then
            ' The converter parameter serves as the placeholder. With no parameter, null stays
            ' null.
            Return parameter
        End If
        ' Non-null values are always turned into text, even when they are not strings.
        Return value.ToString
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object _
          Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class
End Namespace
