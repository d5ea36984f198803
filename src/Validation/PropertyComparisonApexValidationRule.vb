Imports GARTERO.Extensions

Namespace Validation

    ''' <summary>
    ''' Compares the value of the property named by PropertyName with the value of the property
    ''' named by PropertyNameToCompare. Both values must be of the same comparable type.
    ''' </summary>
    Public Class PropertyComparisonApexValidationRule
        Inherits ApexValidationRule(Of Object)

        Public Property ComparisonType As ComparisonApexValidationRuleTypes

        Public Property PropertyNameToCompare As String

        Public Sub New()
            ' The names and ComparisonType are read when the function runs.
            Me.ValidationFunction = Function(x, y)
                                        Dim result As Integer = Comparer.Default.Compare(ObjectExtensions.GetPropertyValue(x, Me.PropertyName),
                                                                                         ObjectExtensions.GetPropertyValue(x, Me.PropertyNameToCompare))
                                        Select Case Me.ComparisonType
                                            Case ComparisonApexValidationRuleTypes.Equal
                                                Return result = 0
                                            Case ComparisonApexValidationRuleTypes.LessThan
                                                Return result < 0
                                            Case ComparisonApexValidationRuleTypes.LessThanOrEqual
                                                Return result <= 0
                                            Case ComparisonApexValidationRuleTypes.GreaterThan
                                                Return result > 0
                                            Case ComparisonApexValidationRuleTypes.GreaterThanOrEqual
                                                Return result >= 0
                                            Case Else
                                                Return result <> 0
                                        End Select
                                    End Function
        End Sub

    End Class

End Namespace
