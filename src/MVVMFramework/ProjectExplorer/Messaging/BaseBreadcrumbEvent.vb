' Bus messages that carry a tree node of any type. The show and hide variants add nothing beyond
' their type, so subscribers choose how to react by the message type they subscribe to.
Namespace MVVMFramework.ProjectExplorer.Messaging

    Public MustInherit Class BaseBreadcrumbEvent(Of T)
        Inherits GARTERO.Messaging.Message

        Property Node As T

        Public Sub New(ByVal node As T)
            Me.Node = node
        End Sub
    End Class

    Public Class ShowBreadcrumbEvent(Of T)
        Inherits BaseBreadcrumbEvent(Of T)

        Public Sub New(ByVal node As T)
            MyBase.New(node)
        End Sub
    End Class

    Public Class HideBreadcrumbEvent(Of T)
        Inherits BaseBreadcrumbEvent(Of T)

        Public Sub New(ByVal node As T)
            MyBase.New(node)
        End Sub
    End Class

End Namespace
