Namespace Validation
' Indicates whether this object has validation groups/rules and provides the validation group name if relevant
Public Interface IValidationAware
    ''' <summary>
    ''' Pairs a group name with the result recorded for that group.
    ''' </summary>
    Property ValidationGroup As String
    Property ValidationResult As ApexValidationRuleResultEnum
End Interface
End Namespace
