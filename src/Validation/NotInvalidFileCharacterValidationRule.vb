Namespace Validation

    ''' <summary>
    ''' Validation rule that checks whether an entered text contains no characters that are invalid in a file name.
    ''' </summary>
    Public Class NotInvalidFileCharacterValidationRule
        Inherits InputValidationRule

        ''' <summary>
        ''' Default constructor.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Returns the validation result after evaluating the given value based on current validataion rules.
        ''' </summary>
        ''' <param name="value">The value to be evaluated.</param>
        ''' <returns>InputValidationResult</returns>
        Public Overrides Function Validate(value As Object) As InputValidationResult
            Dim stringValue = TryCast(value, String)

            ' Nothing, values that are not strings and the empty string all pass. A separate rule
            ' must be added where text is required.
            If stringValue Is Nothing Then
                Return New InputValidationSuccessfulResult()
            Else
                ' The set comes from the platform and includes directory separators, so a full
                ' path fails.
                Dim invalidChars As Char() = System.IO.Path.GetInvalidFileNameChars()

                For iChar = 0 To invalidChars.Length - 1
                    If stringValue.Contains(invalidChars(iChar)) Then
                        Return GetErrorResult("The name contains invalid characters")
                    End If
                Next

                Return New InputValidationSuccessfulResult()
            End If

        End Function

    End Class

End Namespace
