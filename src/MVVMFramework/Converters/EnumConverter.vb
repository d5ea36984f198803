' Shows an enum value as readable text by passing its name through the SeparateCamelCase
' extension. As a markup extension it hands out one cached instance, so XAML can use it inline
' without declaring a resource.
Imports System.Globalization
Imports System.Windows.Data
Imports System.ComponentModel
Imports System.Windows.Markup
Imports GARTERO.Extensions.TextExtensions

Namespace MVVMFramework.Converters
Public Class EnumConverter
    Inherits MarkupExtension
    Implements IValueConverter

    ''' <summary>
    ''' Holds the single instance returned to every markup use. It is created on the first
    ''' ProvideValue call.
    ''' </summary>
    Private Shared Converter As EnumConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Null passes straight through, so the target gets no text.
        If value Is Nothing Then Return value

        'get enum value
        Dim enumName = value.ToString()

        'separate camelcase
        enumName = enumName.SeparateCamelCase()

        'return converted value
        Return enumName
    End Function


    ''' <summary>
    ''' Display only. Writing back throws.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Returns the converter itself, not a converted value. This lets the markup expression stand
    ''' wherever a converter is expected.
    ''' </summary>
    Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
        If Converter Is Nothing Then
            Converter = New EnumConverter
        End If
        Return Converter
    End Function
End Class
End Namespace
