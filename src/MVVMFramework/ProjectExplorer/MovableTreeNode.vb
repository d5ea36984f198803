Imports GARTERO.Data
Imports GARTERO.Messaging
Imports GARTERO.MVVMFramework.ProjectExplorer.Messaging
Imports GARTERO.MVVMFramework.Views

Namespace MVVMFramework.ProjectExplorer

    ''' <summary>
    ''' Tree node bound to an IHierarchy item of type T. Once subscribed, it keeps its children in
    ''' step with add, delete, rename and modify messages for T.
    ''' </summary>
    Public MustInherit Class MovableTreeNode(Of T As IHierarchy(Of T))
        Inherits Node
        Implements IMessageSubscriber

        ''' <summary>
        '''     Provides the ability to return a new instance of a derived TreeNode class
        '''     for a given IHierarchy child item instance. This is then used for structural
        '''     updates to the underlying tree. This would most likely be why the overriden
        '''     MovalbleTreeNode class would be declared with a new type parameter. There
        '''     it would most likely (in most Node based classes) need to be of a derived
        '''     type to the parent node.
        ''' </summary>
        Property NewNodeFunction As Func(Of T, INode)

        Public Sub New(ByVal item As T, view As ViewDescription, ByVal ribbonCategoryKey As String, ByVal newNodeFunction As Func(Of T, INode))
            ' item must not be Nothing. Name and Id are copied once here; later names arrive only
            ' through TreeItemRenamedEvent.
            MyBase.New(item.Name, view, item.Id)
            Me.RibbonCategoryKey = ribbonCategoryKey
            Me.NewNodeFunction = newNodeFunction
        End Sub

        Private _hasSubscribed As Boolean = False

        ''' <summary>
        '''     Gets whether or not we've called "GARTERO.Messaging.MessageBus.Subscribe" for this instance.
        ''' </summary>
        Public ReadOnly Property HasSubscribed As Boolean Implements IMessageSubscriber.HasSubscribed
            Get
                Return _hasSubscribed
            End Get
        End Property

        Public Sub Subscribe() Implements IMessageSubscriber.Subscribe
            ' The flag stops a second call from registering the handlers twice. Node calls
            ' Subscribe each time a node is added to a parent's Children.
            If Not HasSubscribed Then
                CoreApplicationServices.MessageBus.Subscribe(Of TreeItemRenamedEvent(Of T))(AddressOf TreeItemRenamedEventHandler)
                CoreApplicationServices.MessageBus.Subscribe(Of TreeItemDeletedEvent(Of T))(AddressOf TreeItemDeletedEventHandler)
                CoreApplicationServices.MessageBus.Subscribe(Of TreeItemAddedEvent(Of T))(AddressOf TreeItemAddedEventHandler)
                CoreApplicationServices.MessageBus.Subscribe(Of TreeModifiedEvent(Of T))(AddressOf TreeModifiedEventHandler)
                _hasSubscribed = True
            End If
        End Sub

        Public Sub Unsubscribe() Implements IMessageSubscriber.Unsubscribe
            ' Skipped when not subscribed, so calls from both RemoveDescendants and Dispose only
            ' act the first time.
            If HasSubscribed Then
                CoreApplicationServices.MessageBus.Unsubscribe(Of TreeItemRenamedEvent(Of T))(AddressOf TreeItemRenamedEventHandler)
                CoreApplicationServices.MessageBus.Unsubscribe(Of TreeItemDeletedEvent(Of T))(AddressOf TreeItemDeletedEventHandler)
                CoreApplicationServices.MessageBus.Unsubscribe(Of TreeItemAddedEvent(Of T))(AddressOf TreeItemAddedEventHandler)
                CoreApplicationServices.MessageBus.Unsubscribe(Of TreeModifiedEvent(Of T))(AddressOf TreeModifiedEventHandler)
                _hasSubscribed = False
            End If
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Base disposal unsubscribes and detaches from the parent before the factory is
            ' dropped.
            MyBase.Dispose(disposing)
            NewNodeFunction = Nothing
        End Sub

        Private Sub TreeItemAddedEventHandler(ByVal e As TreeItemAddedEvent(Of T))
            ' e.Item.Parent must be set before the message is published. Only the node with that
            ' parent's Id reacts.
            If e.Item.Parent.Id = Me.Id Then
                ' NewNodeFunction must not be Nothing here. It is cleared on Dispose, after the
                ' node has unsubscribed.
                Dim newChild = NewNodeFunction.Invoke(e.Item)
                Me.Children.Add(newChild)
                IsExpanded = True
                ' Selecting the new child also publishes a breadcrumb message for it.
                newChild.IsSelected = True
            End If
        End Sub

        Private Sub TreeItemDeletedEventHandler(ByVal e As TreeItemDeletedEvent(Of T))
            If Me.Children.Count > 0 Then
                For Each childNode In Me.Children
                    If childNode.Id = e.Item.Id Then
                        ' Removing raises the collection handler, which disposes the child. The
                        ' loop returns at once, so the modified collection is never enumerated
                        ' again.
                        Me.Children.Remove(childNode)
                        Return
                    End If
                Next
            End If
        End Sub

        Private Sub TreeItemRenamedEventHandler(ByVal e As TreeItemRenamedEvent(Of T))
            If e.Item.Id = Me.Id Then
                Name = e.Item.Name
                Return
            End If
        End Sub

        Private Sub TreeModifiedEventHandler(ByVal e As TreeModifiedEvent(Of T))
            ' Tag must hold this node's T item. Its current Children are the source for the
            ' rebuilt child list. Only the parent of the child item reacts.
            If e.ChildItem.Parent.Id = Me.Id Then
                Dim sw = Stopwatch.StartNew

                ' Old child nodes are unsubscribed and disposed before new ones exist, so no stale
                ' node still answers messages.
                RemoveDescendants()

                sw.Stop()
                sw.Restart()


                For Each item In CType(Me.Tag, T).Children
                    Me.Children.Add(NewNodeFunction.Invoke(item))
                Next

                sw.Stop()
                sw.Restart()

                ' Selects and expands the child whose Id matches the message item, if there is
                ' one.
                For Each childNode In Me.Children
                    If childNode.Id = e.ChildItem.Id Then
                        childNode.IsSelected = True
                        childNode.IsExpanded = True
                        Exit For
                    End If
                Next

                sw.Stop()
            End If
        End Sub

    End Class

End Namespace
