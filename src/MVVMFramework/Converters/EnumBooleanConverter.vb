Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls

Namespace MVVMFramework.Converters
''' <summary>
''' Parameter holds an enum member name. The result is True when the bound value is that member.
''' </summary>
Public Class EnumBooleanConverter
    Inherits BaseMarkupConverter

    Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        Dim parameterString As String = TryCast(parameter, String)

        If (parameterString Is Nothing) Then
            Return DependencyProperty.UnsetValue
        End If

        ' A null value, or a combined flags value that is not a declared member, gives
        ' UnsetValue.
        If value Is Nothing OrElse ([Enum].IsDefined(value.GetType(), value) = False) Then
            Return DependencyProperty.UnsetValue
        End If

        ' Enum.Parse is case-sensitive and throws for a name that is not a member.
        Return ([Enum].Parse(value.GetType(), parameterString).Equals(value))
    End Function

    Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        Dim parameterString As String = TryCast(parameter, String)

        If (parameterString Is Nothing) Then
            Return DependencyProperty.UnsetValue
        End If

        ' Only a checked button sets the source to the parameter's member. An unchecked one leaves
        ' the source as it is. targetType must be the enum type.
        If Not True.Equals(value) Then Return System.Windows.Data.Binding.DoNothing
        Return [Enum].Parse(targetType, parameterString)
    End Function
End Class
End Namespace
