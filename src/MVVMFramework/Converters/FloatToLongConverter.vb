' Converts between a floating-point source and a whole-number target, rounding on the way in and
' widening back to double on the way out.
Imports System.Globalization

Namespace MVVMFramework.Converters
Public Class FloatToLongConverter
    Inherits BaseMarkupConverter

    Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        ' This cast sits outside the Try, so non-numeric input throws here. Null becomes 0.
        Dim start = CDbl(value)

        Try
            ' CLng rounds half to even: 2.5 gives 2 and 3.5 gives 4. When the rounding throws, the
            ' original value is returned unchanged.
            Return CLng(start)
        Catch ex As Exception
            Return value
        End Try
    End Function

    Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        Return CDbl(CLng(value))
    End Function
End Class
End Namespace
