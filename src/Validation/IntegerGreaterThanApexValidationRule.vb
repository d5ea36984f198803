' Closes GreaterThanApexValidationRule over Integer, so the named property must hold an Integer
' and passes only when it is strictly above the limit.
Namespace Validation
  Public Class IntegerGreaterThanApexValidationRule(Of T1)
    Inherits GreaterThanApexValidationRule(Of T1, Integer)

    Public Sub New(name As String, group As String, message As String, validationType As ApexValidationRuleTypeEnum, propertyName As String, greaterThanValue As Integer)
      MyBase.New(name, group, message, validationType, propertyName, greaterThanValue)
    End Sub

  End Class
End Namespace
