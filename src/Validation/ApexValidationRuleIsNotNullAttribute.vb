' Attribute that produces an IsNotNullApexValidationRule closed over the given type and copies the
' shared settings onto it.
Namespace Validation
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=True, Inherited:=False)>
    Public Class ApexValidationRuleIsNotNullAttribute : Inherits ApexValidationRuleAttribute
        Public Sub New(name As String, group As String, message As String, level As ApexValidationRuleAttributeTypeEnum, validationType As ApexValidationRuleTypeEnum)
            MyBase.New(name, group, message, level, validationType)
        End Sub

        ''' <summary>
        ''' Short form: Singleton level, Error type.
        ''' </summary>
        Public Sub New(name As String, group As String, message As String)
            MyBase.New(name, group, message, ApexValidationRuleAttributeTypeEnum.Singleton, ApexValidationRuleTypeEnum.Error)
        End Sub

        Public Overrides Function ToValidationRule(t As Type, propertyName As String) As ApexValidationRuleBase
            ' The generic rule type is built at run time from t, so it needs a public
            ' parameterless constructor for GetConstructor to find.
            Dim ruleType As Type = GetType(IsNotNullApexValidationRule(Of )).MakeGenericType(t)
            ' Invoke returns Object, which is converted implicitly to the base rule type.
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
