Namespace Validation
  ''' <summary>
  ''' Indicates that the input field should ignore input validations
  ''' </summary>
  Public Class IgnoreInputValidationAttribute
    Inherits System.Attribute

  End Class
End Namespace
