Namespace Validation

    ''' <summary>
    ''' Validation rule that checks whether an entered text has at least a minimum length,
    ''' excluding leading and trailing whitespace.
    ''' </summary>
    Public Class MinimumLengthValidationRule
        Inherits InputValidationRule

        ''' <summary>
        ''' With the default of 0, any text that is not blank passes.
        ''' </summary>
        Public Property MinimumLength As Integer = 0

        ''' <summary>
        ''' Default constructor.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Constructor that defines the validation rule with a minimum length.
        ''' </summary>
        ''' <param name="minimumLength">The minimum length of the value.</param>
        Public Sub New(minimumLength As Integer)
            Me.MinimumLength = minimumLength
        End Sub

        ''' <summary>
        ''' Returns the validation result after evaluating the given value based on current validataion rules.
        ''' </summary>
        ''' <param name="value">The value to be evaluated.</param>
        ''' <returns>InputValidationResult</returns>
        Public Overrides Function Validate(value As Object) As InputValidationResult
            Dim stringValue = TryCast(value, String)
            ' Blank text fails even with a minimum of 0, and so does any value that is not a
            ' String. Length is counted after trimming, so " ab " counts as 2 and fails a minimum
            ' of 3.
            If (Not String.IsNullOrWhiteSpace(stringValue) AndAlso stringValue.Trim().Length >= Me.MinimumLength) Then
                Return New InputValidationSuccessfulResult()
            ElseIf (Me.IsWarning) Then
                Return GetErrorResult($"Should the text have a minimum length of {Me.MinimumLength}, excluding leading and trailing whitespace?")
            Else
                Return GetErrorResult($"Text must have a minimum length of {Me.MinimumLength}, excluding leading and trailing whitespace.")
            End If
        End Function
    End Class

End Namespace
