' Rule over any object that passes when a named property holds a value its enumeration type
' defines. Both constructors install the check through SetUpFunction, and the full constructor
' fills in name, group, message, type, property name and AllowNulls first. The property is looked
' up by reflection on the object's runtime type at every call, so one rule serves any class that
' exposes that property name.
Imports System.Reflection

Namespace Validation
  Public Class EnumNotValidApexValidationRule
    Inherits ApexValidationRule(Of Object)

    Public Sub New()
      SetUpFunction()
    End Sub

    Public Sub New(name As String, group As String, message As String, validationType As ApexValidationRuleTypeEnum, propertyName As String, allowNulls As Boolean)
      Me.Name = name
      Me.Group = group
      Me.Message = message
      Me.ValidationType = validationType
      Me.PropertyName = propertyName
      Me.AllowNulls = allowNulls

      ' Set the function call here based on the property name
      SetUpFunction()
    End Sub

    Private Sub SetUpFunction()
      ValidationFunction = Function(x, y)
                             ' A missing property throws NullReferenceException naming the
                             ' property and the object's runtime class, rather than returning
                             ' False.
                             Dim propInfo As PropertyInfo = x.GetType.GetProperty(PropertyName)
                             If propInfo Is Nothing Then
                               Throw New NullReferenceException(
                                               String.Format("EnumNotValidationApexValidationRule(Of T).New: Cannot find property '{0}' on class '{1}'",
                                                             PropertyName, x.GetType().FullName))
                             End If

                             Dim value As Object = propInfo.GetValue(x, Nothing)   ' Get the property's value

                             ' A null property value skips the enumeration check, and the result
                             ' is whatever AllowNulls holds, which is False by default.
                             If value Is Nothing Then Return AllowNulls

                             ' Check whether the property is an enumeration
                             Dim propertyType As Type = value.GetType()
                             If TypeOf value IsNot System.Enum Then
                               Throw New InvalidOperationException(
                                               String.Format("EnumNotValidationApexValidationRule(Of T).New: Property '{0}' on class '{1}' is not an enumeration",
                                                             PropertyName, x.GetType().FullName))
                             End If

                             ' IsEnumDefined is True only for values that match a declared member.
                             ' For example, an enum with members 0 and 1 that holds a value cast
                             ' from 2 returns False.
                             If propertyType.IsEnumDefined(value) Then
                               Return True
                             Else
                               Return False
                             End If
                           End Function
    End Sub

    ''' <summary>
    ''' Sets a flag indicating whether any null values allowed - default is False
    ''' </summary>
    Public Property AllowNulls As Boolean = False

  End Class
End Namespace
