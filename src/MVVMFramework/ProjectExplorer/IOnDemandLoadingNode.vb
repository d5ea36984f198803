' Declares a node whose children load on request through RetrieveOnDemandNodesAsync, with
' IsLoading and HasLoaded flags and a completion event. The generic form adds a typed DataContext
' and a Func(Of T, INode) that maps it to a node.
Imports GARTERO.CAD.Assets

Namespace MVVMFramework.ProjectExplorer
Public Interface IOnDemandLoadingNode


    Sub RetrieveOnDemandNodesAsync(isExpanding As Boolean)

    Property IsLoading As Boolean

    Property HasLoaded As Boolean
    Property IsExpandingAllChildren As Boolean

    Event OnDemandLoadingComplete(sender As Object)

End Interface

Public Interface IOnDemandLoadingNode(Of T)
  Inherits IOnDemandLoadingNode

    Property DataContext As T
    Property GetOnDemandNodesFunction As Func(Of T, INode)

  End Interface

End Namespace
