' Attribute form of an integer input rule. It records a rule kind, one or two limits, a warning
' flag and an error message, and ToValidationRule turns them into a concrete rule object. The
' greater and less kinds read only MinimumValue, while the four range kinds read both limits and
' map to IntegerRangeValidationRule with the matching inclusive or exclusive setting. ToString
' renders the same settings as a short readable label.
Namespace Validation
  Public Class IntegerInputValidationRuleAttribute
    Inherits InputValidationRuleAttribute

    ''' <summary>
    ''' Single-limit form for the greater and less kinds. Storing the value in both limits keeps
    ''' either one usable, and a range kind built this way spans from the value to itself.
    ''' </summary>
    Public Sub New(type As InputValidationRuleTypeEnum, value As Integer)
      InputValidationRuleType = type
      MinimumValue = value
      MaximumValue = value
    End Sub

    ''' <summary>
    ''' Two-limit form for the range kinds. A greater or less kind built this way compares only
    ''' against minimumValue.
    ''' </summary>
    Public Sub New(type As InputValidationRuleTypeEnum, minimumValue As Integer, maximumValue As Integer)
      InputValidationRuleType = type
      Me.MinimumValue = minimumValue
      Me.MaximumValue = maximumValue
    End Sub

    Public Property MinimumValue As Integer

    Public Property MaximumValue As Integer

    ''' <summary>
    ''' Each branch copies IsWarning and ErrorMessage onto the new rule, so the attribute's settings
    ''' carry over. Example: LessThan with value 10 yields a rule that passes 9 and fails 10. An
    ''' unlisted kind throws InvalidOperationException.
    ''' </summary>
    Public Overrides Function ToValidationRule() As IInputValidationRule
      Select Case InputValidationRuleType
        Case InputValidationRuleTypeEnum.GreaterAndEqualTo
          ' GreaterAndEqualTo maps to the greater-than rule with allowEqualTo set to True, while
          ' GreaterThan below passes False.
          Return New IntegerGreaterThanValidationRule(MinimumValue, True) With {
                                                                                .IsWarning = IsWarning,
                                                                                .ErrorMessage = ErrorMessage}

        Case InputValidationRuleTypeEnum.GreaterThan
          Return New IntegerGreaterThanValidationRule(MinimumValue, False) With {
                                                                                 .IsWarning = IsWarning,
                                                                                 .ErrorMessage = ErrorMessage}
        Case InputValidationRuleTypeEnum.LessAndEqualTo
          Return New IntegerLessThanValidationRule(MinimumValue, True) With {
                                                                           .IsWarning = IsWarning,
                                                                           .ErrorMessage = ErrorMessage}
        Case InputValidationRuleTypeEnum.LessThan
          Return New IntegerLessThanValidationRule(MinimumValue, False) With {
                                                                            .IsWarning = IsWarning,
                                                                            .ErrorMessage = ErrorMessage}
        ' Each range kind maps one-to-one to the InputValidationRangeTypeEnum member of the same
        ' name, so RangeExclusive becomes Exclusive.
        Case InputValidationRuleTypeEnum.RangeExclusive
          Return New IntegerRangeValidationRule(MinimumValue, MaximumValue,
                                                        InputValidationRangeTypeEnum.Exclusive) With {
                                                                                                      .IsWarning = IsWarning,
                                                                                                      .ErrorMessage = ErrorMessage}

        Case InputValidationRuleTypeEnum.RangeExclusiveMinimumInclusiveMaximum
          Return New IntegerRangeValidationRule(MinimumValue, MaximumValue,
                                                        InputValidationRangeTypeEnum.ExclusiveMinimumInclusiveMaximum) With {
                                                                                                                             .IsWarning = IsWarning, .ErrorMessage = ErrorMessage}

        Case InputValidationRuleTypeEnum.RangeInclusive
          Return New IntegerRangeValidationRule(MinimumValue, MaximumValue,
                                                        InputValidationRangeTypeEnum.Inclusive) With {.IsWarning = IsWarning, .ErrorMessage = ErrorMessage}

        Case InputValidationRuleTypeEnum.RangeInclusiveMinimumExclusiveMaximum
          Return New IntegerRangeValidationRule(MinimumValue, MaximumValue,
                                                        InputValidationRangeTypeEnum.InclusiveMinimumExclusiveMaximum) With {.IsWarning = IsWarning, .ErrorMessage = ErrorMessage}

        Case Else
          Throw New InvalidOperationException("InputValidationRuleTypeEnum not recognized")
      End Select
    End Function

    ''' <summary>
    ''' When IsWarning is False the last slot is an empty string, which leaves a trailing space:
    ''' GreaterThan with 5 renders as "Integer: Greater than 5 ", and with IsWarning True as
    ''' "Integer: Greater than 5 [WARNING]".
    ''' </summary>
    Public Overrides Function ToString() As String
      Select Case InputValidationRuleType
        Case InputValidationRuleTypeEnum.GreaterAndEqualTo
          Return String.Format("Integer: Greater and equal to {0} {1}", MinimumValue, If(IsWarning, "[WARNING]", ""))

        Case InputValidationRuleTypeEnum.GreaterThan
          Return String.Format("Integer: Greater than {0} {1}", MinimumValue, If(IsWarning, "[WARNING]", ""))

        Case InputValidationRuleTypeEnum.LessAndEqualTo
          Return String.Format("Integer: Less and equal to {0} {1}", MinimumValue, If(IsWarning, "[WARNING]", ""))

        Case InputValidationRuleTypeEnum.LessThan
          Return String.Format("Integer: Less than {0} {1}", MinimumValue, If(IsWarning, "[WARNING]", ""))

        Case InputValidationRuleTypeEnum.RangeExclusive
          Return String.Format("Integer: Exclusive range {0} - {1} {2}", MinimumValue, MaximumValue, If(IsWarning, "[WARNING]", ""))

        Case InputValidationRuleTypeEnum.RangeExclusiveMinimumInclusiveMaximum
          Return String.Format("Integer: Range excluding minimum {0} - {1} {2}", MinimumValue, MaximumValue, If(IsWarning, "[WARNING]", ""))

        Case InputValidationRuleTypeEnum.RangeInclusive
          Return String.Format("Integer: Inclusive range {0} - {1} {2}", MinimumValue, MaximumValue, If(IsWarning, "[WARNING]", ""))

        Case InputValidationRuleTypeEnum.RangeInclusiveMinimumExclusiveMaximum
          Return String.Format("Integer: Range excluding maximum {0} - {1} {2}", MinimumValue, MaximumValue, If(IsWarning, "[WARNING]", ""))

        ' Unlisted kinds fall back to the base attribute text instead of throwing, unlike
        ' ToValidationRule.
        Case Else
          Return MyBase.ToString()

      End Select
    End Function

  End Class
End Namespace
