' Attribute that names a second property and a comparison kind for the property it decorates. It
' produces a PropertyComparisonApexValidationRule with those settings plus the shared name, group,
' message and rule type.
Namespace Validation
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=True, Inherited:=False)>
    Public Class ApexValidationRulePropertyComparisonAttribute : Inherits ApexValidationRuleAttribute
        ''' <summary>
        ''' Stored as given and copied to PropertyNameToCompare.
        ''' </summary>
        Private _propertyToCompare As String

        Private _comparisonType As ComparisonApexValidationRuleTypes

        ''' <summary>
        ''' The base constructor rejects PassThrough unless level is Parent.
        ''' </summary>
        Public Sub New(name As String, group As String, message As String, propertyToCompare As String, comparisonType As ComparisonApexValidationRuleTypes, level As ApexValidationRuleAttributeTypeEnum, validationType As ApexValidationRuleTypeEnum)
            MyBase.New(name, group, message, level, validationType)
            Me._propertyToCompare = propertyToCompare
            Me._comparisonType = comparisonType
        End Sub

        ''' <summary>
        ''' Short form: Singleton level, Error type.
        ''' </summary>
        Public Sub New(name As String, group As String, message As String, propertyToCompare As String, comparisonType As ComparisonApexValidationRuleTypes)
            MyBase.New(name, group, message, ApexValidationRuleAttributeTypeEnum.Singleton, ApexValidationRuleTypeEnum.Error)
            Me._propertyToCompare = propertyToCompare
            Me._comparisonType = comparisonType
        End Sub

        ''' <summary>
        ''' t is not used; propertyName is the property under validation and PropertyNameToCompare
        ''' is the other one. RuleType becomes ValidationType and so decides whether a failure
        ''' counts as an error or a warning.
        ''' </summary>
        Public Overrides Function ToValidationRule(t As Type, propertyName As String) As ApexValidationRuleBase
            Return New PropertyComparisonApexValidationRule() With {.Group = Me.Group,
                                                                    .Message = Me.Message,
                                                                    .Name = Me.Name,
                                                                    .PropertyName = propertyName,
                                                                    .PropertyNameToCompare = Me._propertyToCompare,
                                                                    .ComparisonType = Me._comparisonType,
                                                                     .ValidationType = Me.RuleType}
        End Function
    End Class
End Namespace
