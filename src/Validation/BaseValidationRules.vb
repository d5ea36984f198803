Imports System.ComponentModel.DataAnnotations

Namespace Validation

  ''' <summary>
  ''' Base for rules that require the converted input to be above Value, or equal to it when
  ''' AllowEquals is set. Derived classes supply the comparison and the displayed limit.
  ''' </summary>
  Public MustInherit Class BaseGreaterThanValidationRule(Of T)
    Inherits InputValidationRule

#Region "Properties and Constructor"

    ''' <summary>
    ''' Gets or sets the minimum value.
    ''' </summary>
    ''' <value>The minimum value.</value>
    Public Property Value As T

    ''' <summary>
    ''' Gets or sets a value indicating whether [condition can be equal to].
    ''' </summary>
    ''' <value><c>true</c> if [condition can be equal to]; otherwise, <c>false</c>.</value>
    Public Property AllowEquals As Boolean = False

    ''' <summary>
    ''' Initializes a new instance of the <see cref="BaseGreaterThanValidationRule(Of T)"/> class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="BaseGreaterThanValidationRule(Of T)"/> class.
    ''' </summary>
    ''' <param name="value">The value.</param>
    Public Sub New(value As T)
      ' AllowEquals stays False here, so this rule rejects a value equal to the limit.
      Me.Value = value
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="BaseGreaterThanValidationRule(Of T)"/> class.
    ''' </summary>
    ''' <param name="value">The value.</param>
    ''' <param name="allowEqualTo">true to allow equality comparison.</param>
    Public Sub New(value As T, allowEqualTo As Boolean)
      Me.Value = value
      Me.AllowEquals = allowEqualTo
    End Sub

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Checks the value.
    ''' </summary>
    ''' <param name="value">The value.</param>
    ''' <returns><c>true</c> if the value is valid, otherwise <c>false</c>.</returns>
    Protected MustOverride Function CheckValue(value As T) As Boolean

    ''' <summary>
    ''' Used only for message text, outside the Try, so it runs only after a failed check and any
    ''' exception it raises reaches the caller.
    ''' </summary>
    Protected MustOverride Function GetConvertedValue() As T


#End Region

#Region "Overrides"

    ''' <summary>
    ''' Validates the specified value against the control.
    ''' </summary>
    ''' <remarks>
    ''' Business rules can differ from control validation rules (e.g. the control value is mandatory, 
    ''' but the business rule allows it to be empty).
    ''' </remarks>
    ''' <param name="value">The value.</param>
    ''' <returns>The validation result.</returns>
    ''' <exception cref="T:System.Exception">This exception can be generated for a number of reasons, including but not
    ''' limited to invalid control references or invalid paths etc.</exception>
    Public Overrides Function Validate(value As Object) As InputValidationResult

      ' Default value
      Dim valueIsValid As Boolean = False

      ' The value passed in
      Dim passedInValue As T

      ' Any exception from conversion or from CheckValue is caught and reported as an invalid
      ' value, so a bad input yields a message rather than throwing.
      Try

        ' Try to convert the value
        valueIsValid = GetNumericValue(Of T)(value, passedInValue)

        ' If the value can be converted then check it
        If valueIsValid Then
          ' CheckValue runs only when GetNumericValue returned True, so it never sees a value from
          ' a failed conversion.
          valueIsValid = CheckValue(passedInValue)
        End If

      Catch ex As Exception

        ' Set flag
        valueIsValid = False

      End Try

      ' Set result
      If valueIsValid Then
        Return New InputValidationSuccessfulResult
      Else
        ' The wording depends on AllowEquals alone, not on why the check failed. The base class
        ' never compares against Value itself, so CheckValue in a derived class must apply
        ' AllowEquals for the message to match the rule.
        If AllowEquals Then
          If IsWarning Then
            ' IsWarning only changes the wording to a question; both kinds go through
            ' GetErrorResult.
            Return GetErrorResult($"Should the value be equal to or greater than {GetConvertedValue()}?")
          End If
          Return GetErrorResult($"Value must be equal to or greater than {GetConvertedValue()}.")
        End If
        If IsWarning Then
          Return GetErrorResult($"Should the value be greater than {GetConvertedValue()}?")
        End If
        Return GetErrorResult($"Value must be greater than {GetConvertedValue()}.")
      End If

    End Function

#End Region

  End Class

  ''' <summary>
  ''' Base for rules that require the converted input to be below Value, or equal to it when
  ''' AllowEquals is set.
  ''' </summary>
  Public MustInherit Class BaseLessThanValidationRule(Of T)
    Inherits InputValidationRule

#Region "Properties and Constructor"

    ''' <summary>
    ''' Gets or sets the maximum value.
    ''' </summary>
    ''' <value>The maximum value.</value>
    Public Property Value As T

    ''' <summary>
    ''' Gets or sets a value indicating whether [condition can be equal to].
    ''' </summary>
    ''' <value><c>true</c> if [condition can be equal to]; otherwise, <c>false</c>.</value>
    Public Property AllowEquals As Boolean = False

    ''' <summary>
    ''' Initializes a new instance of the <see cref="BaseLessThanValidationRule(Of T)"/> class.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="BaseLessThanValidationRule(Of T)"/> class.
    ''' </summary>
    ''' <param name="value">The value.</param>
    Public Sub New(value As T)
      ' AllowEquals stays False here, so a value equal to the limit is rejected.
      Me.Value = value
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref="BaseLessThanValidationRule(Of T)"/> class.
    ''' </summary>
    ''' <param name="value">The value.</param>
    ''' <param name="allowEqualTo">true to allow equality comparison.</param>
    Public Sub New(value As T, allowEqualTo As Boolean)
      Me.Value = value
      Me.AllowEquals = allowEqualTo
    End Sub

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Checks the value.
    ''' </summary>
    ''' <param name="value">The value.</param>
    ''' <returns><c>true</c> if the value is valid, otherwise <c>false</c>.</returns>
    Protected MustOverride Function CheckValue(value As T) As Boolean

    ''' <summary>
    ''' Used only for message text, outside the Try, so any exception it raises reaches the caller.
    ''' </summary>
    Protected MustOverride Function GetConvertedValue() As T


#End Region

#Region "Overrides"

    ''' <summary>
    ''' Validates the specified value against the control.
    ''' </summary>
    ''' <remarks>
    ''' Business rules can differ from control validation rules (e.g. the control value is mandatory, 
    ''' but the business rule allows it to be empty).
    ''' </remarks>
    ''' <param name="value">The value.</param>
    ''' <returns>The validation result.</returns>
    <DebuggerNonUserCode>
    Public Overrides Function Validate(value As Object) As InputValidationResult

      Dim valueIsValid As Boolean

      ' The converted value
      Dim passedInValue As T

      Try

        ' Convert the value
        valueIsValid = GetNumericValue(Of T)(value, passedInValue)

        ' If the value can be converted then check it
        If valueIsValid Then
          ' CheckValue runs only when conversion succeeded; exceptions from either call count as
          ' invalid.
          valueIsValid = CheckValue(passedInValue)
        End If

      Catch ex As Exception

        ' Set flag
        valueIsValid = False

      End Try

      ' Set result
      If valueIsValid Then
        Return New InputValidationSuccessfulResult()
      Else
        ' The inner Else returns on both branches, so the messages below are reached only when
        ' AllowEquals is False.
        If AllowEquals Then
          If IsWarning Then
            Return GetErrorResult($"Should the value be equal to or less than {GetConvertedValue()}?")
          Else
            Return GetErrorResult($"Value must be equal to or less than {GetConvertedValue()}.")
          End If
        End If
        If IsWarning Then
          Return GetErrorResult($"Should the value be less than {GetConvertedValue()}?")
        End If
        Return GetErrorResult($"Value must be less than {GetConvertedValue()}.")
      End If

    End Function

#End Region

  End Class

  ''' <summary>
  ''' Base for rules that require the converted input to lie between MinimumValue and MaximumValue.
  ''' InputValidationRangeType decides which ends are inclusive, and CheckRange in the derived class
  ''' must apply it.
  ''' </summary>
  Public MustInherit Class BaseRangeValidationRule(Of T)
    Inherits InputValidationRule

    ''' <summary>
    ''' Protected, so only derived classes can create an instance.
    ''' </summary>
    Protected Sub New()
    End Sub


#Region "Properties and Constructor"

    ''' <summary>
    ''' Gets or sets the type of input validation that should take place - EXCLUSIVE, which means the value should be greater than the minimum and less than the maximum.
    ''' </summary>
    ''' <value>The type of input validation that should take place - EXCLUSIVE, which means the value should be greater than the minimum and less than the maximum.</value>
    Public Property InputValidationRangeType As InputValidationRangeTypeEnum

    ''' <summary>
    ''' Gets or sets the minimum value.
    ''' </summary>
    ''' <value>The minimum value.</value>
    Public Property MinimumValue As T

    ''' <summary>
    ''' Gets or sets the maximum value.
    ''' </summary>
    ''' <value>The maximum value.</value>
    Public Property MaximumValue As T

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Checks the range.
    ''' </summary>
    ''' <param name="value">The value.</param>
    ''' <returns>
    ''' <c>true</c> if the value is valid, otherwise <c>false</c>.
    ''' </returns>
    Protected MustOverride Function CheckRange(value As T) As Boolean

    Protected MustOverride Function GetConvertedMinimumValue() As T

    Protected MustOverride Function GetConvertedMaximumValue() As T

    ''' <summary>
    ''' When a derived class returns True, every message leaves out the maximum and names only the
    ''' minimum.
    ''' </summary>
    Protected Overridable Function IsMaximumValueAtUpperLimit() As Boolean
      Return False
    End Function

#End Region

#Region "Overrides"

    ''' <summary>
    ''' Validates the specified value against the control.
    ''' </summary>
    ''' <remarks>
    ''' Business rules can differ from control validation rules (e.g. the control value is mandatory, 
    ''' but the business rule allows it to be empty).
    ''' </remarks>
    ''' <param name="value">The value.</param>
    ''' <returns>The validation result.</returns>
    <DebuggerNonUserCode>
    Public Overrides Function Validate(value As Object) As InputValidationResult

      ' Default value
      Dim valueIsValid As Boolean = False

      ' Value converted to generic type
      Dim passedInValue As T

      Try

        ' Convert the value
        valueIsValid = GetNumericValue(Of T)(value, passedInValue)

        ' If the value can be converted then check it
        If valueIsValid Then
          ' CheckRange runs only when conversion succeeded.
          valueIsValid = CheckRange(passedInValue)
        End If

      Catch ex As Exception

        ' Set flag
        valueIsValid = False

      End Try

      ' Set result
      If valueIsValid Then
        Return New InputValidationSuccessfulResult()
      Else
        If IsWarning Then
          ' Every listed case returns, so control leaves this Select only for a range type not
          ' listed here.
          Select Case InputValidationRangeType
            Case InputValidationRangeTypeEnum.Exclusive
              If IsMaximumValueAtUpperLimit() Then
                Return GetErrorResult($"Should the value be greater than {GetConvertedMinimumValue()}.")
              Else
                Return GetErrorResult($"Should the value be greater than {GetConvertedMinimumValue()} and less than {GetConvertedMaximumValue()}?")
              End If
            Case InputValidationRangeTypeEnum.Inclusive
              If IsMaximumValueAtUpperLimit() Then
                Return GetErrorResult($"Should the value be equal to or greater than {GetConvertedMinimumValue()}.")
              Else
                Return GetErrorResult($"Should the value be equal to or greater than {GetConvertedMinimumValue()} and equal to or less than {GetConvertedMaximumValue()}?")
              End If
            Case InputValidationRangeTypeEnum.ExclusiveMinimumInclusiveMaximum
              If IsMaximumValueAtUpperLimit() Then
                Return GetErrorResult($"Should the value be greater than {GetConvertedMinimumValue()}.")
              Else
                Return GetErrorResult($"Should the value be greater than {GetConvertedMinimumValue()} and equal to or less than {GetConvertedMaximumValue()}?")
              End If
            Case InputValidationRangeTypeEnum.InclusiveMinimumExclusiveMaximum
              If IsMaximumValueAtUpperLimit() Then
                Return GetErrorResult($"Should the value be equal to or greater than {GetConvertedMinimumValue()}.")
              Else
                Return GetErrorResult($"Should the value be equal to or greater than {GetConvertedMinimumValue()} and less than {GetConvertedMaximumValue()}?")
              End If
            ' An unlisted range type on a warning rule falls through to the error wording below,
            ' not a question.
            Case Else
          End Select
        End If
        Select Case InputValidationRangeType
          Case InputValidationRangeTypeEnum.Exclusive
            If IsMaximumValueAtUpperLimit() Then
              Return GetErrorResult($"Value must be greater than {GetConvertedMinimumValue()}.")
            Else
              Return GetErrorResult($"Value must be greater than {GetConvertedMinimumValue()} and less than {GetConvertedMaximumValue()}.")
            End If
          Case InputValidationRangeTypeEnum.Inclusive
            If IsMaximumValueAtUpperLimit() Then
              Return GetErrorResult($"Value must be equal to or greater than {GetConvertedMinimumValue()}.")
            Else
              Return GetErrorResult($"Value must be equal to or greater than {GetConvertedMinimumValue()} and equal to or less than {GetConvertedMaximumValue()}.")
            End If
          Case InputValidationRangeTypeEnum.ExclusiveMinimumInclusiveMaximum
            If IsMaximumValueAtUpperLimit() Then
              Return GetErrorResult($"Value must be greater than {GetConvertedMinimumValue()}.")
            Else
              Return GetErrorResult($"Value must be greater than {GetConvertedMinimumValue()} and equal to or less than {GetConvertedMaximumValue()}.")
            End If
          Case InputValidationRangeTypeEnum.InclusiveMinimumExclusiveMaximum
            If IsMaximumValueAtUpperLimit() Then
              Return GetErrorResult($"Value must be equal to or greater than {GetConvertedMinimumValue()}.")
            Else
              Return GetErrorResult($"Value must be equal to or greater than {GetConvertedMinimumValue()} and less than {GetConvertedMaximumValue()}.")
            End If
          Case Else
        End Select
        ' Reached only for a range type that matches none of the four cases, for warning rules as
        ' well.
        Return GetErrorResult($"Value must be within the range {GetConvertedMinimumValue()} to {GetConvertedMaximumValue()}.")
      End If

    End Function

#End Region


  End Class

#Enable Warning BC42375

End Namespace
