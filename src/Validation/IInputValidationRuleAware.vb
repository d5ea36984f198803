' Declares an object that records input validation outcomes per Guid key, can clear one or all of
' them, reports whether any error exists and can suppress all rules.
Namespace Validation
Public Interface IInputValidationRuleAware
    Sub ClearInputValidationResults()
    Sub ClearInputValidationResult(key As Guid)
    Sub NotifyInputValidationResult(key As Guid, result As Boolean)

    ReadOnly Property HasInputValidationError As Boolean

    Property SuppressAllInputValidationRules As Boolean

End Interface
End Namespace
