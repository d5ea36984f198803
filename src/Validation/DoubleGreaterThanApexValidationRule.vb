' Closes GreaterThanApexValidationRule over Double, so the named property must hold a Double and
' passes only when it is strictly above the limit.
Namespace Validation
  Public Class DoubleGreaterThanApexValidationRule(Of T1)
    Inherits GreaterThanApexValidationRule(Of T1, Double)

    Public Sub New(name As String, group As String, message As String, validationType As ApexValidationRuleTypeEnum, propertyName As String, greaterThanValue As Double)
      MyBase.New(name, group, message, validationType, propertyName, greaterThanValue)
    End Sub

  End Class
End Namespace
