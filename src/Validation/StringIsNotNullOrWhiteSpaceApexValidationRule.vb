Namespace Validation

  ''' <summary>
  ''' Passes when the String property named by PropertyName holds more than white space.
  ''' </summary>
  Public Class StringIsNotNullOrWhiteSpaceApexValidationRule(Of T)
    Inherits ApexValidationRule(Of T)

    Public Sub New()

      ' PropertyName is read when the function runs, so it may be set after this constructor.
      Me.ValidationFunction = Function(x, y)
                                Dim prop As System.Reflection.PropertyInfo = x.GetType.GetProperty(Me.PropertyName)

                                If prop Is Nothing Then
                                  Throw New NullReferenceException(String.Format("StringIsNotNullOrWhiteSpaceApexValidationRule(Of T).New: Cannot find property '{0}' on class '{1}'", Me.PropertyName, x.GetType.FullName))
                                End If

                                Return Not String.IsNullOrWhiteSpace(CType(prop.GetValue(x), String))

                              End Function

    End Sub

  End Class

End Namespace
