' Declares a validation rule that runs DoValidation against a data context object and exposes its
' Result, an error message and its rule type, with a way to clear the result.
Namespace Validation
Public Interface IApexValidationRuleBase

  Function HasValidationResult() As Boolean

  Sub ClearValidationResult()

  ReadOnly Property ErrorMessage As String

  ReadOnly Property ValidationRuleType As ApexValidationRuleTypeEnum

  ReadOnly Property Result As ApexValidationRuleResultEnum

  Function DoValidation(dataContext As Object) As Boolean

End Interface
End Namespace
