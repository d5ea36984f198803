' Converts between a SolidColorBrush and its Color in both directions. Null passes through, and
' any other type throws an ArgumentException instead of returning a fallback.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

Namespace MVVMFramework.Converters
Public Class SolidBrushToColorConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then
            Return Nothing
        End If

        ' Gradient or image brushes have no single color, so they are rejected here.
        If (TypeOf value Is SolidColorBrush) = False Then
            Throw New ArgumentException("SolidBrushToColorConverter.Convert: value must be of the type SolidColorBrush",
               "value")
        End If

        ' Returns the brush's Color value.
        Return CType(value, SolidColorBrush).Color
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        If value Is Nothing Then
            Return Nothing
        End If

        ' Only a boxed Color is accepted. A color name string such as "Red" throws.
        If (TypeOf value Is Color) = False Then
            Throw New ArgumentException("SolidBrushToColorConverter.ConvertBack: value must be of the type Color",
               "value")
        End If

        ' A new brush is created on every call, so brush instances are never shared between
        ' conversions.
        Return New SolidColorBrush(CType(value, Color))
    End Function
End Class
End Namespace
