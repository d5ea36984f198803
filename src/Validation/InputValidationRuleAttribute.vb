Imports GARTERO.Validation

Namespace Validation
  ''' <summary>
  ''' Declarative form of a rule. ToValidationRule must carry IsWarning and ErrorMessage over to the
  ''' rule it builds.
  ''' </summary>
  Public MustInherit Class InputValidationRuleAttribute
    Inherits Attribute

    Protected Sub New()
    End Sub

    Public Property ErrorMessage As String

    Public Property IsWarning As Boolean = False
    ''' <summary>
    ''' A collection of this class can then be used with specific input fields
    ''' </summary>
    Public Property InputValidationRuleType As InputValidationRuleTypeEnum

    ''' <summary>
    ''' Converts this into a IInputValidationRule object
    ''' </summary>
    Public MustOverride Function ToValidationRule() As IInputValidationRule
  End Class
End Namespace
