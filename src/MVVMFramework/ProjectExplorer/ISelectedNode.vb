' Declares an object that exposes the selected project explorer node.
Namespace MVVMFramework.ProjectExplorer
Public Interface ISelectedNode
    Property SelectedNode As INode
End Interface
End Namespace
