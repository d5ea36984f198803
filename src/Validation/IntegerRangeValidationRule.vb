Namespace Validation

    ''' <summary>
    ''' Class used to define a validation rule allowing the enforcement of a range of integer values. 
    ''' </summary>
    ''' <remarks>You can set the range of valid values using the MinimumValue and MaximumValue properties and you 
    ''' can specify whether the boundary values are allowed by setting InputValidationRangeType either to
    ''' InputValidationRangeTypeEnum.Inclusive or InputValidationRangeTypeEnum.Exclusive.</remarks>
    Public Class IntegerRangeValidationRule
        Inherits BaseRangeValidationRule(Of Integer)
        Implements IInputValidationRangeAware(Of Integer)

        ''' <summary>
        ''' Creates a new instance of IntegerValidationRule using the default options for a range whose boundaries are set
        ''' either in the MinimumValue and MaximumValue properties or using an IInputValidationRangeSource.
        ''' </summary>
        ''' <remarks>The range is initially set by the values in either the MinimumValue or MaximumValue
        ''' properties or, if IsRangeSet is set to true on the IInputValidationRangeSource, by the values in 
        ''' MinimumValue and MaximumValue on the range source.  If the latter is defined, changes to the 
        ''' range source values will override any settings in the properties of MinimumValue and MaximumValue 
        ''' of the validation rule itself.</remarks>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Optional source of boundary values for a range whose boundaries are set either in the MinimumValue and 
        ''' MaximumValue properties or form a range source.
        ''' </summary>
        ''' <remarks>The range is initially set by the values in either the MinimumValue or MaximumValue
        ''' properties or, if IsRangeSet is set to true on the IInputValidationRangeSource, by the values in 
        ''' MinimumValue and MaximumValue on the range source.  If the latter is defined, changes to the 
        ''' range source values will override any settings in the properties of MinimumValue and MaximumValue 
        ''' of the validation rule itself.</remarks>
        Public Property RangeDataSource As IInputValidationRangeSource(Of Integer) Implements IInputValidationRangeAware(Of Integer).RangeDataSource

        ''' <summary>
        ''' Creates a new instance of IntegerValidationRule using the default options with the given minimum 
        ''' and maximum values for the range and for the given range inclusive/exclusive ptions.
        ''' </summary>
        ''' <param name="minimumValue">The minimum value in the range</param>
        ''' <param name="maximumValue">The maximum value in the range</param>
        ''' <param name="type">The type of range - Inclusive, Exclusive, InclusiveMinimumExclusiveMaximum, or ExclusiveMinimumInclusiveMaximum. </param>
        ''' <remarks>This validation rule object will be used by a validation attribute and involve a start-up cost.</remarks>
        Public Sub New(minimumValue As Integer, maximumValue As Integer, type As InputValidationRangeTypeEnum)
            ' Both bounds are in base units and are divided by ValueConversionFactor only when
            ' checked. Nothing ensures minimumValue is not above maximumValue; if it is, no value
            ' passes.
            Me.MinimumValue = minimumValue
            Me.MaximumValue = maximumValue
            Me.InputValidationRangeType = type
        End Sub

        ''' <summary>
        ''' Returns the minimum numeric value as a correctly converted value.
        ''' </summary>
        ''' <returns>The minimum numeric value as a correctly converted value if the minimum
        ''' value has been defined to the validation rule. </returns>
        ''' <remarks>When requested by the validation engine, this method is responsible for handling the conversion
        ''' of base units into the expected display units if the appropriate ValueConversionFactor has been defined.</remarks>
        Protected Overrides Function GetConvertedMinimumValue() As Integer
            ' Base units are divided by the factor and rounded to the nearest integer with CInt,
            ' which rounds halves to even. For example, a minimum of 2500 with a factor of 1000
            ' gives 2.5, which becomes 2. A factor of 0 gives an infinite or NaN quotient, and
            ' CInt then throws OverflowException.
            If Not ValueConversionFactor.HasValue Then
                Return MinimumValue
            ElseIf ValueConversionFactor = 1 Then
                Return MinimumValue
            Else
                Return CInt(MinimumValue / ValueConversionFactor.Value)
            End If
        End Function

        ''' <summary>
        ''' Returns the maximum numeric value as a correctly converted value.
        ''' </summary>
        ''' <returns>The maximum numeric value as a correctly converted value if the maximum
        ''' value has been defined to the validation rule.</returns>
        ''' <remarks>When requested by the validation engine, this method is responsible for handling the conversion
        ''' of base units into the expected display units if the appropriate ValueConversionFactor has been defined.</remarks>
        Protected Overrides Function GetConvertedMaximumValue() As Integer
            ' This is the same conversion as the minimum: 7500 with a factor of 1000 gives 7.5,
            ' which CInt rounds to 8.
            If Not ValueConversionFactor.HasValue Then
                Return MaximumValue
            ElseIf ValueConversionFactor = 1 Then
                Return MaximumValue
            Else
                Return CInt(MaximumValue / ValueConversionFactor.Value)
            End If
        End Function

        ''' <summary>
        ''' Checks the specified value against the range.
        ''' </summary>
        ''' <param name="value">The value to be checked against the range</param>
        ''' <returns>True if the specified value succeeds the validation rule.</returns>
        ''' <remarks>This method is called from the validation engine each time the property is modified.</remarks>
        Protected Overrides Function CheckRange(value As Integer) As Boolean
            ' A range source that reports IsRangeSet overwrites the rule's own bounds on every
            ' check. The copied values stay in MinimumValue and MaximumValue afterwards.
            If RangeDataSource IsNot Nothing AndAlso RangeDataSource.IsRangeSet Then
                Me.MinimumValue = RangeDataSource.MinimumValue
                Me.MaximumValue = RangeDataSource.MaximumValue
            End If

            ' And, not AndAlso, is used, so both converted bounds are computed on every call. With
            ' bounds 10 and 20, Inclusive accepts 10 to 20 and Exclusive accepts 11 to 19.
            ' InclusiveMinimumExclusiveMaximum accepts 10 to 19, and
            ' ExclusiveMinimumInclusiveMaximum accepts 11 to 20.
            Select Case (Me.InputValidationRangeType)
                Case InputValidationRangeTypeEnum.Inclusive
                    Return (value >= Me.GetConvertedMinimumValue And value <= Me.GetConvertedMaximumValue)
                Case InputValidationRangeTypeEnum.Exclusive
                    Return (value > Me.GetConvertedMinimumValue And value < Me.GetConvertedMaximumValue)
                Case InputValidationRangeTypeEnum.InclusiveMinimumExclusiveMaximum
                    Return (value >= Me.GetConvertedMinimumValue And value < Me.GetConvertedMaximumValue)
                Case InputValidationRangeTypeEnum.ExclusiveMinimumInclusiveMaximum
                    Return (value > Me.GetConvertedMinimumValue And value <= Me.GetConvertedMaximumValue)
                Case Else
                    ' An unrecognised range type throws rather than failing the value.
                    Throw New InvalidOperationException("InputValidationRangeTypeEnum not recognized")
            End Select
        End Function

    End Class

End Namespace
