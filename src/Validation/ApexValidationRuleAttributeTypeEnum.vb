Namespace Validation
''' <summary>
''' Singleton is 0 and therefore the default.
''' </summary>
Public Enum ApexValidationRuleAttributeTypeEnum

    'Useful for any field one-off.
    Singleton

    'Useful for collections, or a parent object.
    Parent

End Enum
End Namespace
