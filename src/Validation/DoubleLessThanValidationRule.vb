' Double upper-bound input rule. The stored limit is divided by ValueConversionFactor unless that
' factor is unset or 1, and the input is then compared with <, or with <= when AllowEquals is set.
' Example: limit 100 with factor 10 becomes 10, so an input of 10 passes only with AllowEquals.
Namespace Validation
  Public Class DoubleLessThanValidationRule
    Inherits BaseLessThanValidationRule(Of Double)

    Public Sub New()
    End Sub

    Public Sub New(value As Double)
      MyBase.New(value)
    End Sub

    Public Sub New(value As Double, allowEqualTo As Boolean)
      MyBase.New(value, allowEqualTo)
    End Sub

    Protected Overrides Function GetConvertedValue() As Double
      If Not ValueConversionFactor.HasValue Then
        Return Value
      Else
        If ValueConversionFactor = 1 Then
          Return Value
        Else
          Return Value / ValueConversionFactor.Value
        End If
      End If
    End Function

    Protected Overrides Function CheckValue(value As Double) As Boolean
      If AllowEquals Then
        Return value <= GetConvertedValue()
      Else
        Return value < GetConvertedValue()
      End If
    End Function
  End Class
End Namespace
