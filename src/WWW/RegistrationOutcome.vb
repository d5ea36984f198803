' Names a registration result; Cancelled is its only value.
Namespace WWW
Public Enum RegistrationOutcome
    Cancelled
End Enum
End Namespace
