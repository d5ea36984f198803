Namespace MVVMFramework.Converters
''' <summary>
''' NOR and NAND are the negations of OR and AND. AND and OR are bracketed as keywords.
''' </summary>
Public Enum BooleanOperatorEnum
    [AND]
    [OR]
    NOR
    NAND
End Enum
End Namespace
