' Defines a generic rule that passes when a named property of the validated object is strictly
' below a bound, plus four subclasses that fix the bound's type. Two of them use a bound of zero
' to require negative numbers, and two take the bound from the caller. The base constructor is
' Friend, so code outside the assembly can only create these subclasses. Each check reads the
' property through the GetPropertyValue extension, requires it to be of type T2, and then compares
' both sides after converting them to the value's runtime numeric type.
Imports GARTERO.Extensions

Namespace Validation

    Public Class NegativeIntegerApexValidatioRule(Of T1)
        Inherits LessThanApexValidationRule(Of T1, Integer)

        Sub New(name As String, group As String, message As String, validationType As ApexValidationRuleTypeEnum, propertyName As String)
            ' With a bound of zero the value must be strictly negative, so -1 passes and 0 fails.
            MyBase.New(name, group, message, validationType, propertyName, 0)
        End Sub

    End Class

    Public Class NegativeDoubleApexValidatioRule(Of T1)
        Inherits LessThanApexValidationRule(Of T1, Double)

        Sub New(name As String, group As String, message As String, validationType As ApexValidationRuleTypeEnum, propertyName As String)
            ' The Integer literal 0 widens to a Double bound of 0.0, so -0.5 passes and 0.0 fails.
            MyBase.New(name, group, message, validationType, propertyName, 0)
        End Sub

    End Class


    Public Class IntegerLessThanApexValidationRule(Of T1)
        Inherits LessThanApexValidationRule(Of T1, Integer)

        Sub New(name As String, group As String, message As String, validationType As ApexValidationRuleTypeEnum, propertyName As String, lessThanValue As Integer)
            MyBase.New(name, group, message, validationType, propertyName, lessThanValue)
        End Sub

    End Class

    Public Class DoubleLessThanApexValidationRule(Of T1)
        Inherits LessThanApexValidationRule(Of T1, Double)

        Sub New(name As String, group As String, message As String, validationType As ApexValidationRuleTypeEnum, propertyName As String, lessThanValue As Double)
            MyBase.New(name, group, message, validationType, propertyName, lessThanValue)
        End Sub

    End Class


    Public MustInherit Class LessThanApexValidationRule(Of T1, T2)
        Inherits ApexValidationRule(Of T1)

        ''' <summary>
        ''' The lambda reads this when it runs, so changing it after construction affects later
        ''' checks.
        ''' </summary>
        Public Property LessThanValue As T2

        Friend Sub New(name As String, group As String, message As String, validationType As ApexValidationRuleTypeEnum, propertyName As String, lessThanValue As T2)

            Me.Name = name
            Me.Group = group
            Me.Message = message
            Me.ValidationType = validationType
            Me.PropertyName = propertyName
            Me.LessThanValue = lessThanValue

            SetUpFunction()

        End Sub

        Private Sub SetUpFunction()

            Me.ValidationFunction = Function(x, y)

                                      Dim val = x.GetPropertyValue(Me.PropertyName)

                                      ' The boxed value must be of type T2, so a property value of
                                      ' Nothing also takes this branch and throws rather than
                                      ' failing validation.
                                      If TypeOf (val) IsNot T2 Then
                                        Throw New InvalidOperationException(String.Format("LessThanApexValidationRule(Of T1, T2).New: Property '{0}' on class '{1}' is of the wrong type",
                                                                                          PropertyName, x.GetType.FullName))
                                      End If

                                      ' The branch follows the runtime type, and since the value
                                      ' already matched T2, only T2's branch can run. A T2 outside
                                      ' these six numeric types reaches NotImplementedException.
                                      ' For example, with T2 Integer, a bound of 0 and a value of
                                      ' -3, Convert.ToInt32 gives -3 < 0 and the rule passes.
                                      Dim tp As Type = val.GetType

                                      If tp Is GetType(Int16) Then
                                        Return Convert.ToInt16(val) < Convert.ToInt16(LessThanValue)

                                      ElseIf tp Is GetType(Integer) Then
                                        Return Convert.ToInt32(val) < Convert.ToInt32(LessThanValue)

                                      ElseIf tp Is GetType(Int64) Then
                                        Return Convert.ToInt64(val) < Convert.ToInt64(LessThanValue)

                                      ElseIf tp Is GetType(Double) Then
                                        Return Convert.ToDouble(val) < Convert.ToDouble(LessThanValue)

                                      ElseIf tp Is GetType(Decimal) Then
                                        Return Convert.ToDecimal(val) < Convert.ToDecimal(LessThanValue)

                                      ElseIf tp Is GetType(Single) Then
                                        Return Convert.ToSingle(val) < Convert.ToSingle(LessThanValue)

                                      Else
                                        Throw New NotImplementedException(String.Format("LessThanApexValidationRule(Of T1, T2).New: The type '{2}' on property '{0}' on class '{1}' is not implemented ",
                                                                                         PropertyName, x.GetType.FullName, val.GetType.FullName))
                                      End If

                                    End Function

        End Sub

    End Class


End Namespace
