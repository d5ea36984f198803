' Checks that a Double input lies between a minimum and a maximum, and InputValidationRangeType
' chooses which ends count as inside. Both bounds are divided by ValueConversionFactor before
' comparison unless that factor is unset or 1. When RangeDataSource is assigned and reports
' IsRangeSet, each check first copies its bounds over MinimumValue and MaximumValue, so the
' constructor's bounds are replaced from then on.
Namespace Validation
  Public Class DoubleRangeValidationRule
    Inherits BaseRangeValidationRule(Of Double)
    Implements IInputValidationRangeAware(Of Double)


    Public Sub New()
    End Sub

    Public Sub New(minimumValue As Double, maximumValue As Double,
                   type As InputValidationRangeTypeEnum)
      Me.MinimumValue = minimumValue
      Me.MaximumValue = maximumValue
      InputValidationRangeType = type
    End Sub

    ''' <summary>
    ''' Reports whether the maximum sits at Double.MaxValue, the largest value a Double bound can
    ''' hold.
    ''' </summary>
    Protected Overrides Function IsMaximumValueAtUpperLimit() As Boolean
      Return MaximumValue = Double.MaxValue
    End Function

    ''' <summary>
    ''' Gets or sets the source that contains the range information for this validation rule
    ''' </summary>
    Public Property RangeDataSource As IInputValidationRangeSource(Of Double) Implements IInputValidationRangeAware(Of Double).RangeDataSource

    Protected Overrides Function GetConvertedMinimumValue() As Double
      If Not ValueConversionFactor.HasValue Then
        Return MinimumValue
      Else
        If ValueConversionFactor = 1 Then
          Return MinimumValue
        Else
          Return MinimumValue / ValueConversionFactor.Value
        End If
      End If
    End Function

    Protected Overrides Function GetConvertedMaximumValue() As Double
      If Not ValueConversionFactor.HasValue Then
        Return MaximumValue
      Else
        If ValueConversionFactor = 1 Then
          Return MaximumValue
        Else
          Return MaximumValue / ValueConversionFactor.Value
        End If
      End If
    End Function

    ''' <summary>
    ''' Example: bounds 0 to 10 with factor 2 become 0 to 5, so input 5 passes Inclusive and
    ''' ExclusiveMinimumInclusiveMaximum but fails Exclusive and InclusiveMinimumExclusiveMaximum. A
    ''' range type not listed here throws InvalidOperationException.
    ''' </summary>
    Protected Overrides Function CheckRange(value As Double) As Boolean
      ' Set the minimum and maximum values from the data source, if it exists
      If RangeDataSource IsNot Nothing AndAlso RangeDataSource.IsRangeSet Then
        MinimumValue = RangeDataSource.MinimumValue
        MaximumValue = RangeDataSource.MaximumValue
      End If

      Select Case InputValidationRangeType
        Case InputValidationRangeTypeEnum.Inclusive
          Return (value >= GetConvertedMinimumValue()) And (value <= GetConvertedMaximumValue())

        Case InputValidationRangeTypeEnum.Exclusive
          Return value > GetConvertedMinimumValue() And value < GetConvertedMaximumValue()

        Case InputValidationRangeTypeEnum.InclusiveMinimumExclusiveMaximum
          Return (value >= GetConvertedMinimumValue()) And value < GetConvertedMaximumValue()

        Case InputValidationRangeTypeEnum.ExclusiveMinimumInclusiveMaximum
          Return value > GetConvertedMinimumValue() And (value <= GetConvertedMaximumValue())

        Case Else
          Throw New InvalidOperationException("InputValidationRangeTypeEnum not recognized")
      End Select
    End Function
  End Class
End Namespace
