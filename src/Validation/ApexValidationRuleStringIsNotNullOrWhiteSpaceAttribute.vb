' Attribute that produces a StringIsNotNullOrWhiteSpaceApexValidationRule closed over the given
' type. It copies the shared name, group, message, property name and rule type onto it.
Namespace Validation
    <AttributeUsage(AttributeTargets.Property, AllowMultiple:=True, Inherited:=False)>
    Public Class ApexValidationRuleStringIsNotNullOrWhiteSpaceAttribute : Inherits ApexValidationRuleAttribute
        ''' <summary>
        ''' The base constructor rejects PassThrough unless level is Parent.
        ''' </summary>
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
            ' Built by reflection from t, so the closed rule type needs a public parameterless
            ' constructor.
            Dim ruleType As Type = GetType(StringIsNotNullOrWhiteSpaceApexValidationRule(Of)).MakeGenericType(t)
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
