' Attribute, at most one per property, that builds the same not-null rule as a pass-through parent
' with an empty group and message.
Namespace Validation
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=False)>
    Public Class ApexValidationRuleIsNotNullPassThroughAttribute : Inherits ApexValidationRuleAttribute
        Public Sub New()
            ' Parent level is required here, since the base constructor rejects PassThrough at any
            ' other level.
            MyBase.New("IsNot Null Pass Through", String.Empty, String.Empty, ApexValidationRuleAttributeTypeEnum.Parent, ApexValidationRuleTypeEnum.PassThrough)
        End Sub

        ''' <summary>
        ''' In ApexValidationResult, a failing PassThrough rule yields PassThroughFailed without
        ''' counting an error or a warning.
        ''' </summary>
        Public Overrides Function ToValidationRule(t As Type, propertyName As String) As ApexValidationRuleBase
            Dim ruleType As Type = GetType(IsNotNullApexValidationRule(Of )).MakeGenericType(t)
            Dim result As ApexValidationRuleBase = ruleType.GetConstructor(Type.EmptyTypes).Invoke(Nothing)
            result.Group = Me.Group
            result.Message = Me.Message
            result.Name = Me.Name
            result.PropertyName = propertyName
            result.ValidationType = Me.RuleType

            Return result
        End Function
    End Class
End Namespace
