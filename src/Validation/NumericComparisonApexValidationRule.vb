Imports GARTERO.Extensions

Namespace Validation

    ''' <summary>
    ''' The property value must be exactly a Double; an Integer property makes the comparison throw.
    ''' </summary>
    Public Class DoubleComparisonApexValidationRule
        Inherits NumericComparisonApexValidationRule(Of Double)

        Public Sub New()
            MyBase.New()
        End Sub

    End Class

    Public Class IntegerComparisonApexValidationRule
        Inherits NumericComparisonApexValidationRule(Of Integer)

        Public Sub New()
            MyBase.New()
        End Sub

    End Class


    ''' <summary>
    ''' The rule validates any object; T is only the type of ValueToCompare.
    ''' </summary>
    Public MustInherit Class NumericComparisonApexValidationRule(Of T)
        Inherits ApexValidationRule(Of Object)


        ''' <summary>
        ''' Gets or sets a value indicating whether the datum is equal to, less than, greater than, less than or equal to, or greater than or equal to,
        ''' the value.
        ''' </summary>
        ''' <value>
        ''' One of the values of <see cref="ComparisonApexValidationRuleTypes" />, indicating whether the value of the property specified by the
        ''' <see cref="PropertyName" /> is equal to, less than, greater than, less than or equal to, or greater than or equal to the value specified by <see cref="ValueToCompare" />.
        ''' </value>
        Public Property ComparisonType As ComparisonApexValidationRuleTypes

        ''' <summary>
        ''' Gets or sets the value to be compared against the property value specificed in <see cref="PropertyName"/>.
        ''' </summary>
        ''' <value>
        ''' The value to which the validation rule compares the object property value. 
        ''' </value>
        Public Property ValueToCompare As T


        Public Sub New()
            ' PropertyName, ValueToCompare and ComparisonType are read when the function runs, so
            ' they must be set before the first validation.
            SetUpFunction()
        End Sub


        Public Sub New(name As String, group As String, message As String, validationType As ApexValidationRuleTypeEnum, propertyName As String,
                       valueToCompare As T, comparisonType As ComparisonApexValidationRuleTypes)
            Me.Name = name
            Me.Group = group
            Me.Message = message
            Me.ValidationType = validationType
            Me.PropertyName = propertyName
            Me.ValueToCompare = valueToCompare
            Me.ComparisonType = comparisonType
            SetUpFunction()
        End Sub


        Private Sub SetUpFunction()

            Me.ValidationFunction = Function(x, y)
                                        ' Expression.Constant takes the runtime type of each
                                        ' value, so both must be the same numeric type. Nothing
                                        ' becomes an Object constant, and comparing it with a
                                        ' number throws InvalidOperationException.
                                        Dim dataP = ObjectExtensions.GetPropertyValue(x, Me.PropertyName)
                                        Dim expr As Expressions.Expression = Nothing

                                        ' A ComparisonType outside these six cases leaves expr as
                                        ' Nothing, and Expression.Lambda then throws
                                        ' ArgumentNullException.
                                        Select Case Me.ComparisonType
                                            Case ComparisonApexValidationRuleTypes.Equal
                                                ' Numbers are compared by value, so NaN is never
                                                ' Equal to NaN.
                                                expr = Expressions.Expression.Equal(Expressions.Expression.Constant(dataP), Expressions.Expression.Constant(Me.ValueToCompare))
                                            Case ComparisonApexValidationRuleTypes.LessThan
                                                expr = Expressions.Expression.LessThan(Expressions.Expression.Constant(dataP), Expressions.Expression.Constant(Me.ValueToCompare))
                                            Case ComparisonApexValidationRuleTypes.LessThanOrEqual
                                                expr = Expressions.Expression.LessThanOrEqual(Expressions.Expression.Constant(dataP), Expressions.Expression.Constant(Me.ValueToCompare))
                                            Case ComparisonApexValidationRuleTypes.GreaterThan
                                                expr = Expressions.Expression.GreaterThan(Expressions.Expression.Constant(dataP), Expressions.Expression.Constant(Me.ValueToCompare))
                                            Case ComparisonApexValidationRuleTypes.GreaterThanOrEqual
                                                expr = Expressions.Expression.GreaterThanOrEqual(Expressions.Expression.Constant(dataP), Expressions.Expression.Constant(Me.ValueToCompare))
                                            Case ComparisonApexValidationRuleTypes.NotEqual
                                                expr = Expressions.Expression.NotEqual(Expressions.Expression.Constant(dataP), Expressions.Expression.Constant(Me.ValueToCompare))
                                        End Select

                                        ' The tree is rebuilt and compiled on every call with the
                                        ' values built in as constants, so each validation pays
                                        ' the compile cost.
                                        Dim lmd As Expressions.Expression(Of Func(Of Boolean)) = Expressions.Expression.Lambda(Of Func(Of Boolean))(expr)
                                        Dim resFunc As Func(Of Boolean) = lmd.Compile()

                                        Return resFunc.Invoke()

                                    End Function

        End Sub

    End Class

End Namespace
