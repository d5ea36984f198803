' Names whether each end of a range is inclusive or exclusive; Inclusive is the default value 0.
Namespace Validation
Public Enum InputValidationRangeTypeEnum


  Inclusive
  Exclusive
  InclusiveMinimumExclusiveMaximum
  ExclusiveMinimumInclusiveMaximum

End Enum
End Namespace
