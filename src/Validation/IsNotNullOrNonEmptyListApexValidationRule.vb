' Builds a rule that uses reflection to look up the property named by PropertyName on the
' validated object, and passes only when its value is an IList holding at least one item. A value
' of Nothing fails quietly, while a missing property or a value that is not an IList throws
' instead.
Namespace Validation

  Public Class IsNotNullOrNonEmptyListApexValidationRule(Of T)
    Inherits ApexValidationRule(Of T)

    Public Sub New()

      SetUpFunction()

    End Sub

    Public Sub New(name As String, group As String, message As String, validationType As ApexValidationRuleTypeEnum, propertyName As String)

      Me.Name = name
      Me.Group = group
      Me.Message = message
      Me.ValidationType = validationType
      Me.PropertyName = propertyName

      SetUpFunction()

    End Sub


    Private Sub SetUpFunction()

      ' Installed by both constructors; PropertyName is read each time the lambda runs, so a rule
      ' built with the parameterless constructor works once PropertyName is set.
      Me.ValidationFunction = Function(x, y)

                                Dim prop = x.GetType.GetProperty(Me.PropertyName)

                                If prop Is Nothing Then
                                  Throw New NullReferenceException(String.Format("IsNotNullOrNonEmptyListApexValidationRule(Of T).New: Cannot find property '{0}' on class '{1}'", Me.PropertyName, x.GetType.FullName))
                                End If

                                Dim val = prop.GetValue(x)

                                If val Is Nothing Then
                                  Return False
                                ElseIf TypeOf (val) IsNot System.Collections.IList Then
                                  Throw New InvalidOperationException(String.Format("IsNotNullOrNonEmptyListApexValidationRule(Of T).New: Property '{0}' on class '{1}' does not implement IList", Me.PropertyName, x.GetType.FullName))
                                Else
                                  ' For example, an empty List(Of String) fails and a list with
                                  ' one item passes; an array also counts, since arrays implement
                                  ' IList.
                                  Return DirectCast(val, System.Collections.IList).Count > 0
                                End If

                              End Function

    End Sub

  End Class

End Namespace
