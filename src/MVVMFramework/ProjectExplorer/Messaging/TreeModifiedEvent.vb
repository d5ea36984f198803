Imports GARTERO.Data
Imports GARTERO.Messaging

Namespace MVVMFramework.ProjectExplorer.Messaging

    ''' <summary>
    ''' Matched against the Id of the child item's parent. That node rebuilds all of its
    ''' children from its Tag.
    ''' </summary>
    Public Class TreeModifiedEvent(Of T As IHierarchy(Of T))
        Inherits MessageExt

        Public Sub New(ByVal childItem As T)
            Me.New(Nothing, childItem)
        End Sub

        Public Sub New(ByVal sender As Object, ByVal childItem As T)
            MyBase.New()
            Me.Sender = sender
            ' Unlike the other tree events, Nothing is rejected here, because the handlers read
            ' ChildItem.Id without checking it.
            If childItem Is Nothing Then
                Throw New ArgumentNullException(NameOf(childItem))
            Else
                Me.ChildItem = childItem
            End If
        End Sub

        ''' <summary>
        '''     This isn't the node that's been modified, it's the child item which
        '''     triggered the event...... it's most likely that a child has been added/removed
        '''     from the parent node. Therefore we're we can responsd to this event and update
        '''     the parent node's child list.
        ''' </summary>
        Property ChildItem() As T

    End Class

End Namespace
