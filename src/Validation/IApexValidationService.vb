Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports GARTERO.CAD.Services.Flags.Validation

Namespace Validation
''' <summary>
''' Rules and results are cleared separately, and results can be queried per validation group.
''' </summary>
Public Interface IApexValidationService(Of T)


    ''' <summary>
    ''' Clear all existing validation results
    ''' </summary>
    ''' <remarks></remarks>
    Sub ClearResults()

    ''' <summary>
    ''' Clear all validation rules
    ''' </summary>
    ''' <remarks></remarks>
    Sub ClearRules()

    ''' <summary>
    ''' Add add a specific rule
    ''' </summary>
    Sub Add(validationRule As ApexValidationRule(Of T))

    ''' <summary>
    ''' Remove a specific rule
    ''' </summary>
    Sub Remove(validationRule As ApexValidationRule(Of T))

    ''' <summary>
    ''' Search for and add to the collection all validation rules
    ''' </summary>
    ''' <param name="dataContext"></param>
    Function Validate(dataContext As T) As Boolean

    ''' <summary>
    ''' Returns the rules found on the given type's properties as ApexValidationRuleBase.
    ''' </summary>
    Function SearchForValidationProperties(type As Type) As List(Of ApexValidationRuleBase)

    ' helper functions
    ''' <summary>
    ''' Return the value corresponsing to the worst validation result for all the rules in this validation groups
    ''' </summary>
    ''' <remarks></remarks>
    Function GetValidationResultForValidationGroup(validationGroup As String) As ApexValidationRuleResultEnum

    ''' <summary>
    ''' Return number of errors for a validation group
    ''' </summary>
    ''' <remarks></remarks>
    Function GetErrorCountForValidationGroup(validationGroup As String) As Integer

    ''' <summary>
    ''' Return number of warnings for a validation group
    ''' </summary>
    ''' <remarks></remarks>
    Function GetWarningCountForValidationGroup(validationGroup As String) As Integer

    ''' <summary>
    ''' Return a collection of error results for a specific validation group
    ''' </summary>
    ''' <remarks></remarks>
    Function GetErrorsForValidationGroup(validationGroup As String) As ObservableCollection(Of ApexValidationResult)

    ''' <summary>
    ''' Return a collection of warning results for a specific validation group
    ''' </summary>
    ''' <remarks></remarks>
    Function GetWarningsForValidationGroup(validationGroup As String) As ObservableCollection(Of ApexValidationResult)

    ''' <summary>
    ''' Separate from DefineCustomValidationRules, so data-model rules and custom rules can be set
    ''' up independently.
    ''' </summary>
    Sub DefineDataModelValidationRules()

    Sub DefineCustomValidationRules()

End Interface
End Namespace
