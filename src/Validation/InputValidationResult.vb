' Carries a validation outcome: whether it passed, an error message and, optionally, the property
' name. The two-argument constructor leaves PropertyName as Nothing, and
' InputValidationSuccessfulResult is the passing form with no message.
Namespace Validation
  ''' <summary>
  ''' Result object for the InputValidationRule.Validate function.
  ''' </summary>
  Public Class InputValidationResult

    Public Property IsValid As Boolean

    Public Property ErrorMessage As String

    Public Property PropertyName As String

    Public Sub New(isValid As Boolean, errorMessage As String)
      Me.New(isValid, errorMessage, Nothing)
    End Sub

    Public Sub New(isValid As Boolean, errorMessage As String, propertyName As String)
      Me.IsValid = isValid
      Me.ErrorMessage = errorMessage
      Me.PropertyName = propertyName
    End Sub

  End Class

  Public Class InputValidationSuccessfulResult
    Inherits InputValidationResult

    Sub New()
      MyBase.New(True, Nothing)
    End Sub
  End Class
End Namespace
