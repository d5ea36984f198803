' Turns a dotted type name into a readable short label. It keeps only the last segment, then
' separates the camel case with the SeparateCamelCase extension.
Imports System.Globalization
Imports GARTERO.Extensions.TextExtensions

Namespace MVVMFramework.Converters
Public Class FullClassNameToShortClassNameConverter
    Inherits BaseMarkupConverter

    Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        If (value Is Nothing) Then Return Nothing

        Dim result As String

        If (TypeOf value Is String) Then
            ' "My.App.OrderItem" becomes "OrderItem". A string with no dot stays whole.
            result = CStr(value).Split("."c).Last()
        Else
            ' Non-string values are not split on dots. Their whole ToString text is used.
            result = value.ToString()
        End If

        result = result.SeparateCamelCase()

        Return result

    End Function

    Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        ' Display only. There is no way back.
        Throw New NotImplementedException
    End Function
End Class
End Namespace
