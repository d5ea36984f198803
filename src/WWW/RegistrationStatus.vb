' Names the registration states, from first run and demo states to expiry, a changed hash code,
' and a registered copy that needs an edition choice.
Namespace WWW
Public Enum RegistrationStatus
    FirstTime
    DemoInstalled
    DemoExpired
    FullVersionExpired
    HashCodeChanged
    FullyRegisteredButNeedsEditionChoiceMenu
End Enum
End Namespace
