' Checks that a Double exceeds a threshold, or equals it when AllowEquals is set. The threshold is
' first divided by ValueConversionFactor: with Value 100 and a factor of 1000, the input must
' exceed 0.1. A missing factor, or a factor of 1, leaves the threshold unchanged.
Namespace Validation
Public Class DoubleGreaterThanValidationRule
    Inherits BaseGreaterThanValidationRule(Of Double)


    Public Sub New()
    End Sub

    Public Sub New(ByVal value As Double)
        MyBase.New(value)
    End Sub

    Public Sub New(ByVal value As Double, allowEqualTo As Boolean)
        MyBase.New(value, allowEqualTo)
    End Sub

#Region "Overrides Functions"
    Protected Overrides Function GetConvertedValue() As Double
        If ValueConversionFactor Is Nothing Then
            Return Value
        Else
            If ValueConversionFactor = 1 Then
                Return Value
            Else
                Return Value / ValueConversionFactor
            End If
        End If
    End Function

    Protected Overrides Function CheckValue(ByVal value As Double) As Boolean
        If AllowEquals Then
            Return value >= GetConvertedValue()
        Else
            Return value > GetConvertedValue()
        End If
    End Function
#End Region

End Class
End Namespace
