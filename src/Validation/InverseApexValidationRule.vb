' Wraps another rule over the same data type and hands each Validate call to it, passing True as
' the extra argument; ToString also returns the wrapped rule's text.
Namespace Validation

    Public Class InverseApexValidationRule(Of T)
        Inherits ApexValidationRule(Of T)

        Private Property ValidationRule As ApexValidationRule(Of T)


        Public Sub New(validationRule As ApexValidationRule(Of T))
            Me.ValidationRule = validationRule
        End Sub

        Public Overrides Function Validate(dataContext As T) As ApexValidationResult
            Return ValidationRule.Validate(dataContext, True)
        End Function


        Public Overrides Function ToString() As String
            Return ValidationRule.ToString
        End Function

    End Class

End Namespace
