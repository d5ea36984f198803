' Declares an object that subscribes and unsubscribes itself and reports whether it has
' subscribed.
Namespace Messaging
    Public Interface IMessageSubscriber
        ReadOnly Property HasSubscribed As Boolean
        Sub Subscribe()
        Sub Unsubscribe()
    End Interface
End Namespace
