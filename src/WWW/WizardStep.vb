' Names the wizard pages in declared order, so their numeric values run from 0 for WelcomeStep to
' 3 for SecretsStep.
Namespace WWW
Public Enum WizardStep
    WelcomeStep
    UserDetailsStep
    EULAStep
    SecretsStep
End Enum
End Namespace
