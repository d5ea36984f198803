' Base for rules that pass when a named numeric property on the validated object is greater than
' or equal to GreaterThanOrEqualValue. The constructor records the settings and then builds
' ValidationFunction, which reads the property through ObjectExtensions.GetPropertyValue each time
' it runs. The constructor is Friend, so only classes in the same assembly can derive from this
' class, and the Double and Integer subclasses close T2.
Imports GARTERO.Extensions

Namespace Validation
  Public MustInherit Class GreaterThanOrEqualApexValidationRule(Of T1, T2)
    Inherits ApexValidationRule(Of T1)

    Friend Sub New(name As String, group As String, message As String, validationType As ApexValidationRuleTypeEnum, propertyName As String, greaterThanOrEqualValue As T2)

      Me.Name = name
      Me.Group = group
      Me.Message = message
      Me.ValidationType = validationType
      Me.PropertyName = propertyName
      Me.GreaterThanOrEqualValue = greaterThanOrEqualValue

      ' Set the function call here based on the property name
      SetUpFunction()
    End Sub

    Private Sub SetUpFunction()
      ValidationFunction = Function(x, y)
                             Dim propValue As Object = ObjectExtensions.GetPropertyValue(x, PropertyName)
                             ' A value whose type is not T2 throws InvalidOperationException. A
                             ' null value also lands here, because TypeOf Nothing Is T2 is False.
                             If TypeOf propValue IsNot T2 Then
                               Throw New InvalidOperationException(
                                               String.Format("GreaterThanOrEqualApexValidationRule(Of T1, T2).New: Property '{0}' on class '{1}' is of the wrong type",
                                                             PropertyName, x.GetType().FullName))
                             End If

                             ' The value's runtime type, already known to be T2, picks the
                             ' conversion for both operands. Example: an Integer limit of 5 with
                             ' property value 5 gives True, and 4 gives False. Any type besides
                             ' the six listed throws NotImplementedException.
                             Select Case propValue.GetType
                               Case GetType(Int16)
                                 Return Convert.ToInt16(propValue) >= Convert.ToInt16(GreaterThanOrEqualValue)
                               Case GetType(Int32)
                                 Return Convert.ToInt32(propValue) >= Convert.ToInt32(GreaterThanOrEqualValue)
                               Case GetType(Int64)
                                 Return Convert.ToInt64(propValue) >= Convert.ToInt64(GreaterThanOrEqualValue)
                               Case GetType(Double)
                                 Return Convert.ToDouble(propValue) >= Convert.ToDouble(GreaterThanOrEqualValue)
                               Case GetType(Decimal)
                                 Return Convert.ToDecimal(propValue) >= Convert.ToDecimal(GreaterThanOrEqualValue)
                               Case GetType(Single)
                                 Return Convert.ToSingle(propValue) >= Convert.ToSingle(GreaterThanOrEqualValue)

                               Case Else
                                 Throw New NotImplementedException(
                                               String.Format("GreaterThanOrEqualApexValidationRule(Of T1, T2).New: The type '{2}' on property '{0}' on class '{1}' is not implemented ",
                                               PropertyName, x.GetType().FullName, propValue.GetType.FullName))
                             End Select
                           End Function
    End Sub

    Public Property GreaterThanOrEqualValue As T2

  End Class
End Namespace
