' Base for property attributes that describe a validation rule and turn into one through
' ToValidationRule. Subclasses hold rule-specific settings and build the matching rule type.
Namespace Validation
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=True, Inherited:=False)>
    Public MustInherit Class ApexValidationRuleAttribute : Inherits Attribute
        Public Sub New(name As String, group As String, message As String, level As ApexValidationRuleAttributeTypeEnum, validationType As ApexValidationRuleTypeEnum)
            ' Pass-through is allowed only at Parent level, e.g. PassThrough with Singleton throws
            ' when the attribute is constructed.
            If validationType = ApexValidationRuleTypeEnum.PassThrough And level <> ApexValidationRuleAttributeTypeEnum.Parent Then
                Throw New InvalidOperationException("ApexValidationRuleAttribute.New: Validation attribute cannot set as pass through and not be the parent attribute")
            End If
            Me.Name = name
            Me.Group = group
            Me.Message = message
            Me.AttributeType = level
            Me.RuleType = validationType
        End Sub

        Public Sub New(name As String, group As String, message As String)
            ' Defaults to a Singleton rule of Error type.
            Me.New(name, group, message, ApexValidationRuleAttributeTypeEnum.Singleton, ApexValidationRuleTypeEnum.Error)
        End Sub

        Public Property Name As String

        Public Property Group As String

        Public Property Message As String

        Public Property AttributeType As ApexValidationRuleAttributeTypeEnum

        Public Property RuleType As ApexValidationRuleTypeEnum

        ''' <summary>
        ''' Receives the property name the rule will carry; some subclasses close a generic rule
        ''' type over t.
        ''' </summary>
        Public MustOverride Function ToValidationRule(t As Type, propertyName As String) As ApexValidationRuleBase

    End Class
End Namespace
