' Names the kinds of input rule: bound comparisons, the four range variants and a parity test,
' with Unknow as the default value 0.
Namespace Validation
Public Enum InputValidationRuleTypeEnum


  Unknow
  GreaterAndEqualTo
  GreaterThan
  LessAndEqualTo
  LessThan
  RangeInclusive
  RangeExclusive
  RangeInclusiveMinimumExclusiveMaximum
  RangeExclusiveMinimumInclusiveMaximum
  ParityTest


End Enum
End Namespace
