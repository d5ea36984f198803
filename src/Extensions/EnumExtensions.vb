' Enum helpers. GetEnumDisplayName reads a DataAnnotations Display name. Two ToEnum overloads
' parse text case-insensitively: one throws on bad input, the other returns a default.
Imports System.ComponentModel.DataAnnotations
Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Extensions
    Public Module EnumExtensions

        <Extension()>
        Public Function GetEnumDisplayName(ByVal enumType As [Enum]) As String
            ' Falls back to ToString when no member matches, for example a combined flags value,
            ' or when the member lacks a Display Name.
            Return If(enumType.GetType().GetMember(enumType.ToString()).FirstOrDefault()?.GetCustomAttribute(Of DisplayAttribute)()?.Name, enumType.ToString())
        End Function

        <Extension()>
        Function ToEnum(Of T As {Structure, IConvertible})(ByVal value As String) As T
            Dim result As T = Nothing

            ' Null or empty text gives T's zero value. Other text that Parse rejects throws.
            If Not String.IsNullOrEmpty(value) Then
                result = CType([Enum].Parse(GetType(T), value, True), T)
            End If

            Return result
        End Function

        <Extension()>
        Function ToEnum(Of T As {Structure, IConvertible})(ByVal value As String, defaultValue As T) As T
            If String.IsNullOrEmpty(value) Then
                Return defaultValue
            End If

            Dim result As T = Nothing

            ' Also returns defaultValue when TryParse fails. Numeric text such as "99" still
            ' parses even if no member has that value.
            Return If([Enum].TryParse(value, True, result), result, defaultValue)
        End Function

    End Module
End Namespace
