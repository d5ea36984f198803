' Nameless node holding only a product group code; Node treats children under it as top-level.
Namespace MVVMFramework.ProjectExplorer

    Public Class VirtualNode
        Inherits Node

        Public Sub New(ByVal productGroupCode As String)
            Me.ProductGroupCode = productGroupCode
        End Sub

    End Class

End Namespace
