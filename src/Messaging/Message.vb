Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Namespace Messaging
    ''' <summary>
    ''' Base for everything sent over the message bus. The bus records a failing handler's error on
    ''' the message itself, so handlers later in the same Publish can see HasError.
    ''' </summary>
    Public MustInherit Class Message

        Protected Sub New()
        End Sub

        ''' <summary>
        ''' If true, redirects any exception bound for the <see cref="MessageBox.Show()"/>
        ''' window to the attached log file. Not surpressing this message is a great
        ''' way to annoy your users when you're debugging. But please, SUPRESS
        ''' THESE MESSAGES IN RELEASE CANDIDATE BUILDS!!!
        ''' </summary>
        Public Property SuppressMessageBusErrorMessage As Boolean

        ''' <summary>
        ''' Indicates if an error message has been attached to this message.
        ''' </summary>
        Private _HasError As Boolean = False
        Public ReadOnly Property HasError As Boolean
            Get
                Return _HasError
            End Get
        End Property

        ''' <summary>
        ''' A general message intended for an end user to view.
        ''' </summary>
        Private _ErrorMessage As String
        Public ReadOnly Property ErrorMessage As String
            Get
                Return _ErrorMessage
            End Get
        End Property

        ''' <summary>
        ''' Exception object containing more detailed information about what
        ''' happened during this message.
        ''' </summary>
        Private _Exception As Exception
        Public ReadOnly Property Exception As Exception
            Get
                Return _Exception
            End Get
        End Property

        ''' <summary>
        ''' Set an error on this message.
        ''' 
        ''' <code>
        ''' if HasError then
        '''     ' IMPORTANT: The ErrorMessage is designed as a message that can be shown in the GUI. So
        '''     ' don't expose any details that couldn't be shown to an end user. Expose details in the 
        '''     ' Exception object. 
        '''     Global.GARTERO.Applications.CoreApplicationServices.Shell.MessageBus.Publish(Of StatusMessage)( _
        '''         New StatusMessage(ErrorMessage, ex))
        ''' End If
        ''' </code>
        ''' </summary>    
        Public Sub SetError(errorMessage As String, ex As Exception)
            ' A call with neither text nor exception is ignored and leaves any earlier error in
            ' place. Otherwise each call overwrites the last one, so after several failing
            ' handlers only the final error remains.
            If String.IsNullOrWhiteSpace(errorMessage) AndAlso ex Is Nothing Then
                Return
            End If

            _HasError = True
            _ErrorMessage = errorMessage
            _Exception = ex
        End Sub

        ''' <summary>
        ''' Clear error on this message
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ClearError()
            _HasError = False
            _ErrorMessage = Nothing
            _Exception = Nothing
        End Sub

    End Class
End Namespace
