Imports Microsoft.Practices.Prism.ViewModel

Namespace MVVMFramework.ProjectExplorer
''' <summary>
''' A breadcrumb item consists of a node in the project explorer and the full path leading up to that node.
''' </summary>
Public Class BreadcrumbItem
	Inherits NotificationObject

#Region "properties"
	Public Property Node() As INode
		Get
			Return _node
		End Get
		Set(value As INode)
			_node = value
			' Raises change notification so bound breadcrumb views refresh when the node is
			' replaced.
			Me.RaisePropertyChanged("Node")
		End Set
	End Property
	Private _node As INode

	''' <summary>
	''' Indicates whether the current node is the selected node
	''' </summary>
	Public Property IsLastItem As Boolean
		Get
			Return _isLastItem
		End Get
		Set(value As Boolean)
			_isLastItem = value
			' Raises change notification so bindings update when the last-item state changes.
			RaisePropertyChanged("IsLastItem")
		End Set
	End Property
	Private _isLastItem As Boolean
#End Region

#Region "constructors"
	Public Sub New(ByVal node As INode)
		' Assigned through the property rather than the field, so the same notification path runs.
		Me.Node = node
	End Sub
#End Region
End Class
End Namespace
