' Closes GreaterThanOrEqualApexValidationRule over Integer, so the named property must hold an
' Integer and passes when it is at or above the limit.
Namespace Validation
  Public Class IntegerGreaterThanOrEqualApexValidationRule(Of T1)
    Inherits GreaterThanOrEqualApexValidationRule(Of T1, Integer)

    Public Sub New(name As String, group As String, message As String, validationType As ApexValidationRuleTypeEnum, propertyName As String, greaterThanOrEqualValue As Integer)
      MyBase.New(name, group, message, validationType, propertyName, greaterThanOrEqualValue)
    End Sub

  End Class
End Namespace
