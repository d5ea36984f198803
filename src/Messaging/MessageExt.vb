Namespace Messaging
    ''' <summary>
    ''' Base message for use with Message Bus system.
    ''' </summary>
    Public MustInherit Class MessageExt
        Inherits Message

        ''' <summary>
        ''' This allows you to signal to other messages handlers
        ''' that a message has been cancelled. It is up to the
        ''' logic of the handler to handle this bit appropriately.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Cancel() As Boolean

        ''' <summary>
        ''' Sender of the message.
        ''' </summary>
        ''' <remarks></remarks>
        Private _Sender As Object
        ''' <summary>
        ''' The bus never sets or reads Sender; publishers fill it in.
        ''' </summary>
        Public Property Sender() As Object
            Get
                Return _Sender
            End Get
            Set(ByVal value As Object)
                _Sender = value
            End Set
        End Property

        ''' <summary>
        ''' The bus ignores Cancel and calls every handler anyway, so each handler must check it
        ''' itself.
        ''' </summary>
        Protected Sub New()
            MyBase.New()

            Cancel = False
        End Sub
    End Class

End Namespace
