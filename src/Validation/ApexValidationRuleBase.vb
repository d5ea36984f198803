' Holds the settings shared by every validation rule, including the tree of child rules that
' ApexValidationRule runs on a property's value after a pass.
Imports System.Collections.ObjectModel

Namespace Validation
    Public MustInherit Class ApexValidationRuleBase
        Public Property Name As String

        Public Property Group As String

        Public Property Message As String

        ''' <summary>
        ''' Rules built without a type count as errors when they fail.
        ''' </summary>
        Public Property ValidationType As ApexValidationRuleTypeEnum = ApexValidationRuleTypeEnum.Error

        Public Property ChildRules As New ObservableCollection(Of GARTERO.Validation.ApexValidationRuleBase)

        ''' <summary>
        ''' Names the property whose value the child rules receive, and is copied onto each result.
        ''' </summary>
        Public Property PropertyName As String

        Public Sub New()
        End Sub

        Public Sub New(name As String, group As String, message As String, validationType As ApexValidationRuleTypeEnum)
            Me.Name = name
            Me.Group = group
            Me.Message = message
            Me.ValidationType = validationType
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("Name: {0}  Group: {1}  PropertyName: {2}  Messsage: {3} ", Me.Name, Me.Group, Me.PropertyName, Me.Message)
        End Function
    End Class
End Namespace
