' Builds a rule that uses reflection to look up the property named by PropertyName on the
' validated object, and passes only when that property's value is not Nothing.
Namespace Validation

  Public Class IsNotNullApexValidationRule(Of T)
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

    ''' <summary>
    ''' Both constructors call this. The lambda reads Me.PropertyName only when it runs, so after
    ''' the parameterless constructor PropertyName can still be set. The second lambda argument is
    ''' not used.
    ''' </summary>
    Private Sub SetUpFunction()

      Me.ValidationFunction = Function(x, y)
                                Dim prop As System.Reflection.PropertyInfo = x.GetType.GetProperty(Me.PropertyName)

                                ' An unknown property name throws, naming the property and the
                                ' object's runtime class, instead of failing validation.
                                If prop Is Nothing Then
                                  Throw New NullReferenceException(String.Format("IsNotNullValidationRule(Of T).New: Cannot find property '{0}' on class '{1}'", Me.PropertyName, x.GetType.FullName))
                                End If

                                Return prop.GetValue(x) IsNot Nothing

                              End Function

    End Sub

  End Class

End Namespace
