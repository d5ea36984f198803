Imports System.Globalization

Namespace MVVMFramework.Converters
Public Class FloatToIntegerConverter
    Inherits BaseMarkupConverter

    Public Overrides Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        ' CInt rounds half to even: 2.5 gives 2 and 3.5 gives 4. Out-of-range values throw
        ' OverflowException.
        Return CInt(CDbl(value))
    End Function

    ''' <summary>
    ''' ConvertBack first narrows the incoming value to Integer with CInt, so fractional input such
    ''' as 2.5 comes back as 2.0, not 2.5, and is then widened to Double for the source.
    ''' </summary>
    Public Overrides Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object
        Return CDbl(CInt(value))
    End Function
End Class
End Namespace
