' Integer lower-bound input rule. The input is compared with the converted limit using >, or with
' >= when AllowEquals is set.
Namespace Validation
  Public Class IntegerGreaterThanValidationRule
    Inherits BaseGreaterThanValidationRule(Of Integer)

    Public Sub New()
    End Sub

    Public Sub New(value As Integer)
      MyBase.New(value)
    End Sub

    Public Sub New(value As Integer, allowEqualTo As Boolean)
      MyBase.New(value, allowEqualTo)
    End Sub

    Protected Overrides Function GetConvertedValue() As Integer
      If Not ValueConversionFactor.HasValue Then
        Return Value
      Else
        If ValueConversionFactor = 1 Then
          Return Value
        Else
          ' CInt rounds the quotient back to an Integer, sending halves to the even neighbour:
          ' limit 7 with factor 2 gives 3.5 and then 4, while limit 5 gives 2.5 and then 2.
          Return CInt(Value / ValueConversionFactor.Value)
        End If
      End If
    End Function

    Protected Overrides Function CheckValue(value As Integer) As Boolean
      If AllowEquals Then
        Return value >= GetConvertedValue()
      Else
        Return value > GetConvertedValue()
      End If
    End Function
  End Class
End Namespace
