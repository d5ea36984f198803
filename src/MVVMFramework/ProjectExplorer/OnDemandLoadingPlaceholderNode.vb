Namespace MVVMFramework.ProjectExplorer

    ''' <summary>
    '''     Represnts a place holder node within the tree, usually whilst the intended node
    '''     replacement is being lazy-loaded from a service.
    ''' </summary>
    Public Class OnDemandLoadingPlaceholderNode
        Inherits Node

        ''' <summary>
        ''' Has an empty Id, so once added under a parent it takes that parent's Id.
        ''' </summary>
        Public Sub New()
            MyBase.New("Loading...")
        End Sub

    End Class

End Namespace
