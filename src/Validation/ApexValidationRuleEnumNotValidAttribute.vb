' Attribute that marks a property for an EnumNotValidApexValidationRule. It passes along whether
' Nothing is an acceptable value, together with the shared name, group, message and rule type.
Namespace Validation
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=True, Inherited:=False)>
    Public Class ApexValidationRuleEnumNotValidAttribute : Inherits ApexValidationRuleAttribute

        ''' <summary>
        ''' Copied unchanged onto the rule's AllowNulls; its effect is decided by the rule.
        ''' </summary>
        Public Property AllowNulls As Boolean

        ''' <summary>
        ''' The base constructor rejects PassThrough unless level is Parent.
        ''' </summary>
        Public Sub New(name As String, group As String, message As String, allowNulls As Boolean, level As ApexValidationRuleAttributeTypeEnum, validationType As ApexValidationRuleTypeEnum)
            MyBase.New(name, group, message, level, validationType)
            Me.AllowNulls = allowNulls
        End Sub

        ''' <summary>
        ''' Short form: Singleton level, Error type.
        ''' </summary>
        Public Sub New(name As String, group As String, message As String, allowNulls As Boolean)
            MyBase.New(name, group, message, ApexValidationRuleAttributeTypeEnum.Singleton, ApexValidationRuleTypeEnum.Error)
            Me.AllowNulls = allowNulls
        End Sub

        ''' <summary>
        ''' t is not used; the rule is created directly, with propertyName as its target.
        ''' </summary>
        Public Overrides Function ToValidationRule(t As Type, propertyName As String) As ApexValidationRuleBase
            Return New EnumNotValidApexValidationRule() With {.Group = Me.Group,
                                                              .Message = Me.Message,
                                                              .Name = Me.Name,
                                                              .PropertyName = propertyName,
                                                              .AllowNulls = Me.AllowNulls,
                                                              .ValidationType = Me.RuleType}
        End Function
    End Class
End Namespace
