' Declares a publish and subscribe bus keyed by message type, whose handlers are Action(Of
' TMessage) delegates for types derived from Message.
Namespace Messaging
    Public Interface IMessageBus
        Sub Debug()
        Sub Publish(Of TMessage As Message)(ByVal message As TMessage)
        Sub Subscribe(Of TMessage As Message)(handler As Action(Of TMessage))
        Sub Unsubscribe(Of TMessage As Message)(handler As Action(Of TMessage))
    End Interface
End Namespace
