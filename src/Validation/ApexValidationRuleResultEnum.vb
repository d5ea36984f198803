' Names a validation rule outcome; Unknown comes first, so it is the default value 0.
Namespace Validation
Public Enum ApexValidationRuleResultEnum

  Unknown
  Successful
  [Error]
  Warning
  PassThroughFailed

End Enum
End Namespace
