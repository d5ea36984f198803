' Converts values between decimal and double for bindings. Both directions first try to parse the
' value's text and fall back to a direct numeric cast when the text does not parse.
Imports System.Globalization

Namespace MVVMFramework.Converters
Public Class DecimalToDoubleConverter
    Inherits BaseMarkupConverter

    Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        If value Is Nothing Then Return Nothing

        'String? -> try parse to double
        Dim doubleParseResult As Double
        ' ToString and TryParse both use the current culture, not the culture argument, so a
        ' Decimal 1.5 written as text parses back to 1.5.
        If Double.TryParse(value.ToString(), doubleParseResult) Then
            Return doubleParseResult
        End If

        ' Reached only when the text does not parse. A Boolean True gives -1 here, and a type with
        ' no numeric conversion throws.
        Return CDbl(value)
    End Function

    Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        If value Is Nothing Then Return Nothing

        'String? -> try parse to decimal
        Dim decimalParseResult As Decimal
        If Decimal.TryParse(value.ToString(), decimalParseResult) Then
            Return decimalParseResult
        End If

        ' Same fallback as in Convert, but toward Decimal.
        Return CDec(value)
    End Function

End Class
End Namespace
