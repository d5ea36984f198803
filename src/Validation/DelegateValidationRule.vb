' A rule whose check is a caller-supplied function that takes the raw value and returns the
' result; with no function set, every value passes with a successful result.
Namespace Validation
Public Class DelegateValidationRule
    Inherits InputValidationRule

    Public Property ValidationFunc As Func(Of Object, InputValidationResult)

    Public Sub New()
    End Sub

    Public Sub New(validationFunc As Func(Of Object, InputValidationResult))
        Me.ValidationFunc = validationFunc
    End Sub


    Public Overrides Function Validate(value As Object) As InputValidationResult
        If ValidationFunc Is Nothing Then
            Return New InputValidationSuccessfulResult()
        Else
            Return ValidationFunc.Invoke(value)
        End If
    End Function
End Class
End Namespace
