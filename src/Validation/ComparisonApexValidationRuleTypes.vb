' Names the six comparison operators that a comparison validation rule can use.
Namespace Validation
Public Enum ComparisonApexValidationRuleTypes

    Equal
    GreaterThan
    GreaterThanOrEqual
    LessThan
    LessThanOrEqual
    NotEqual

End Enum
End Namespace
