' Attribute that stores an Integer threshold and a comparison kind for a property. Through
' ToValidationRule it produces an IntegerComparisonApexValidationRule carrying those settings with
' the shared name, group, message and rule type.
Namespace Validation
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=True, Inherited:=False)>
    Public Class ApexValidationRuleIntegerComparisonAttribute : Inherits ApexValidationRuleAttribute
        ''' <summary>
        ''' Private, and read only when the rule is built.
        ''' </summary>
        Private _valueToCompare As Integer

        Private _comparisonType As ComparisonApexValidationRuleTypes

        ''' <summary>
        ''' The base constructor rejects PassThrough unless level is Parent.
        ''' </summary>
        Public Sub New(name As String, group As String, message As String, valueToCompare As Integer, comparisonType As ComparisonApexValidationRuleTypes, level As ApexValidationRuleAttributeTypeEnum, validationType As ApexValidationRuleTypeEnum)
            MyBase.New(name, group, message, level, validationType)
            Me._valueToCompare = valueToCompare
            Me._comparisonType = comparisonType
        End Sub

        ''' <summary>
        ''' Short form: Singleton level, Error type.
        ''' </summary>
        Public Sub New(name As String, group As String, message As String, valueToCompare As Integer, comparisonType As ComparisonApexValidationRuleTypes)
            MyBase.New(name, group, message, ApexValidationRuleAttributeTypeEnum.Singleton, ApexValidationRuleTypeEnum.Error)
            Me._valueToCompare = valueToCompare
            Me._comparisonType = comparisonType
        End Sub

        ''' <summary>
        ''' t is not used; propertyName ties the rule to its property. RuleType becomes
        ''' ValidationType, which decides whether a failure counts as an error or a warning.
        ''' </summary>
        Public Overrides Function ToValidationRule(t As Type, propertyName As String) As ApexValidationRuleBase
            Return New IntegerComparisonApexValidationRule() With {.Group = Me.Group,
                                                                   .Message = Me.Message,
                                                                   .Name = Me.Name,
                                                                   .PropertyName = propertyName,
                                                                   .ValueToCompare = Me._valueToCompare,
                                                                   .ComparisonType = Me._comparisonType,
                                                                    .ValidationType = Me.RuleType}
        End Function
    End Class
End Namespace
