' Produces a display label for a property named in the converter's own settings. It reads the
' property's DescriptionAttribute and falls back to the name split by the SeparateCamelCase
' extension. The bound value is ignored, so the output depends only on ClassType and PropertyName.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection
Imports GARTERO.Extensions.TextExtensions

Namespace MVVMFramework.Converters
Public Class PropertyNameToDescriptionAttributeConverter
    Inherits BaseMarkupConverter

    ''' <summary>
    ''' Type whose property is looked up by reflection. When left unset, no lookup happens.
    ''' </summary>
    Public Property ClassType As Type

    Public Property PropertyName As String

    Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        If (ClassType Is Nothing) Then
            ' With no type to inspect, the name itself is made readable.
            Return PropertyName.SeparateCamelCase()
        End If

        ' GetProperty finds only a public property whose name matches exactly. A wrong name gives
        ' Nothing and falls through to the name fallback.
        Dim targetProperty As PropertyInfo = ClassType.GetProperty(PropertyName)
        If (targetProperty IsNot Nothing) Then
            ' Returns Nothing when the property carries no DescriptionAttribute.
            Dim descriptionAttribute As DescriptionAttribute = CType(Attribute.GetCustomAttribute(targetProperty, GetType(DescriptionAttribute)), DescriptionAttribute)
            If (descriptionAttribute IsNot Nothing) Then
                Return descriptionAttribute.Description
            End If
        End If

        ' Reached when the property is missing or has no description, so a property TotalCount
        ' shows its name split by SeparateCamelCase.
        Return PropertyName.SeparateCamelCase()
    End Function

    Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
