' Replaces NaN and unusable values with 0.0 so numeric targets always get a number. Valid numbers
' pass through in their original type.
Imports System.Globalization
Imports System.Windows.Data

Namespace MVVMFramework.Converters
Public Class NaNDoubleToZeroConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim valueDouble As Double

        ' The value is checked through its text. Double.NaN prints as the NaN symbol, which
        ' TryParse reads back as NaN.
        If (value IsNot Nothing AndAlso Double.TryParse(value.ToString(), valueDouble)) Then

            If Double.IsNaN(valueDouble) Then
                Return 0.0
            End If

            ' The original object is returned, not the parsed double, so an Integer 5 stays an
            ' Integer.
            Return value

        End If

        ' Null or text that does not parse as a number, such as "abc", also gives 0.0.
        Return 0.0

    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class
End Namespace
