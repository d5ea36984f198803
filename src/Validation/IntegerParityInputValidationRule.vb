Namespace Validation
  ''' <summary>
  ''' Input validation rule for validating if a number is odd or even
  ''' </summary>
  Public Class IntegerParityInputValidationRule
    Inherits InputValidationRule

    ''' <summary>
    ''' Odd is 0, so a rule built with the parameterless constructor requires odd numbers.
    ''' </summary>
    Public Enum ParityEnum
      Odd = 0
      Even = 1
    End Enum

    Public Sub New()
    End Sub

    Public Sub New(parityAllowed As ParityEnum, allowNegative As Boolean, allow0or1 As Boolean)
      AllowOnlyParity = parityAllowed
      Me.AllowNegative = allowNegative
      Me.allow0or1 = allow0or1
    End Sub

    Public Overrides Function Validate(value As Object) As InputValidationResult

      Dim bIsValid As Boolean
      Try
        ' Parsing the text means that Nothing, decimal text such as "2.0" and out-of-range input
        ' all end in the Catch and are invalid.
        Dim iValue = Integer.Parse(value.ToString)

        If (Not AllowNegative) AndAlso (iValue < 0) Then
          bIsValid = False
        ElseIf (Not allow0or1) AndAlso Math.Abs(iValue) < 2 Then
          bIsValid = False
        Else
          ' The bit test also holds for negatives: -3 And 1 is 1, which counts as odd.
          Dim bIsOdd = (iValue And 1) <> 0     ' the LSB is 1 for an odd value and 0 for an even value
          bIsValid = (bIsOdd AndAlso AllowOnlyParity = ParityEnum.Odd) OrElse (Not bIsOdd AndAlso AllowOnlyParity = ParityEnum.Even)
        End If
      Catch
        bIsValid = False
      End Try

      If bIsValid = True Then
        Return New InputValidationSuccessfulResult()
      Else
        Dim Odd_Even As String '  used to construct the error message - Odd or Even
        If AllowOnlyParity = ParityEnum.Odd Then
          Odd_Even = "Odd"
        Else
          Odd_Even = "Even"
        End If
        If IsWarning = True Then
          Return GetErrorResult(String.Format("Should the value be an {0} number?", Odd_Even))
        Else
          Return GetErrorResult(String.Format("Value must be an {0} number.", Odd_Even))
        End If
      End If

    End Function

    ''' <summary>
    ''' Gets or sets the parity allowed
    ''' </summary>
    Public Property AllowOnlyParity As ParityEnum

    Public Property AllowNegative As Boolean

    Public Property allow0or1 As Boolean

  End Class
End Namespace
