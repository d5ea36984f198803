' Node over Object whose function for producing child nodes is supplied at construction; no view
' is passed to the base.
Namespace MVVMFramework.ProjectExplorer

    Public Class OnDemandLoadingNode
        Inherits BaseOnDemandLoadingNode(Of Object)

        Public Sub New(ByVal name As String, ByVal func As Func(Of Object, INode), ByVal createDummyChildNode As Boolean, ByVal id As Guid)
            MyBase.New(name, Nothing, createDummyChildNode, id)
            GetOnDemandNodesFunction = func
        End Sub

    End Class

End Namespace
