Namespace Validation
''' <summary>
''' Error is bracketed because it is a Visual Basic keyword. Values count from 0.
''' </summary>
Public Enum ApexValidationRuleTypeEnum

    'Enabled by default:

    [Error]
    Warning

    'Must be enabled
    PassThrough


End Enum
End Namespace
