' Holds the validation rules for data of type T and turns the results a subclass produces into
' grouped lists and counts. The constructor creates the collections and then asks the subclass to
' define its rules. The subclass's Validate is expected to fill ValidationResults. FlattenResults
' then builds the error and warning lists and the counts that NotifySubcribers publishes. The
' group queries read only the flattened list, so they reflect the last FlattenResults call.
' SearchForValidationProperties builds rule trees from attributes on a type's properties by
' reflection.
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports GARTERO.Extensions.LinqExtensions

Namespace Validation
Public MustInherit Class BaseValidationService(Of T)
    Implements IApexValidationService(Of T)


    ''' <summary>
    ''' The collections are created before the two Define calls so that overrides can add rules at
    ''' once. These overrides run from the base constructor, before the derived class's own field
    ''' initializers and constructor body.
    ''' </summary>
    Public Sub New()
        ValidationRules = New ObservableCollection(Of ApexValidationRuleBase) From {}
        FlattenedResults = New ObservableCollection(Of ApexValidationResult) From {}
        ValidationResults = New ObservableCollection(Of ApexValidationResult) From {}
        ValidationErrors = New ObservableCollection(Of ApexValidationResult) From {}
        ValidationWarnings = New ObservableCollection(Of ApexValidationResult) From {}

        'Define the validation rules
        DefineDataModelValidationRules()
        DefineCustomValidationRules()
    End Sub

#Region "Validation Results"
    Public MustOverride Function Validate(dataContext As T) As Boolean Implements IApexValidationService(Of T).Validate
    Public MustOverride Sub DefineDataModelValidationRules() Implements IApexValidationService(Of T).DefineDataModelValidationRules
    Public MustOverride Sub DefineCustomValidationRules() Implements IApexValidationService(Of T).DefineCustomValidationRules

    Public Property ValidationRules As ObservableCollection(Of ApexValidationRuleBase)

    ''' <summary>
    ''' Only FlattenResults replaces this list, and every group query reads from it.
    ''' </summary>
    Private Property FlattenedResults As ObservableCollection(Of ApexValidationResult)

    Public Property ValidationResults As ObservableCollection(Of ApexValidationResult)
    Public Property ValidationErrors As ObservableCollection(Of ApexValidationResult)
    Public Property ValidationWarnings As ObservableCollection(Of ApexValidationResult)

    ''' <summary>
    ''' These are plain integers set by FlattenResults; later edits to the collections do not update
    ''' them.
    ''' </summary>
    Public Property ValidationErrorCount As Integer
    Public Property ValidationWarningCount As Integer
    Public Property ValidationSuccessfulCount As Integer
    ''' <summary>
    ''' Each call swaps in new collection instances rather than editing the old ones, so code still
    ''' holding the previous ValidationErrors or ValidationWarnings keeps the old contents.
    ''' </summary>
    Public Sub FlattenResults()
        'Flatten the validation results
        FlattenedResults = New ObservableCollection(Of ApexValidationResult)(ValidationResults.Flatten(Function(x As ApexValidationResult) x.ChildResults).ToList())
        ' Errors and warnings come from the flattened list, so a result nested under a parent
        ' counts on its own, and each list is sorted by Group.
        ValidationErrors = New ObservableCollection(Of ApexValidationResult)(FlattenedResults.Where(Function(result) result.Result = ApexValidationRuleResultEnum.Error).OrderBy(Function(result) result.Group))
        ValidationErrorCount = ValidationErrors.Count

        ValidationWarnings = New ObservableCollection(Of ApexValidationResult)(FlattenedResults.Where(Function(result) result.Result = ApexValidationRuleResultEnum.Warning).OrderBy(Function(result) result.Group))
        ValidationWarningCount = ValidationWarnings.Count

        ' Only the number of successful results is kept; no list of them is exposed.
        ValidationSuccessfulCount = New ObservableCollection(Of ApexValidationResult)(FlattenedResults.Where(Function(result) result.Result = ApexValidationRuleResultEnum.Successful).OrderBy(Function(result) result.Group)).Count

    End Sub

    ''' <summary>
    ''' This reads the counts, so FlattenResults must run first; otherwise HasErrors and HasWarnings
    ''' reflect the previous run, or zero.
    ''' </summary>
    Public Overridable Sub NotifySubcribers(dataContext As T)
        'Notify the Subcribers
        Dim validationCompleteEvent = New ValidationCompleteEvent(Of T) With {
            .DataContext = dataContext,
            .HasErrors = (ValidationErrorCount > 0),
            .HasWarnings = (ValidationWarningCount > 0),
            .ValidationService = Me}

        CoreApplicationServices.MessageBus.Publish(validationCompleteEvent)
    End Sub


    Public Function GetValidationResultForValidationGroup(validationGroup As String) As ApexValidationRuleResultEnum Implements IApexValidationService(Of T).GetValidationResultForValidationGroup
        ' Results whose rule is PassThrough are left out, and the group is matched with the Like
        ' operator, so a pattern such as "Pump*" matches groups "Pump1" and "PumpA".
        Dim groupResults = FlattenedResults.Where(Function(vr) (Not vr.ValidationRule.ValidationType = ApexValidationRuleTypeEnum.PassThrough) And vr.Group Like validationGroup)

        ' If no non-pass-through result matches, the answer is Unknown rather than Successful.
        If groupResults.Count = 0 Then Return ApexValidationRuleResultEnum.Unknown

        Dim numErrors = groupResults.Where(Function(vr) vr.Result = ApexValidationRuleResultEnum.Error).Count
        Dim numWarnings = groupResults.Where(Function(vr) vr.Result = ApexValidationRuleResultEnum.Warning).Count

        ' Error outranks Warning: 1 error with 3 warnings gives Error, and 0 errors with 2
        ' warnings gives Warning; only when neither occurs is it Successful.
        If numErrors > 0 Then Return ApexValidationRuleResultEnum.Error
        If numWarnings > 0 Then Return ApexValidationRuleResultEnum.Warning
        Return ApexValidationRuleResultEnum.Successful
    End Function

    Public Function GetErrorCountForValidationGroup(validationGroup As String) As Integer Implements IApexValidationService(Of T).GetErrorCountForValidationGroup
        Return GetCountForValidationGroup(validationGroup, ApexValidationRuleResultEnum.Error)
    End Function

    Public Function GetErrorsForValidationGroup(validationGroup As String) As ObservableCollection(Of ApexValidationResult) Implements IApexValidationService(Of T).GetErrorsForValidationGroup
        Return GetResultsForValidationGroup(validationGroup, ApexValidationRuleResultEnum.Error)
    End Function

    Public Function GetWarningCountForValidationGroup(validationGroup As String) As Integer Implements IApexValidationService(Of T).GetWarningCountForValidationGroup
        Return GetCountForValidationGroup(validationGroup, ApexValidationRuleResultEnum.Warning)
    End Function

    Public Function GetWarningsForValidationGroup(validationGroup As String) As ObservableCollection(Of ApexValidationResult) Implements IApexValidationService(Of T).GetWarningsForValidationGroup
        Return GetResultsForValidationGroup(validationGroup, ApexValidationRuleResultEnum.Warning)
    End Function

    ''' <summary>
    ''' This uses the same pass-through and Like filter as the group result, then keeps the results
    ''' equal to the requested outcome. They are copied into a new collection, so adding to or
    ''' removing from it leaves FlattenedResults unchanged.
    ''' </summary>
    Private Function GetResultsForValidationGroup(validationGroup As String, validationRuleResult As ApexValidationRuleResultEnum) As ObservableCollection(Of ApexValidationResult)
        Dim results = FlattenedResults.Where(Function(vr) (Not vr.ValidationRule.ValidationType = ApexValidationRuleTypeEnum.PassThrough) And vr.Group Like validationGroup).Where(Function(vr) vr.Result = validationRuleResult).ToList

        Dim observableResults = New ObservableCollection(Of ApexValidationResult)()
        observableResults.AddRange(results)
        Return observableResults
    End Function

    ''' <summary>
    ''' This uses the same filter as GetResultsForValidationGroup but returns only the number of
    ''' matches.
    ''' </summary>
    Private Function GetCountForValidationGroup(validationGroup As String, validationRuleResult As ApexValidationRuleResultEnum) As Integer
        Dim results = FlattenedResults.Where(Function(vr) (Not vr.ValidationRule.ValidationType = ApexValidationRuleTypeEnum.PassThrough) And vr.Group Like validationGroup).Where(Function(vr) vr.Result = validationRuleResult).ToList
        Return results.Count()
    End Function

    ''' <summary>
    ''' The three collections are replaced with new empty ones, but the counts and FlattenedResults
    ''' keep their values until FlattenResults runs again.
    ''' </summary>
    Public Overridable Sub ClearResults() Implements IApexValidationService(Of T).ClearResults
        ValidationResults = New ObservableCollection(Of ApexValidationResult)
        ValidationErrors = New ObservableCollection(Of ApexValidationResult)
        ValidationWarnings = New ObservableCollection(Of ApexValidationResult)
    End Sub
#End Region

#Region "Validation Rule Methods"
    ''' <summary>
    ''' The existing collection is cleared in place, so views bound to ValidationRules see the
    ''' change, unlike ClearResults, which swaps in new objects.
    ''' </summary>
    Public Overridable Sub ClearRules() Implements IApexValidationService(Of T).ClearRules
        ValidationRules.Clear()
    End Sub

    Public Overridable Sub Add(validationRule As ApexValidationRule(Of T)) Implements IApexValidationService(Of T).Add
        ValidationRules.Add(validationRule)
    End Sub

    ''' <summary>
    ''' Remove uses the collection's equality check; a rule that is not present is ignored.
    ''' </summary>
    Public Overridable Sub Remove(validationRule As ApexValidationRule(Of T)) Implements IApexValidationService(Of T).Remove
        ValidationRules.Remove(validationRule)
    End Sub

    ''' <summary>
    ''' Walks the public properties of the given type and turns each ApexValidationRuleAttribute
    ''' into a rule, giving Parent rules children found by recursing into the property's type. For
    ''' example, a property of type List(Of Pump) marked Parent gets the rules declared on Pump's
    ''' properties as its children.
    ''' </summary>
    Protected Function SearchForValidationProperties(type As Type) As List(Of ApexValidationRuleBase) Implements IApexValidationService(Of T).SearchForValidationProperties
        'Define the result set
        Dim foundRules As New List(Of ApexValidationRuleBase)

        'Get a list of the properties for this type
        Dim properties = type.GetProperties()
        For Each prop As PropertyInfo In properties
            ' A property may carry several rule attributes, and each one becomes its own rule.
            Dim validationRuleAttributes = prop.GetCustomAttributes(
                GetType(ApexValidationRuleAttribute), False).Cast(Of ApexValidationRuleAttribute).ToList()

            'Flag for whether or not the parent was found already
            Dim parentFound As Boolean = False

            'Loop through all the validation rule attributes for this property
            For Each validationRuleAttribute In validationRuleAttributes
                Dim name As String = prop.Name
                Dim declaringType As Type = prop.DeclaringType

                ' A property may have only one Parent attribute; a second one throws, naming the
                ' property, before its rule is built.
                If validationRuleAttribute.AttributeType = ApexValidationRuleAttributeTypeEnum.Parent Then
                    If parentFound Then
                        Throw New InvalidOperationException($"BaseValidationService(Of T).SearchForValidationProperties: There can only be one parent validation attribute, Property: '{prop.Name}'")
                    Else
                        'This the first parent validation attribute
                        parentFound = True
                    End If
                End If

                'Create the validation rule from the validation rule attribute
                Dim validationRule As ApexValidationRuleBase = validationRuleAttribute.ToValidationRule(declaringType, name)

                'Check if this is a parent validation rule
                If validationRuleAttribute.AttributeType = ApexValidationRuleAttributeTypeEnum.Parent Then

                    'Check if the property type is generic, meaning it implements one or more generics
                    If prop.PropertyType.IsGenericType Then
                        'Get the generic types and recurse into the generic type
                        For Each subCollectionType In prop.PropertyType.GetGenericArguments()
                            ' A generic property type is searched through its type arguments, not
                            ' the generic type itself. For example, Dictionary(Of String, Pump)
                            ' searches both String and Pump and puts all rules found under the
                            ' same parent.
                            validationRule.ChildRules.AddRange(SearchForValidationProperties(subCollectionType))
                        Next
                    Else
                        'Recurse into the property type
                        validationRule.ChildRules.AddRange(SearchForValidationProperties(prop.PropertyType))
                    End If

                End If

                ' Each attribute yields one rule, and parents carry their children, so the
                ' returned list is the top level of a tree rather than a flat list.
                foundRules.Add(validationRule)
            Next
        Next


        Return foundRules
    End Function


#End Region


End Class
End Namespace
