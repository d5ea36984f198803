' Shows a FontFamily as its name text and builds a FontFamily back from text. Values that are
' already of the needed type pass through untouched.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

Namespace MVVMFramework.Converters
Public Class FontFamilyToStringConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        If ((value IsNot Nothing) AndAlso (TypeOf value Is FontFamily)) Then
            ' Source is the family name string the font was created from.
            Return CType(value, FontFamily).Source
        End If

        ' Null and any other non-FontFamily value are returned as they are.
        Return value
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        If ((value IsNot Nothing) AndAlso (TypeOf value Is FontFamily)) Then
            Return value
        End If

        ' Any non-FontFamily value is turned into text and used as the family name, so "Arial"
        ' yields a new FontFamily.
        Return New FontFamily(CStr(value))
    End Function
End Class
End Namespace
