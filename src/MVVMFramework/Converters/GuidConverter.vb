' Type converter that lets Guid values be set from text and written back as text, for example when
' XAML or a property grid gives the value as a string.
Imports System.ComponentModel
Imports System.Globalization

Namespace MVVMFramework.Converters
Public Class GuidConverter
    Inherits TypeConverter

    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
        ' Only string input is accepted. Callers that check first will not offer other source
        ' types.
        Return sourceType Is GetType(String)
    End Function

    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, ByVal destinationType As Type) As Boolean
        Return destinationType Is GetType(String)
    End Function

    Public Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object) As Object
        ' Malformed text makes the Guid constructor throw a FormatException, and a non-string
        ' value fails the cast.
        Return New Guid(DirectCast(value, String))
    End Function

    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        ' An empty format string gives the default form: 32 hex digits in hyphen-separated groups.
        Return DirectCast(value, Guid).ToString("", culture)
    End Function
End Class
End Namespace
