' Declares an input check that turns a value into an InputValidationResult, builds an error result
' from a fallback message, and can be flagged as a warning. It also carries an optional conversion
' factor and takes a data context and a parameter through setters.
Imports System.Windows.Controls

Namespace Validation
Public Interface IInputValidationRule

    Function Validate(value As Object) As InputValidationResult

    Function GetErrorResult(fallbackErrorMessage As String) As InputValidationResult

    Property IsWarning As Boolean
    Property ErrorMessage As String
    Property ValueConversionFactor As Double?

    Sub SetDataContext(value As Object)
    Sub SetParameter(value As Object)

End Interface
End Namespace
