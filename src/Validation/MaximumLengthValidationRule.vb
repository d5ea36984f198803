Namespace Validation

    ''' <summary>
    ''' Validation rule that checks whether an entered text does not exceed a maximum length,
    ''' excluding leading and trailing whitespace.
    ''' </summary>
    Public Class MaximumLengthValidationRule
        Inherits InputValidationRule

        ''' <summary>
        ''' With the default of 0 only blank text passes, because any other text has at least one
        ''' character.
        ''' </summary>
        Public Property MaximumLength As Integer = 0

        ''' <summary>
        ''' Default constructor.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Constructor that defines the validation rule with a maximum length.
        ''' </summary>
        ''' <param name="maximumLength">Specifies a maximum length for the input.</param>
        Public Sub New(maximumLength As Integer)
            Me.MaximumLength = maximumLength
        End Sub

        ''' <summary>
        ''' Returns the validation result after evaluating the given value based on current validataion rules.
        ''' </summary>
        ''' <param name="value">The value to be evaluated.</param>
        ''' <returns>InputValidationResult</returns>
        Public Overrides Function Validate(value As Object) As InputValidationResult
            Dim stringValue = TryCast(value, String)
            ' Nothing and values that are not strings fail. Empty and whitespace-only text pass.
            ' Length is counted after trimming, so "  abc  " counts as 3 and passes a maximum of 3.
            If (stringValue IsNot Nothing AndAlso stringValue.Trim().Length <= Me.MaximumLength) Then
                Return New InputValidationSuccessfulResult()
            ElseIf (Me.IsWarning) Then
                Return GetErrorResult($"Should the text have a maximum length of {Me.MaximumLength}, excluding leading and trailing whitespace?")
            Else
                Return GetErrorResult($"Text must have a maximum length of {Me.MaximumLength}, excluding leading and trailing whitespace.")
            End If
        End Function
    End Class
End Namespace
