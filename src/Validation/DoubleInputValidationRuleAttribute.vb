Namespace Validation
''' <summary>
''' Turns a rule kind and one or two double bounds, given as attribute arguments, into a concrete
''' validation rule object and a readable description of it. ToValidationRule switches on the rule
''' type held by the base attribute. The four one-sided kinds map to a greater-than or less-than
''' rule, with a flag for whether the bound itself is accepted. The four range kinds map to a single
''' range rule class, with a range type naming which ends are included. ToString mirrors the same
''' eight kinds as text, and both methods read the bounds the constructors stored.
''' </summary>
Public Class DoubleInputValidationRuleAttribute
    Inherits InputValidationRuleAttribute

    ''' <summary>
    ''' For range kinds this is the lower bound; for one-sided kinds it is the only bound read.
    ''' </summary>
    Public Property MinimumValue As Double
    ''' <summary>
    ''' Only the range kinds read this; after the one-argument constructor it equals MinimumValue.
    ''' </summary>
    Public Property MaximumValue As Double

    ''' <summary>
    ''' A single bound is stored in both fields, and the one-sided rules below read MinimumValue.
    ''' </summary>
    Public Sub New(type As InputValidationRuleTypeEnum, value As Double)
        Me.InputValidationRuleType = type
        Me.MinimumValue = value
        Me.MaximumValue = value
    End Sub

    ''' <summary>
    ''' Bounds are kept in the order passed; for example New(RangeInclusive, 0, 10) later yields a
    ''' range rule over 0 and 10 with the Inclusive range type.
    ''' </summary>
    Public Sub New(type As InputValidationRuleTypeEnum, minimumValue As Double, maximumValue As Double)
        Me.InputValidationRuleType = type
        Me.MinimumValue = minimumValue
        Me.MaximumValue = maximumValue
    End Sub

    ''' <summary>
    ''' Copies IsWarning and ErrorMessage onto every rule built, so warning attributes yield warning
    ''' rules.
    ''' </summary>
    Public Overrides Function ToValidationRule() As IInputValidationRule
        ' Every branch constructs a new instance, so each call returns a separate rule object
        ' rather than a shared one.
        Select Case InputValidationRuleType
            Case InputValidationRuleTypeEnum.GreaterAndEqualTo
                ' The boolean argument marks the bound as accepted: True for the or-equal kinds,
                ' False for the strict ones; GreaterAndEqualTo with 5 gives a greater-than rule on
                ' 5 with True.
                Return New DoubleGreaterThanValidationRule(MinimumValue, True) With {.IsWarning = Me.IsWarning, .ErrorMessage = Me.ErrorMessage}
            Case InputValidationRuleTypeEnum.GreaterThan
                Return New DoubleGreaterThanValidationRule(MinimumValue, False) With {.IsWarning = Me.IsWarning, .ErrorMessage = Me.ErrorMessage}
            Case InputValidationRuleTypeEnum.LessAndEqualTo
                ' Less-than rules also take their bound from MinimumValue, not MaximumValue.
                Return New DoubleLessThanValidationRule(MinimumValue, True) With {.IsWarning = Me.IsWarning, .ErrorMessage = Me.ErrorMessage}
            Case InputValidationRuleTypeEnum.LessThan
                Return New DoubleLessThanValidationRule(MinimumValue, False) With {.IsWarning = Me.IsWarning, .ErrorMessage = Me.ErrorMessage}
            Case InputValidationRuleTypeEnum.RangeExclusive
                ' The four range branches differ only in the InputValidationRangeTypeEnum passed,
                ' which decides whether MinimumValue and MaximumValue themselves pass.
                Return New DoubleRangeValidationRule(MinimumValue, MaximumValue, InputValidationRangeTypeEnum.Exclusive) With {.IsWarning = Me.IsWarning, .ErrorMessage = Me.ErrorMessage}
            Case InputValidationRuleTypeEnum.RangeExclusiveMinimumInclusiveMaximum
                Return New DoubleRangeValidationRule(MinimumValue, MaximumValue, InputValidationRangeTypeEnum.ExclusiveMinimumInclusiveMaximum) With {.IsWarning = Me.IsWarning, .ErrorMessage = Me.ErrorMessage}
            Case InputValidationRuleTypeEnum.RangeInclusive
                Return New DoubleRangeValidationRule(MinimumValue, MaximumValue, InputValidationRangeTypeEnum.Inclusive) With {.IsWarning = Me.IsWarning, .ErrorMessage = Me.ErrorMessage}
            Case InputValidationRuleTypeEnum.RangeInclusiveMinimumExclusiveMaximum
                Return New DoubleRangeValidationRule(MinimumValue, MaximumValue, InputValidationRangeTypeEnum.InclusiveMinimumExclusiveMaximum) With {.IsWarning = Me.IsWarning, .ErrorMessage = Me.ErrorMessage}

            ' An unmapped rule type only fails here, when the rule is built, not when the
            ' attribute is declared.
            Case Else
                Throw New InvalidOperationException("InputValidationRuleTypeEnum not recognized")
        End Select
    End Function

    Public Overrides Function ToString() As String
        Select Case InputValidationRuleType
            Case InputValidationRuleTypeEnum.GreaterAndEqualTo
                ' Interpolation formats the number with the current culture, and the suffix
                ' follows a space, so text without a warning ends in a trailing space;
                ' GreaterAndEqualTo 5 as a warning renders "Double: Greater and equal to 5
                ' [WARNING]".
                Return $"Double: Greater and equal to {MinimumValue} {If(IsWarning, "[WARNING]", "")}"
            Case InputValidationRuleTypeEnum.GreaterThan
                Return $"Double: Greater than {MinimumValue} {If(IsWarning, "[WARNING]", "")}"
            Case InputValidationRuleTypeEnum.LessAndEqualTo
                ' Shows MinimumValue, matching the bound the less-than rule is built from.
                Return $"Double: Less and equal to {MinimumValue} {If(IsWarning, "[WARNING]", "")}"
            Case InputValidationRuleTypeEnum.LessThan
                Return $"Double: Less than {MinimumValue} {If(IsWarning, "[WARNING]", "")}"
            Case InputValidationRuleTypeEnum.RangeExclusive
                Return $"Double: Exclusive range {MinimumValue} - {MaximumValue} {If(IsWarning, "[WARNING]", "")}"
            Case InputValidationRuleTypeEnum.RangeExclusiveMinimumInclusiveMaximum
                Return $"Double: Range excluding minimum {MinimumValue} - {MaximumValue} {If(IsWarning, "[WARNING]", "")}"
            Case InputValidationRuleTypeEnum.RangeInclusive
                Return $"Double: Inclusive range {MinimumValue} - {MaximumValue} {If(IsWarning, "[WARNING]", "")}"
            Case InputValidationRuleTypeEnum.RangeInclusiveMinimumExclusiveMaximum
                Return $"Double: Range excluding maximum {MinimumValue} - {MaximumValue} {If(IsWarning, "[WARNING]", "")}"

            ' Unmapped rule types fall back to the base text instead of throwing, unlike
            ' ToValidationRule.
            Case Else
                Return MyBase.ToString()
        End Select
    End Function
End Class
End Namespace
