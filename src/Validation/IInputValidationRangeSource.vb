' Supplies typed minimum and maximum values for a range check, with flags for whether a range is
' set and whether it applies to warnings.
Namespace Validation
Public Interface IInputValidationRangeSource(Of T)


  Property AppliesToWarnings As Boolean
  Property IsRangeSet As Boolean
  Property MinimumValue As T
  Property MaximumValue As T


End Interface
End Namespace
