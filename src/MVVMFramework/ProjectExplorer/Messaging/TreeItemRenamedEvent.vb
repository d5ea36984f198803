' Bus message for a renamed hierarchy item, with an optional sender. The node whose Id equals the
' item's Id copies the item's Name.
Imports GARTERO.Data
Imports GARTERO.Messaging

Namespace MVVMFramework.ProjectExplorer.Messaging

    Public Class TreeItemRenamedEvent(Of T As IHierarchy(Of T))
        Inherits MessageExt

        Public Sub New(ByVal item As T)
            Me.New(Nothing, item)
        End Sub

        Public Sub New(ByVal sender As Object, ByVal item As T)
            MyBase.New()
            Me.Sender = sender
            Me.Item = item
        End Sub

        Property Item As T

    End Class

End Namespace
