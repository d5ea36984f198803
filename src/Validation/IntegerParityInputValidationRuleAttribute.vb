Namespace Validation

    ''' <summary>
    ''' Enforces positive, negative, odd, or even when used as a property attribute.
    ''' </summary>
    Public Class IntegerParityInputValidationRuleAttribute
        Inherits IntegerInputValidationRuleAttribute

        Public Property ParityRequired As IntegerParityInputValidationRule.ParityEnum
        Public Property AllowNegative As Boolean
        Public Property Allow0or1 As Boolean

        ''' <summary>
        ''' Constructor that determines validation options.
        ''' </summary>
        ''' <param name="parityRequired">Determines whether the value must be odd, even, or both.</param>
        ''' <param name="allowNegative">Determines whether negative values are allowed.</param>
        ''' <param name="allow0Or1">Determines whether or not 0 and 1  can be used as values.</param>
        Sub New(parityRequired As IntegerParityInputValidationRule.ParityEnum, allowNegative As Boolean, allow0Or1 As Boolean)
            ' The ParityTest type given to the base is set again on the next line.
            ' ToValidationRule relies on it, so both must name ParityTest.
            MyBase.New(InputValidationRuleTypeEnum.ParityTest, 0)
            Me.InputValidationRuleType = InputValidationRuleTypeEnum.ParityTest
            Me.ParityRequired = parityRequired
            Me.AllowNegative = allowNegative
            Me.Allow0or1 = allow0Or1
        End Sub

        ''' <summary>
        ''' Creates a new validation rule instance.
        ''' </summary>
        Public Overrides Function ToValidationRule() As IInputValidationRule
            ' Only ParityTest can be turned into a rule, and any other rule type throws. The new
            ' rule copies IsWarning and ErrorMessage, so it reports the same way as the attribute.
            Select Case InputValidationRuleType
                Case InputValidationRuleTypeEnum.ParityTest
                    Return New IntegerParityInputValidationRule(ParityRequired, AllowNegative, Allow0or1) With {.IsWarning = Me.IsWarning, .ErrorMessage = Me.ErrorMessage}
                Case Else
                    Throw New InvalidOperationException("InputValidationRuleTypeEnum not recognised")
            End Select
        End Function

        ''' <summary>
        ''' Returns a summary of all validation options and the warning status.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim parityText As String = String.Empty
            ' Only Odd is tested, so every other ParityEnum value is described as Even.
            ' AllowNegative and Allow0or1 are not part of the text.
            If ParityRequired = IntegerParityInputValidationRule.ParityEnum.Odd Then
                parityText = "Odd"
            Else
                parityText = "Even"
            End If

            Select Case InputValidationRuleType
                Case InputValidationRuleTypeEnum.ParityTest
                    ' The warning tag is added only when IsWarning is set; otherwise the text ends
                    ' with a trailing space.
                    Return String.Format("Integer: Needs to be an {0} number. {1}", parityText, If(Me.IsWarning, "[WARNING]", ""))
                Case Else
                    Return MyBase.ToString
            End Select
        End Function

    End Class

End Namespace
