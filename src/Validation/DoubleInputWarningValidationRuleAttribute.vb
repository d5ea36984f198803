' Behaves like the Double input rule attribute it extends, except that every constructor sets
' IsWarning to True, which marks the resulting rule as a warning. The second constructor also sets
' the message text.
Namespace Validation
Public Class DoubleInputWarningValidationRuleAttribute
    Inherits DoubleInputValidationRuleAttribute


    Public Sub New(type As InputValidationRuleTypeEnum, value As Double)
        MyBase.New(type, value)
        Me.IsWarning = True
    End Sub

    Public Sub New(type As InputValidationRuleTypeEnum, value As Double, errormessage As String)
        MyBase.New(type, value)
        Me.IsWarning = True
        Me.ErrorMessage = errormessage
    End Sub

    Public Sub New(type As InputValidationRuleTypeEnum, minimumValue As Double, maximumValue As Double)
        MyBase.New(type, minimumValue, maximumValue)
        Me.IsWarning = True
    End Sub
End Class
End Namespace
