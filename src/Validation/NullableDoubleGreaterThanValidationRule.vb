Namespace Validation

    ''' <summary>
    ''' Class used to define a validation rule requiring a value to be greater than a minimum. 
    ''' </summary>
    ''' <remarks>
    ''' You can set the minimum value using the Value property. You can also specify whether the boundary value is allowed by 
    ''' setting the AllowEquals property either to true or false.
    ''' The minimum value can be modified at run time using the IInputValidationSource. In that case the initial settings defined
    ''' in the validation rule will be overridden by those in the data source.
    ''' </remarks>
    Public Class NullableDoubleGreaterThanValidationRule
        Inherits BaseGreaterThanValidationRule(Of Nullable(Of Double))

        ''' <summary>
        ''' Creates a new instance of NullableDoubleGreaterThanValidationRule using the default options.
        ''' </summary>
        ''' <remarks>This validation rule object will be used by a validation attribute and involve a start-up cost.</remarks>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Creates a new instance of NullableDoubleGreaterThanValidationRule using the default options with a given minimum value. 
        ''' </summary>
        ''' <param name="value">The minimum value</param>
        ''' <remarks>This validation rule object will be used by a validation attribute and involve a start-up cost.</remarks>
        Public Sub New(value As Double)
            MyBase.New(New Nullable(Of Double)(value))
        End Sub

        ''' <summary>
        ''' Creates a new instance of NullableDoubleGreaterThanValidationRule using the default options with a given minimum value
        ''' and with a given setting for whether the value is inclusive or exclusive. 
        ''' </summary>
        ''' <param name="value">The minimum value</param>
        ''' <param name="allowEqualTo">May the value equal the minimum value? True for inclusive, false for exclusive.</param>
        ''' <remarks>This validation rule object will be used by a validation attribute and involve a start-up cost.</remarks>
        Public Sub New(value As Double, allowEqualTo As Boolean)
            MyBase.New(New Nullable(Of Double)(value), allowEqualTo)
        End Sub

        ''' <summary>
        ''' Returns the value as a correctly converted value.
        ''' </summary>
        ''' <returns>The converted value to which the Value property has been set.</returns>
        ''' <remarks>When requested by the validation engine, this method is responsible for handling the conversion
        ''' of base units into the expected display units if the appropriate ValueConversionFactor has been defined.</remarks>
        Protected Overrides Function GetConvertedValue() As Double?
            ' An unset Value yields Nothing, and CheckValue then reads .Value from it. That throws
            ' InvalidOperationException for any input that is not Nothing, so Value must be set
            ' before such input is checked.
            If Not Me.Value.HasValue Then
                Return Nothing
            ElseIf Not Me.ValueConversionFactor.HasValue Then
                Return Me.Value
            ElseIf Me.ValueConversionFactor = 1 Then
                Return Me.Value
            Else
                ' Unlike the integer range rule, the result is not rounded: a Value of 500 with a
                ' factor of 1000 gives 0.5. A factor of 0 gives infinity, or NaN for a Value of 0,
                ' rather than an exception.
                Return Me.Value / Me.ValueConversionFactor.Value
            End If
        End Function

        ''' <summary>
        ''' Checks the value against the lower bound.
        ''' </summary>
        ''' <param name="value">The value to be checked</param>
        ''' <returns>True if the value is greater than the lower bound.</returns>
        ''' <remarks>This method is called from the validation engine each time the property is modified.</remarks>
        Protected Overrides Function CheckValue(value As Double?) As Boolean
            ' A missing value passes, so an empty field is accepted; a separate rule must demand a
            ' value.
            If Not value.HasValue Then
                Return True
            ElseIf AllowEquals Then
                Return value.Value >= Me.GetConvertedValue.Value
            Else
                Return value.Value > Me.GetConvertedValue.Value
            End If
        End Function

    End Class

End Namespace
