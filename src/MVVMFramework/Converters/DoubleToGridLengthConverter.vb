' Turns a numeric binding value into a GridLength for row or column sizes. The unit comes from the
' converter parameter's text, and the way back keeps only the number.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace MVVMFramework.Converters
Public Class DoubleToGridLengthConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Pixel is the unit whenever no usable string parameter is given.
        Dim type As GridUnitType = GridUnitType.Pixel

        If (parameter IsNot Nothing AndAlso TypeOf (parameter) Is String) Then
            ' TryParse is case-sensitive and on failure writes the enum default, Auto, so Pixel is
            ' set again. "Star" with value 2 gives 2*.
            If Not [Enum].TryParse(parameter, type) Then type = GridUnitType.Pixel
        End If

        ' CDbl of a null value gives 0, so a missing source becomes a zero-pixel length.
        Return New GridLength(CDbl(value), type)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' The unit is dropped, so a length of 2* comes back as 2.0.
        Return CType(value, GridLength).Value
    End Function
End Class
End Namespace
