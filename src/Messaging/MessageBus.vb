Imports System.Text
Imports System.Windows.Forms

Namespace Messaging
    ''' <summary>
    ''' Controls the Publish and Subscription to events. MessageBus
    ''' allows client objects to register with the MessageBus so they
    ''' can do a Subscribe for the event they want to listen for. In
    ''' addition, client objects will call the MessagBus to Publish
    ''' an event.
    ''' </summary>
    Public NotInheritable Class MessageBus
        Implements IMessageBus

        ''' <summary>
        ''' Stays Nothing if no log manager existed at construction; every use checks for that.
        ''' </summary>
        Private _logger As Logging.ILogger

        ''' <summary>
        ''' key: Type, value: List of handlers.
        ''' </summary>
        ''' <remarks></remarks>
        Private _subscribers As New Dictionary(Of Type, List(Of Object))

        ''' <summary>
        ''' Publish instance of <see cref="Message"/>.
        ''' </summary>
        ''' <typeparam name="TMessage"></typeparam>
        ''' <param name="message"></param>
        Public Sub Publish(Of TMessage As Message)(ByVal message As TMessage) Implements IMessageBus.Publish

            ' Handlers are keyed by the generic TMessage, not the runtime type. Publish(Of
            ' Message)(x) for a derived x reaches only handlers subscribed for Message, and
            ' subscribers to a base type never see derived messages.
            ' The list is fetched under the dictionary lock, which Subscribe and Unsubscribe hold,
            ' so a last handler unsubscribing on another thread cannot remove it in between.
            Dim subscribed As List(Of Object) = Nothing
            SyncLock _subscribers
                _subscribers.TryGetValue(GetType(TMessage), subscribed)
            End SyncLock
            If subscribed IsNot Nothing Then
                ' Dispatch runs over a copy, so a handler that subscribes or unsubscribes during
                ' Publish does not invalidate the enumeration. The copy is taken under the list's
                ' own lock, which Subscribe and Unsubscribe hold while they change it.
                Dim handlers As List(Of Object)
                SyncLock subscribed
                    handlers = subscribed.ToList()
                End SyncLock
                ' Handlers run in subscription order on the publishing thread, and one that
                ' throws does not stop the rest.
                For Each handler As Action(Of TMessage) In handlers
                    Try
                        'Invoke delegate
                        handler.Invoke(message)
                    Catch ex As Exception
                        Dim errorMessage As String = String.Format("Error during message: {0}, Error: {1}", message.ToString(), ex.Message)

                        message.SetError(errorMessage, ex)
                        If _logger IsNot Nothing Then
                            _logger.ErrorException(message.ErrorMessage, ex)
                        End If

                        ' SuppressMessageBusErrorMessage only skips the dialog; the error is
                        ' logged either way. MessageBox.Show is modal and blocks the
                        ' publishing thread until dismissed.
                        If message.SuppressMessageBusErrorMessage = False Then
                            'display immediately
                            MessageBox.Show(errorMessage)
                        End If

                    End Try
                Next
            End If
        End Sub

        Public Sub Subscribe(Of TMessage As Message)(ByVal handler As Action(Of TMessage)) Implements IMessageBus.Subscribe
            ' Subscribing the same delegate twice makes it run twice per Publish.
            SyncLock _subscribers
                If _subscribers.ContainsKey(GetType(TMessage)) Then
                    Dim handlers = _subscribers(GetType(TMessage))
                    SyncLock handlers
                        'Add Handler
                        handlers.Add(handler)
                    End SyncLock
                Else
                    Dim handlers As New List(Of Object) From {
                        handler
                    }

                    _subscribers(GetType(TMessage)) = handlers
                End If
            End SyncLock
        End Sub

#Region "Unsubscribe releases the handler from the dictionary."
        ''' <summary>
        ''' The client object will call Unsubscribe for the event they
        ''' want to relase. If there are no more clients listening for
        ''' the object, the object will be removed from the list.
        ''' </summary>
        Public Sub Unsubscribe(Of TMessage As Message)(ByVal handler As Action(Of TMessage)) Implements IMessageBus.Unsubscribe
            ' Removal needs an equal delegate, with the same method and target, so a separately
            ' written lambda does not match. An unknown handler or type is ignored, and Remove
            ' takes out one occurrence. The type key is dropped with its last handler, so a later
            ' Subscribe starts a new list.
            SyncLock _subscribers
                If _subscribers.ContainsKey(GetType(TMessage)) Then
                    Dim handlers = _subscribers(GetType(TMessage))
                    SyncLock handlers
                        'Remove Handler
                        handlers.Remove(handler)
                        If handlers.Count = 0 Then
                            'Remove Type
                            _subscribers.Remove(GetType(TMessage))
                        End If
                    End SyncLock
                End If
            End SyncLock
        End Sub
#End Region


        ''' <summary>
        ''' "Total Message Count" is the number of message types that have subscribers. Output goes
        ''' only to the logger, so nothing appears without one.
        ''' </summary>
        Public Sub Debug() Implements IMessageBus.Debug
            Dim sb As New StringBuilder

            sb.AppendLine()
            sb.AppendLine(String.Format("################################################"))
            sb.AppendLine(String.Format("DEBUG MessageBus HashCode: {0}", GetHashCode()))
            sb.AppendLine(String.Format("Total Message Count: {0}", _subscribers.Count))

            Dim subscriberCount As Integer = _subscribers.Sum(Function(entry) entry.Value.Count)

            sb.AppendLine(String.Format("Total Subscriber Count: {0}", subscriberCount))
            For Each kvp In From x In _subscribers
                                Order By x.Key.FullName
                sb.AppendLine(kvp.Key.FullName & ", " & CStr(kvp.Value.Count))
            Next

            sb.AppendLine(String.Format("################################################"))

            If _logger IsNot Nothing Then
                _logger.Debug(sb.ToString())
            End If
        End Sub

        ''' <summary>
        ''' The logger is fetched once here, so a log manager set up later is not picked up.
        ''' </summary>
        Sub New()
            If CoreApplicationServices.LogManager IsNot Nothing Then
                _logger = CoreApplicationServices.LogManager.GetLogger()
            End If

            If _logger IsNot Nothing Then
                _logger.Debug("MessageBus starting up...")
            End If

        End Sub

    End Class
End Namespace
