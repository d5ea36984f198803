Imports GARTERO.Messaging

Namespace Validation
    ''' <summary>
    ''' Published on the message bus when a validation service has run over a data context.
    ''' </summary>
    Public Class ValidationCompleteEvent(Of T)
        Inherits Message

        Public Property DataContext As T

        Public Property HasErrors As Boolean

        Public Property HasWarnings As Boolean

        Public Property ValidationService As IApexValidationService(Of T)
    End Class
End Namespace
