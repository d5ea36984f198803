' A plain List of IInputValidationRule items with no added behaviour.
Namespace Validation
  Public Class InputValidationRuleCollection
    Inherits List(Of IInputValidationRule)

    Public Sub New()
    End Sub

  End Class
End Namespace
