Imports GARTERO.Validation

Public Class ValidationServiceTests

    ''' <summary>
    ''' Every default passes every rule, so a new Job validates as True and each test changes only
    ''' the properties it wants to fail.
    ''' </summary>
    Public Class Job
        <ApexValidationRuleStringIsNotNullOrWhiteSpace("Name", "Job.Header", "Name is required")>
        Public Property Name As String = "Kitchen"

        ''' <summary>
        ''' Passes while Start is less than or equal to Finish, so the default 1 against 2 succeeds.
        ''' </summary>
        <ApexValidationRulePropertyComparison("Start", "Job.Dates", "Start after finish", "Finish", ComparisonApexValidationRuleTypes.LessThanOrEqual)>
        Public Property Start As Integer = 1
        Public Property Finish As Integer = 2

        ''' <summary>
        ''' Marked as a Warning, so failing it adds to the warnings and not to the error count.
        ''' </summary>
        <ApexValidationRuleIntegerComparison("Rooms", "Job.Size", "Few rooms", 2, ComparisonApexValidationRuleTypes.GreaterThanOrEqual,
                                             ApexValidationRuleAttributeTypeEnum.Singleton, ApexValidationRuleTypeEnum.Warning)>
        Public Property Rooms As Integer = 3

        ''' <summary>
        ''' The Walls.Length rule on each Wall is reached through this property, as the parent/child
        ''' test shows, while the pass-through rule adds nothing to group errors.
        ''' </summary>
        <ApexValidationRuleIsNotNullPassThrough>
        <ApexValidationRuleIsNotNullOrNonEmptyList("Walls", "Walls", "No walls")>
        Public Property Walls As New List(Of Wall) From {New Wall}
    End Class

    Public Class Wall
        <ApexValidationRuleDoubleComparison("Length", "Walls.Length", "Wall too short", 0, ComparisonApexValidationRuleTypes.GreaterThan)>
        Public Property Length As Double = 3
    End Class

    ''' <summary>
    ''' Two Parent-level attributes on one property; constructing a service for this type is
    ''' expected to throw InvalidOperationException.
    ''' </summary>
    Public Class TwoParents
        <ApexValidationRuleIsNotNull("a", "g", "m", ApexValidationRuleAttributeTypeEnum.Parent, ApexValidationRuleTypeEnum.Error)>
        <ApexValidationRuleIsNotNull("b", "g", "m", ApexValidationRuleAttributeTypeEnum.Parent, ApexValidationRuleTypeEnum.Error)>
        Public Property Child As Wall
    End Class

    ''' <summary>A host's service: attribute rules, each run over the context, then flattened.</summary>
    Public Class ModelService(Of TModel)
        Inherits BaseValidationService(Of TModel)

        ''' <summary>
        ''' Because constructing ModelService(Of TwoParents) throws, rule discovery for TModel
        ''' happens during construction.
        ''' </summary>
        Public Overrides Sub DefineDataModelValidationRules()
            For Each rule In SearchForValidationProperties(GetType(TModel))
                ValidationRules.Add(rule)
            Next
        End Sub

        Public Overrides Sub DefineCustomValidationRules()
        End Sub

        ''' <summary>
        ''' Results are cleared first so that repeated calls on one service do not add to each
        ''' other. Rule is typed Object, so Validate is bound at run time whatever the rule's
        ''' generic type.
        ''' </summary>
        Public Overrides Function Validate(dataContext As TModel) As Boolean
            ClearResults()
            For Each rule As Object In ValidationRules
                ValidationResults.Add(rule.Validate(dataContext))
            Next
            ' The counts are read only after flattening, so ValidationErrorCount reflects the
            ' flattened results.
            FlattenResults()
            Return ValidationErrorCount = 0
        End Function
    End Class

    <Fact>
    Public Sub Service_RunsTheAttributeRulesAndSortsErrorsFromWarnings()
        Dim service = New ModelService(Of Job)
        Assert.True(service.Validate(New Job))
        ' A blank Name, Start 3 after Finish 2, and 1 room below 2 give two errors and one
        ' warning. The errors are expected in the order shown.
        Assert.False(service.Validate(New Job With {.Name = " ", .Start = 3, .Rooms = 1}))
        Assert.Equal({"Start after finish", "Name is required"}, service.ValidationErrors.Select(Function(r) r.Message))
        Assert.Equal({"Few rooms"}, service.ValidationWarnings.Select(Function(r) r.Message))
    End Sub

    <Fact>
    Public Sub GroupQueries_MatchLikePatternsRankErrorsOverWarningsAndSkipPassThrough()
        Dim service = New ModelService(Of Job)
        ' Errors come from the empty Name and the Nothing Walls, and Rooms 1 gives a warning.
        ' Job.* includes an error, so it ranks Error. Job.Size holds only the warning. Job.Dates
        ' passes with 1 <= 2. An empty pattern matches no group and gives Unknown.
        service.Validate(New Job With {.Name = "", .Rooms = 1, .Walls = Nothing})
        Assert.Equal(ApexValidationRuleResultEnum.Error, service.GetValidationResultForValidationGroup("Job.*"))
        Assert.Equal(ApexValidationRuleResultEnum.Warning, service.GetValidationResultForValidationGroup("Job.Size"))
        Assert.Equal(ApexValidationRuleResultEnum.Successful, service.GetValidationResultForValidationGroup("Job.Dates"))
        Assert.Equal(ApexValidationRuleResultEnum.Unknown, service.GetValidationResultForValidationGroup(""))
        ' "*" counts 2 errors, so the pass-through rule is not counted. Of the errors, only the
        ' Walls one falls under "W*".
        Assert.Equal(2, service.GetErrorCountForValidationGroup("*"))
        Assert.Equal("No walls", service.GetErrorsForValidationGroup("W*").Single().Message)
        Assert.Equal(1, service.GetWarningCountForValidationGroup("Job.*"))
        Assert.Equal("Few rooms", service.GetWarningsForValidationGroup("*").Single().Message)
    End Sub

    <Fact>
    Public Sub ParentChildRules_AreAttachedOnlyToTheParentAttributesRule()
        Dim service = New ModelService(Of Job)
        ' Length 0 fails "greater than 0". A single error, in Walls.Length, shows the Wall rule
        ' ran once, under Walls, and not also on its own.
        service.Validate(New Job With {.Walls = New List(Of Wall) From {New Wall With {.Length = 0}}})
        Assert.Equal(1, service.ValidationErrorCount)
        Assert.Equal(1, service.GetErrorCountForValidationGroup("Walls.Length"))
    End Sub

    <Fact>
    Public Sub AddRemoveAndClearRules_ChangeWhatValidateRuns()
        Dim service = New ModelService(Of Job)
        ' The rule's function always returns False, so Validate fails while the rule is added and
        ' passes once it is removed.
        Dim extra = New ApexValidationRule(Of Job)("x", "Extra", "Extra failed", ApexValidationRuleTypeEnum.Error, Function(j, r) False)
        service.Add(extra)
        Assert.False(service.Validate(New Job))
        service.Remove(extra)
        Assert.True(service.Validate(New Job))
        service.ClearRules()
        ' After ClearRules, a Nothing Name that would otherwise fail produces no results at all.
        service.Validate(New Job With {.Name = Nothing})
        Assert.Empty(service.ValidationResults)
    End Sub

    <Fact>
    Public Sub EnumAndListAttributes_CarryTheirRuleTypeOntoTheRule()
        Dim level = ApexValidationRuleAttributeTypeEnum.Singleton
        Dim warning = ApexValidationRuleTypeEnum.Warning
        ' Both attributes are expected to pass their Warning type on to the rule they build.
        Assert.Equal(warning, New ApexValidationRuleEnumNotValidAttribute("n", "g", "m", False, level, warning).ToValidationRule(GetType(Job), "Rooms").ValidationType)
        Assert.Equal(warning, New ApexValidationRuleIsNotNullOrNonEmptyListAttribute("n", "g", "m", level, warning).ToValidationRule(GetType(Job), "Walls").ValidationType)
    End Sub

    <Theory>
    <InlineData(ComparisonApexValidationRuleTypes.Equal, 2, True)>
    <InlineData(ComparisonApexValidationRuleTypes.NotEqual, 2, False)>
    <InlineData(ComparisonApexValidationRuleTypes.LessThan, 2, False)>
    <InlineData(ComparisonApexValidationRuleTypes.LessThanOrEqual, 3, False)>
    <InlineData(ComparisonApexValidationRuleTypes.GreaterThan, 3, True)>
    <InlineData(ComparisonApexValidationRuleTypes.GreaterThanOrEqual, 1, False)>
    Public Sub PropertyComparisonAttribute_ComparesThePropertyWithTheNamedOne(type As ComparisonApexValidationRuleTypes, start As Integer, expected As Boolean)
        ' Start is compared with Finish = 2: Equal with 2 and GreaterThan with 3 succeed, while
        ' NotEqual with 2, LessThan with 2, LessThanOrEqual with 3 and GreaterThanOrEqual with 1
        ' fail.
        Dim rule As Object = New ApexValidationRulePropertyComparisonAttribute("n", "g", "m", "Finish", type).ToValidationRule(GetType(Job), "Start")
        Dim result As ApexValidationResult = rule.Validate(New Job With {.Start = start, .Finish = 2})
        Assert.Equal(expected, result.Result = ApexValidationRuleResultEnum.Successful)
    End Sub

    <Fact>
    Public Sub MisplacedPassThroughOrSecondParentAttribute_Throws()
        ' Giving the PassThrough type to a Singleton IsNotNull attribute throws as soon as the
        ' attribute is constructed.
        Assert.Throws(Of InvalidOperationException)(Function() New ApexValidationRuleIsNotNullAttribute("n", "g", "m",
            ApexValidationRuleAttributeTypeEnum.Singleton, ApexValidationRuleTypeEnum.PassThrough))
        Assert.Throws(Of InvalidOperationException)(Function() New ModelService(Of TwoParents))
    End Sub

End Class
