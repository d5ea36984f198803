Imports GARTERO.Validation

Public Class ApexValidationTests

    ''' <summary>
    ''' Fixture whose defaults put each rule in MakeRule on a boundary. Total and Price sit exactly
    ''' at the limit 5. Customer and Line are Nothing. Lines is an empty list, Numbers holds two
    ''' items, Tags is a set rather than a list, and BadDay holds 9, which DayOfWeek does not
    ''' define.
    ''' </summary>
    Public Class Order
        Public Property Total As Integer = 5
        Public Property Price As Double = 5
        Public Property Customer As String
        Public Property Line As OrderLine
        Public Property Lines As New List(Of OrderLine)
        Public Property Numbers As New List(Of Integer) From {1, 2}
        Public Property Tags As New HashSet(Of String)
        Public Property Day As DayOfWeek = DayOfWeek.Monday
        Public Property BadDay As DayOfWeek = CType(9, DayOfWeek)
        ''' <summary>
        ''' NoDay stays Nothing, and the enum rule is expected to fail on it rather than skip it.
        ''' </summary>
        Public Property NoDay As DayOfWeek?
        ''' <summary>
        ''' Label is a method, yet the delegate test fills {Label} from it, so message token lookup
        ''' must reach methods as well as properties.
        ''' </summary>
        Public Function Label() As String
            Return "Order " & Total
        End Function
    End Class

    Public Class OrderLine
        Public Property Quantity As Integer
    End Class

    ''' <summary>
    ''' Builds one rule per kind key, all with Error severity and, for the comparisons, the limit 5.
    ''' Any unknown key, such as "dge", falls to the Case Else double rule. The return type is
    ''' Object, so callers invoke Validate late-bound whatever the concrete rule type is.
    ''' </summary>
    Private Shared Function MakeRule(kind As String, propertyName As String) As Object
        Dim e = ApexValidationRuleTypeEnum.Error
        Select Case kind
            Case "notnull" : Return New IsNotNullApexValidationRule(Of Order)("n", "", "", e, propertyName)
            Case "list" : Return New IsNotNullOrNonEmptyListApexValidationRule(Of Order)("n", "", "", e, propertyName)
            Case "enum" : Return New EnumNotValidApexValidationRule("n", "", "", e, propertyName, False)
            Case "gt" : Return New IntegerGreaterThanApexValidationRule(Of Order)("n", "", "", e, propertyName, 5)
            Case "ge" : Return New IntegerGreaterThanOrEqualApexValidationRule(Of Order)("n", "", "", e, propertyName, 5)
            Case "lt" : Return New IntegerLessThanApexValidationRule(Of Order)("n", "", "", e, propertyName, 5)
            Case "le" : Return New IntegerLessThanOrEqualApexValidationRule(Of Order)("n", "", "", e, propertyName, 5)
            Case Else : Return New DoubleGreaterThanOrEqualApexValidationRule(Of Order)("n", "", "", e, propertyName, 5)
        End Select
    End Function

    <Fact>
    Public Sub DelegateRule_FailsAsAnErrorWithItsMessageTokensFilled()
        ' The template mixes a property token, {Total}, and a method token, {Label}, both read
        ' from the Order being validated.
        Dim rule = New ApexValidationRule(Of Order)("Total", "Order", "Total {Total} of {Label} is too low",
                                                     ApexValidationRuleTypeEnum.Error, Function(o, r) o.Total > 10)
        ' The default Total is 5, so the predicate 5 > 10 is False; with Error severity that gives
        ' result Error, one counted error and the filled message "Total 5 of Order 5 is too low".
        Dim result = rule.Validate(New Order)
        Assert.Equal(ApexValidationRuleResultEnum.Error, result.Result)
        Assert.Equal(1, result.ErrorCount)
        Assert.Equal("Total 5 of Order 5 is too low", result.Message)
    End Sub

    ''' <summary>
    ''' With Total and Price both 5, gt and lt fail while ge, le and dge pass, because only they
    ''' allow equality. Lines passes notnull because it is an empty list, not Nothing, yet fails the
    ''' list rule. Customer under the list rule fails instead of throwing.
    ''' </summary>
    <Theory>
    <InlineData("notnull", "Customer", False)>
    <InlineData("notnull", "Lines", True)>
    <InlineData("list", "Lines", False)>
    <InlineData("list", "Numbers", True)>
    <InlineData("list", "Customer", False)>
    <InlineData("enum", "Day", True)>
    <InlineData("enum", "BadDay", False)>
    <InlineData("enum", "NoDay", False)>
    <InlineData("gt", "Total", False)>
    <InlineData("ge", "Total", True)>
    <InlineData("lt", "Total", False)>
    <InlineData("le", "Total", True)>
    <InlineData("dge", "Price", True)>
    Public Sub PropertyRules_PassOrFailOnTheNamedProperty(kind As String, propertyName As String, expected As Boolean)
        ' MakeRule returns Object, so this call binds late and its result is converted to
        ' ApexValidationResult on assignment.
        Dim result As ApexValidationResult = MakeRule(kind, propertyName).Validate(New Order)
        Assert.Equal(If(expected, ApexValidationRuleResultEnum.Successful, ApexValidationRuleResultEnum.Error), result.Result)
    End Sub

    ''' <summary>
    ''' Each pair gives a rule a property of the wrong type: a HashSet to the list rule, an Integer
    ''' to the enum rule, and a Double to the integer comparisons. Each must throw rather than
    ''' return a failed result.
    ''' </summary>
    <Theory>
    <InlineData("list", "Tags")>
    <InlineData("enum", "Total")>
    <InlineData("gt", "Price")>
    <InlineData("lt", "Price")>
    Public Sub PropertyRules_ThrowOnAPropertyOfTheWrongKind(kind As String, propertyName As String)
        Assert.Throws(Of InvalidOperationException)(Sub() MakeRule(kind, propertyName).Validate(New Order))
    End Sub

    <Theory>
    <InlineData(ComparisonApexValidationRuleTypes.Equal, True)>
    <InlineData(ComparisonApexValidationRuleTypes.NotEqual, False)>
    <InlineData(ComparisonApexValidationRuleTypes.LessThan, False)>
    <InlineData(ComparisonApexValidationRuleTypes.LessThanOrEqual, True)>
    <InlineData(ComparisonApexValidationRuleTypes.GreaterThan, False)>
    <InlineData(ComparisonApexValidationRuleTypes.GreaterThanOrEqual, True)>
    Public Sub IntegerComparison_AppliesItsComparisonToTheProperty(type As ComparisonApexValidationRuleTypes, expected As Boolean)
        ' This rule is configured through properties rather than a constructor. With Total and the
        ' compare value both 5, only Equal, LessThanOrEqual and GreaterThanOrEqual succeed.
        Dim rule = New IntegerComparisonApexValidationRule With {.PropertyName = "Total", .ValueToCompare = 5, .ComparisonType = type, .Group = "", .Message = ""}
        Assert.Equal(expected, rule.Validate(New Order).Result = ApexValidationRuleResultEnum.Successful)
    End Sub

    <Fact>
    Public Sub InverseRule_FlipsTheWrappedRulesOutcome()
        ' Wraps a not-null check on Customer. While Customer is Nothing the inner rule fails, so
        ' the inverse succeeds. Once Customer is set the inner rule passes, and the inverse
        ' reports one error.
        Dim inverse = New InverseApexValidationRule(Of Order)(MakeRule("notnull", "Customer"))
        Assert.Equal(ApexValidationRuleResultEnum.Successful, inverse.Validate(New Order).Result)
        Assert.Equal(1, inverse.Validate(New Order With {.Customer = "x"}).ErrorCount)
    End Sub

    <Fact>
    Public Sub ChildRules_RunPerListItemAndRollUpIntoTheParent()
        ' The parent predicate always passes. PropertyName points the child rules at the Lines
        ' collection, so each child runs once per item.
        Dim parent = New ApexValidationRule(Of Order)("p", "", "", ApexValidationRuleTypeEnum.Error, Function(o, r) True) With {.PropertyName = "Lines"}
        parent.ChildRules.Add(New ApexValidationRule(Of OrderLine)("c", "", "Qty {Quantity}", ApexValidationRuleTypeEnum.Warning, Function(l, r) l.Quantity > 0))
        ' Quantities 1 and 0 give child messages "Qty 1" and "Qty 0". The second fails as a
        ' Warning, so one warning rolls up. Three rules are counted, the parent plus two child
        ' runs, and the parent stays Successful despite the warning.
        Dim result = parent.Validate(New Order With {.Lines = New List(Of OrderLine) From {New OrderLine With {.Quantity = 1}, New OrderLine}})
        Assert.Equal({"Qty 1", "Qty 0"}, result.ChildResults.Select(Function(c) c.Message))
        Assert.Equal(1, result.WarningCount)
        Assert.Equal(3, result.TotalValidationRules)
        Assert.Equal(ApexValidationRuleResultEnum.Successful, result.Result)
        ' A Nothing collection must yield no child results rather than throw.
        Assert.Empty(parent.Validate(New Order With {.Lines = Nothing}).ChildResults)
    End Sub

    <Fact>
    Public Sub ChildRules_RunOverValueTypeListItems()
        Dim parent = New ApexValidationRule(Of Order)("p", "", "", ApexValidationRuleTypeEnum.Error, Function(o, r) True) With {.PropertyName = "Numbers"}
        ' Items of a value-type list reach the child rule as Integer. Of 1 and 2 only 1 fails n >
        ' 1, so there are two child results and one rolled-up error.
        parent.ChildRules.Add(New ApexValidationRule(Of Integer)("c", "", "", ApexValidationRuleTypeEnum.Error, Function(n, r) n > 1))
        Dim result = parent.Validate(New Order)
        Assert.Equal(2, result.ChildResults.Count)
        Assert.Equal(1, result.ErrorCount)
    End Sub

    <Theory>
    <InlineData(True, ApexValidationRuleResultEnum.Successful, 1)>
    <InlineData(False, ApexValidationRuleResultEnum.PassThroughFailed, 0)>
    Public Sub PassThroughRule_RunsChildrenOnlyWhenItPassesAndCountsNothingItself(hasLine As Boolean, expectedResult As ApexValidationRuleResultEnum, expectedErrors As Integer)
        ' With PassThrough severity the not-null check acts as a gate on Line. When Line is set,
        ' the child runs on it and fails on Quantity 0, giving the single error. When Line is
        ' Nothing, the result is PassThroughFailed, no child runs and the gate adds no error
        ' itself.
        Dim parent = New IsNotNullApexValidationRule(Of Order)("p", "", "", ApexValidationRuleTypeEnum.PassThrough, "Line")
        parent.ChildRules.Add(New ApexValidationRule(Of OrderLine)("c", "", "", ApexValidationRuleTypeEnum.Error, Function(l, r) l.Quantity > 0))
        Dim result = parent.Validate(New Order With {.Line = If(hasLine, New OrderLine, Nothing)})
        Assert.Equal(expectedResult, result.Result)
        Assert.Equal(expectedErrors, result.ErrorCount)
        Assert.Equal(If(hasLine, 1, 0), result.ChildResults.Count)
    End Sub

    <Theory>
    <InlineData("{Missing}")>
    <InlineData("open {Total")>
    <InlineData("} then {Total}")>
    Public Sub MessageTokens_ThatCannotBeResolvedThrow(message As String)
        ' The templates name an unknown member, leave a brace unclosed, or close a brace before
        ' opening one. Building the rule succeeds; the throw is expected during Validate, when
        ' tokens are resolved.
        Dim rule = New ApexValidationRule(Of Order)("n", "", message, ApexValidationRuleTypeEnum.Error, Function(o, r) True)
        Assert.Throws(Of InvalidOperationException)(Sub() rule.Validate(New Order))
    End Sub

    <Fact>
    Public Sub Validate_RejectsANothingContextAndAMissingFunction()
        Dim rule = New ApexValidationRule(Of Order)("n", "", "", ApexValidationRuleTypeEnum.Error, Function(o, r) True)
        ' A Nothing target is rejected up front with ArgumentNullException. A cleared
        ' ValidationFunction surfaces only when the delegate is invoked, as a
        ' NullReferenceException.
        Assert.Throws(Of ArgumentNullException)(Sub() rule.Validate(Nothing))
        rule.ValidationFunction = Nothing
        Assert.Throws(Of NullReferenceException)(Sub() rule.Validate(New Order))
    End Sub

End Class
