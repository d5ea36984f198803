Imports System.Globalization
Imports GARTERO.Extensions.TextExtensions

Namespace MVVMFramework.Converters
Public Class SeparateCamelCaseConverter
    Inherits BaseMarkupConverter

    Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        ' Nothing maps straight to Nothing, so ToString is never called on a missing value.
        If (value Is Nothing) Then Return Nothing

        ' Any object is shown through its ToString text, split by SeparateCamelCase.
        Return value.ToString.SeparateCamelCase()

    End Function

    ''' <summary>
    ''' Only one-way use works: any binding that writes a value back to the source throws
    ''' NotImplementedException here.
    ''' </summary>
    Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        Throw New NotImplementedException
    End Function
End Class
End Namespace
