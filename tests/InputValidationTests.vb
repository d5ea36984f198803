Imports GARTERO.Validation

Public Class InputValidationTests

    ''' <summary>
    ''' Plain settable properties, so a test can switch IsRangeSet and the bounds of a rule's range
    ''' source directly.
    ''' </summary>
    Public Class RangeSource(Of T)
        Implements IInputValidationRangeSource(Of T)
        Public Property AppliesToWarnings As Boolean Implements IInputValidationRangeSource(Of T).AppliesToWarnings
        Public Property IsRangeSet As Boolean Implements IInputValidationRangeSource(Of T).IsRangeSet
        Public Property MinimumValue As T Implements IInputValidationRangeSource(Of T).MinimumValue
        Public Property MaximumValue As T Implements IInputValidationRangeSource(Of T).MaximumValue
    End Class

    <Fact>
    Public Sub WarningAttribute_BuildsRuleThatAcceptsAboveLimitAndAsksBelowIt()
        ' GreaterThan is strict, so 5 fails. As a warning, the message is phrased as a question
        ' with the limit in it.
        Dim rule = New DoubleInputWarningValidationRuleAttribute(InputValidationRuleTypeEnum.GreaterThan, 5).ToValidationRule()
        Assert.True(rule.Validate("6").IsValid)
        Dim result = rule.Validate("5")
        Assert.False(result.IsValid)
        Assert.Equal("Should the value be greater than 5?", result.ErrorMessage)
    End Sub

    <Theory>
    <InlineData(InputValidationRuleTypeEnum.GreaterAndEqualTo, 5, "5", True)>
    <InlineData(InputValidationRuleTypeEnum.GreaterThan, 5, "5", False)>
    <InlineData(InputValidationRuleTypeEnum.LessAndEqualTo, 5, "5", True)>
    <InlineData(InputValidationRuleTypeEnum.LessThan, 5, "5", False)>
    <InlineData(InputValidationRuleTypeEnum.LessThan, 5, "four", False)>
    <InlineData(InputValidationRuleTypeEnum.RangeInclusive, 1, "5", True)>
    <InlineData(InputValidationRuleTypeEnum.RangeExclusive, 1, "1", False)>
    <InlineData(InputValidationRuleTypeEnum.RangeInclusiveMinimumExclusiveMaximum, 1, "5", False)>
    <InlineData(InputValidationRuleTypeEnum.RangeExclusiveMinimumInclusiveMaximum, 1, "5", True)>
    Public Sub IntegerAttribute_BuildsTheRuleForItsTypeWithItsBounds(type As InputValidationRuleTypeEnum, minimum As Integer, input As String, expected As Boolean)
        ' The maximum is fixed at 5 while the row gives the minimum. With 1 to 5, "5" passes only
        ' when the top is inclusive and "1" fails when the bottom is exclusive. A non-numeric
        ' entry such as "four" always fails.
        Dim rule = New IntegerInputValidationRuleAttribute(type, minimum, 5).ToValidationRule()
        Assert.Equal(expected, rule.Validate(input).IsValid)
    End Sub

    <Theory>
    <InlineData(InputValidationRuleTypeEnum.GreaterThan, "5", False)>
    <InlineData(InputValidationRuleTypeEnum.LessAndEqualTo, "5", True)>
    <InlineData(InputValidationRuleTypeEnum.RangeInclusive, "4", False)>
    <InlineData(InputValidationRuleTypeEnum.RangeExclusive, "6", True)>
    <InlineData(InputValidationRuleTypeEnum.RangeInclusiveMinimumExclusiveMaximum, "10", False)>
    <InlineData(InputValidationRuleTypeEnum.RangeExclusiveMinimumInclusiveMaximum, "10", True)>
    Public Sub DoubleAttributeRules_DivideTheirLimitsByTheConversionFactor(type As InputValidationRuleTypeEnum, input As String, expected As Boolean)
        Dim rule = New DoubleInputValidationRuleAttribute(type, 50, 100).ToValidationRule()
        ' Both limits are divided by 10, giving 5 and 10, and single-limit types use the first
        ' value. So GreaterThan rejects "5", RangeInclusive rejects "4", and an exclusive maximum
        ' rejects "10".
        rule.ValueConversionFactor = 10
        Assert.Equal(expected, rule.Validate(input).IsValid)
    End Sub

    <Fact>
    Public Sub Attributes_WithAnUnmappedRuleTypeThrowWhenBuilt()
        ' ParityTest and Unknow have no mapping in these attributes, so building the rule throws
        ' rather than returning a rule.
        Assert.Throws(Of InvalidOperationException)(Function() New IntegerInputValidationRuleAttribute(InputValidationRuleTypeEnum.ParityTest, 1).ToValidationRule())
        Assert.Throws(Of InvalidOperationException)(Function() New DoubleInputValidationRuleAttribute(InputValidationRuleTypeEnum.Unknow, 1).ToValidationRule())
    End Sub

    <Theory>
    <InlineData(6.0, False, True)>
    <InlineData(5.0, False, False)>
    <InlineData(5.0, True, True)>
    Public Sub NullableDoubleGreaterThan_AcceptsValuesAboveItsLimit(input As Double, allowEquals As Boolean, expected As Boolean)
        ' allowEquals is what lets a value equal to the limit (5) pass.
        Assert.Equal(expected, New NullableDoubleGreaterThanValidationRule(5, allowEquals).Validate(input).IsValid)
    End Sub

    <Theory>
    <InlineData(False, "Value must be less than 10.")>
    <InlineData(True, "Should the value be less than 10?")>
    Public Sub LessThan_MessageShowsTheConvertedLimitNotTheEntry(isWarning As Boolean, expected As String)
        ' The message shows the limit 100 / 10 = 10, not the entry 20. IsWarning switches the
        ' wording from a statement to a question.
        Dim rule = New IntegerLessThanValidationRule(100) With {.ValueConversionFactor = 10, .IsWarning = isWarning}
        Assert.Equal(expected, rule.Validate("20").ErrorMessage)
    End Sub

    <Fact>
    Public Sub RangeWarning_WithOpenTopShowsTheConvertedMinimum()
        ' The open top (Double.MaxValue) makes the message mention only the minimum, 20 / 10 = 2.
        Dim rule = New DoubleRangeValidationRule(20, Double.MaxValue, InputValidationRangeTypeEnum.InclusiveMinimumExclusiveMaximum) With {
            .ValueConversionFactor = 10, .IsWarning = True}
        Assert.Equal("Should the value be equal to or greater than 2.", rule.Validate("1").ErrorMessage)
    End Sub

    <Theory>
    <InlineData(False, True, "15", True)>
    <InlineData(False, False, "15", False)>
    <InlineData(True, True, "15", True)>
    <InlineData(True, False, "15", False)>
    Public Sub RangeRules_TakeTheirBoundsFromASourceOnlyWhenItsRangeIsSet(isDouble As Boolean, isRangeSet As Boolean, input As String, expected As Boolean)
        Dim rule As IInputValidationRule
        If isDouble Then
            ' The source's 11 to 20 replaces the rule's own 1 to 10 only when IsRangeSet is True,
            ' so "15" passes with the source set and fails without it. Both the Double and Integer
            ' rules behave alike.
            rule = New DoubleRangeValidationRule(1, 10, InputValidationRangeTypeEnum.Inclusive) With {
                .RangeDataSource = New RangeSource(Of Double) With {.IsRangeSet = isRangeSet, .MinimumValue = 11, .MaximumValue = 20}}
        Else
            rule = New IntegerRangeValidationRule(1, 10, InputValidationRangeTypeEnum.Inclusive) With {
                .RangeDataSource = New RangeSource(Of Integer) With {.IsRangeSet = isRangeSet, .MinimumValue = 11, .MaximumValue = 20}}
        End If
        Assert.Equal(expected, rule.Validate(input).IsValid)
    End Sub

    <Theory>
    <InlineData(4, True)>
    <InlineData(3, False)>
    <InlineData(-4, False)>
    <InlineData(0, False)>
    Public Sub ParityAttribute_RequiresEvenPositiveNumbersAboveOne(input As Integer, expected As Boolean)
        ' With both flags False, -4 and 0 fail like the odd 3, and each failure gives the same
        ' parity message.
        Dim rule = New IntegerParityInputValidationRuleAttribute(IntegerParityInputValidationRule.ParityEnum.Even, False, False).ToValidationRule()
        Dim result = rule.Validate(input)
        Assert.Equal(expected, result.IsValid)
        If Not expected Then Assert.Equal("Value must be an Even number.", result.ErrorMessage)
    End Sub

    <Theory>
    <InlineData("min", " ab ", False)>
    <InlineData("min", "abc", True)>
    <InlineData("max", "  abc  ", True)>
    <InlineData("max", "abcd", False)>
    <InlineData("max", " ", True)>
    <InlineData("file", "a/b", False)>
    <InlineData("file", "a.txt", True)>
    <InlineData("file", Nothing, True)>
    Public Sub TextRules_CheckTrimmedLengthAndFileNameCharacters(kind As String, input As String, expected As Boolean)
        Dim rule As IInputValidationRule
        Select Case kind
            ' The length rules count the trimmed text: " ab " is 2 and fails the minimum of 3,
            ' while "  abc  " is 3 and passes the maximum. The file rule rejects "/" and lets
            ' Nothing through.
            Case "min" : rule = New MinimumLengthValidationRule(3)
            Case "max" : rule = New MaximumLengthValidationRule(3)
            Case Else : rule = New NotInvalidFileCharacterValidationRule()
        End Select
        Assert.Equal(expected, rule.Validate(input).IsValid)
    End Sub

    <Fact>
    Public Sub NotNullOrWhiteSpace_FailsBlankTextWithTheCustomOrItsOwnMessage()
        Assert.True(New NotNullOrWhiteSpaceValidationRule().Validate("a").IsValid)
        ' Nothing gets the default message, while whitespace gets the custom message passed to the
        ' constructor.
        Assert.Equal("Text cannot be empty.", New NotNullOrWhiteSpaceValidationRule().Validate(Nothing).ErrorMessage)
        Assert.Equal("Name required", New NotNullOrWhiteSpaceValidationRule("Name required").Validate(" ").ErrorMessage)
    End Sub

    <Fact>
    Public Sub DelegateRule_ReturnsTheFunctionsResultAndPassesWithoutOne()
        ' The function's result is returned unchanged; a rule built without a function passes any
        ' value.
        Dim rule = New DelegateValidationRule(Function(v) New InputValidationResult(CStr(v) = "ok", "not ok"))
        Assert.Equal("not ok", rule.Validate("no").ErrorMessage)
        Assert.True(rule.Validate("ok").IsValid)
        Assert.True(New DelegateValidationRule().Validate("no").IsValid)
    End Sub

End Class
