' A menu item that carries a node behaviour and a tree node alongside its usual menu content.
Imports System.Windows.Controls
Imports GARTERO.MVVMFramework.ProjectExplorer.Behaviours

Namespace MVVMFramework.ProjectExplorer.Behaviours
Public Class BehaviourAwareMenuItem
	Inherits MenuItem

	Public Property Behaviour As INodeBehaviour
	Public Property Node As INode

End Class
End Namespace
