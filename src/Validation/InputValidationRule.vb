Namespace Validation
  ''' <summary>
  ''' Base for single-value input rules. Subclasses implement Validate and build failures through
  ''' GetErrorResult.
  ''' </summary>
  Public MustInherit Class InputValidationRule
    Implements IInputValidationRule

    Public MustOverride Function Validate(value As Object) As InputValidationResult _
                                                        Implements IInputValidationRule.Validate


    ''' <summary>
    ''' Nothing means limits are used as stored. The rules shown divide their limits by this factor.
    ''' </summary>
    Public Property ValueConversionFactor As Double? = Nothing Implements IInputValidationRule.ValueConversionFactor

    ''' <summary>
    ''' Gets or sets a flag for whether or not a validation failure produces a warning. Default is false.
    ''' </summary>
    Public Property IsWarning As Boolean = False Implements IInputValidationRule.IsWarning

    ''' <summary>
    ''' ErrorMessage wins unless it is null, empty or whitespace. IsValid is False even when
    ''' IsWarning is set, so callers tell warnings apart through IsWarning.
    ''' </summary>
    Protected Function GetErrorResult(fallbackErrorMessage As String) As InputValidationResult _
                                      Implements IInputValidationRule.GetErrorResult
      If String.IsNullOrWhiteSpace(ErrorMessage) Then
        Return New InputValidationResult(False, fallbackErrorMessage)
      Else
        Return New InputValidationResult(False, ErrorMessage)
      End If
    End Function

    ''' <summary>
    ''' Get or set the error message
    ''' </summary>
    Public Property ErrorMessage As String Implements IInputValidationRule.ErrorMessage

    Public Overridable Sub SetDataContext(value As Object) _
                                          Implements IInputValidationRule.SetDataContext
      ' This is a do nothing method for base InputValidationRule
      ' Default is to do nothing
    End Sub

    Public Overridable Sub SetParameter(value As Object) _
                                        Implements IInputValidationRule.SetParameter
      ' This is a do nothing method for base InputValidationRule
      ' Default is to do nothing
    End Sub

    ''' <summary>
    ''' Function to extract the value as a number.
    ''' </summary>
    ''' <param name="value">The object to convert</param>
    ''' <param name="number">The result to pass back</param>
    ''' <returns>Whether the conversion was successful</returns>
    Protected Function GetNumericValue(Of T)(value As Object, ByRef number As T) As Boolean
      Dim returnval As Boolean = False
      Try
        ' A Nothing value returns False and leaves number unchanged.
        If value IsNot Nothing Then

          ' Use tryparse if it is a double or integer as that will convert quicker and better
          ' otherwise just use CType and let it throw an exception if the conversion is not possible

          If GetType(T) Is GetType(Double) Then
            Dim d As Double
            returnval = Double.TryParse(value.ToString(), d)

            If returnval Then
              ' The parse only tests whether the text converts. The number comes from CType on the
              ' original value, not from the parsed result.
              number = CType(value, T)
            End If
          ElseIf GetType(T) Is GetType(Integer) Then
            Dim i As Integer
            returnval = Integer.TryParse(value.ToString(), i)

            If returnval Then
              number = CType(value, T)
            End If
          Else
            ' T is probably numeric - let us hope!
            number = CType(value, T)
            returnval = True
          End If

        End If
      Catch ex As Exception
        ' If we get an error, it is almost always caused by converting the value to double
        Return False
      End Try

      Return returnval
    End Function
  End Class
End Namespace
