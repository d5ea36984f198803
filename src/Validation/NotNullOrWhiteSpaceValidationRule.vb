Namespace Validation

    ''' <summary>
    ''' Routine, specialised validation rule that checks whether an entered value is not null or whitespace.
    ''' </summary>
    Public Class NotNullOrWhiteSpaceValidationRule
        Inherits InputValidationRule

        ''' <summary>
        ''' Default constructor.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Constructor that defines a custom error message.
        ''' </summary>
        ''' <param name="errorMessage">The error message to be returned when validation fails.</param>
        Public Sub New(errorMessage As String)
            Me.ErrorMessage = errorMessage
        End Sub

        ''' <summary>
        ''' Returns the validation result after evaluating the given value based on current validataion rules.
        ''' </summary>
        ''' <param name="value">The value to be evaluated.</param>
        ''' <returns>InputValidationResult</returns>
        Public Overrides Function Validate(value As Object) As InputValidationResult
            Dim stringValue = TryCast(value, String)
            ' TryCast turns any value that is not a String into Nothing. A number or other object
            ' therefore fails here, as do empty and whitespace-only text.
            If (Not String.IsNullOrWhiteSpace(stringValue)) Then
                Return New InputValidationSuccessfulResult()
            Else
                ' The same result is returned whether or not IsWarning is set.
                Return GetErrorResult($"Text cannot be empty.")
            End If
        End Function

    End Class

End Namespace
