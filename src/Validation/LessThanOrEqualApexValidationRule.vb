' Same structure as the strict less-than rules, but the bound is inclusive: a generic base
' compares a named property with LessThanOrEqualValue, and two subclasses fix the bound's type to
' Integer or Double. The base constructor is Friend, so code outside the assembly can only create
' these subclasses. The property is read through the GetPropertyValue extension, must be of the
' bound's type, and is compared after both sides are converted to that runtime type.
Imports GARTERO.Extensions

Namespace Validation

  Public Class IntegerLessThanOrEqualApexValidationRule(Of T1)
    Inherits LessThanOrEqualApexValidationRule(Of T1, Integer)

    Sub New(name As String, group As String, message As String, validationType As ApexValidationRuleTypeEnum, propertyName As String, lessThanOrEqualValue As Integer)
      MyBase.New(name, group, message, validationType, propertyName, lessThanOrEqualValue)
    End Sub

  End Class

  Public Class DoubleLessThanOrEqualApexValidationRule(Of T1)
    Inherits LessThanOrEqualApexValidationRule(Of T1, Double)

    Sub New(name As String, group As String, message As String, validationType As ApexValidationRuleTypeEnum, propertyName As String, lessThanOrEqualValue As Double)
      MyBase.New(name, group, message, validationType, propertyName, lessThanOrEqualValue)
    End Sub

  End Class


  Public MustInherit Class LessThanOrEqualApexValidationRule(Of T1, T2)
    Inherits ApexValidationRule(Of T1)

    Public Property LessThanOrEqualValue As T2

    Friend Sub New(name As String, group As String, message As String, validationType As ApexValidationRuleTypeEnum, propertyName As String, lessThanOrEqualValue As T2)

      Me.Name = name
      Me.Group = group
      Me.Message = message
      Me.ValidationType = validationType
      Me.PropertyName = propertyName
      Me.LessThanOrEqualValue = lessThanOrEqualValue

      ' The lambda reads PropertyName and LessThanOrEqualValue only when it runs, so setting them
      ' after construction changes later checks.
      SetUpFunction()

    End Sub

    Private Sub SetUpFunction()

      Me.ValidationFunction = Function(x, y)

                                Dim val = x.GetPropertyValue(Me.PropertyName)

                                ' A property value of Nothing, or one of another type such as an
                                ' Int64 under an Integer bound, throws instead of failing
                                ' validation.
                                If TypeOf (val) IsNot T2 Then
                                  Throw New InvalidOperationException(String.Format("LessThanOrEqualApexValidationRule(Of T1, T2).New: Property '{0}' on class '{1}' is of the wrong type",
                                                                                    PropertyName, x.GetType.FullName))
                                End If

                                Dim tp As Type = val.GetType

                                If tp Is GetType(Int16) Then
                                  Return Convert.ToInt16(val) <= Convert.ToInt16(LessThanOrEqualValue)

                                ElseIf tp Is GetType(Integer) Then
                                  ' Boundary example with a bound of 10: a value of 10 passes and
                                  ' 11 fails.
                                  Return Convert.ToInt32(val) <= Convert.ToInt32(LessThanOrEqualValue)

                                ElseIf tp Is GetType(Int64) Then
                                  Return Convert.ToInt64(val) <= Convert.ToInt64(LessThanOrEqualValue)

                                ElseIf tp Is GetType(Double) Then
                                  ' A NaN value is never less than or equal to any bound, so a NaN
                                  ' property value fails.
                                  Return Convert.ToDouble(val) <= Convert.ToDouble(LessThanOrEqualValue)

                                ElseIf tp Is GetType(Decimal) Then
                                  Return Convert.ToDecimal(val) <= Convert.ToDecimal(LessThanOrEqualValue)

                                ElseIf tp Is GetType(Single) Then
                                  Return Convert.ToSingle(val) <= Convert.ToSingle(LessThanOrEqualValue)

                                Else
                                  ' Reached when the value's runtime type is none of the six
                                  ' numeric types handled above, for example a Byte value under a
                                  ' Byte bound.
                                  Throw New NotImplementedException(String.Format("LessThanOrEqualApexValidationRule(Of T1, T2).New: The type '{2}' on property '{0}' on class '{1}' is not implemented ",
                                                                                   PropertyName, x.GetType.FullName, val.GetType.FullName))
                                End If

                              End Function

    End Sub

  End Class

End Namespace
