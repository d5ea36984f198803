' A tree node whose children are built on demand. On the first load, the node asks
' GetOnDemandNodesFunction for a replacement node built from DataContext. The load runs on the
' calling thread. The dispatcher then swaps the replacement into the parent at the same position,
' carries over navigation, selection and expand-all, and raises OnDemandLoadingComplete. IsLoading
' and HasLoaded keep the load from running twice.
Imports System.Collections.Generic
Imports System.Windows
Imports System.Windows.Threading
Imports GARTERO.MVVMFramework.Views

Namespace MVVMFramework.ProjectExplorer
Public MustInherit Class BaseOnDemandLoadingNode(Of T)
	Inherits Node
	Implements IOnDemandLoadingNode(Of T)

#Region "properties"
	Public Event OnDemandLoadingComplete As IOnDemandLoadingNode.OnDemandLoadingCompleteEventHandler Implements IOnDemandLoadingNode.OnDemandLoadingComplete

	Public Property DataContext() As T Implements IOnDemandLoadingNode(Of T).DataContext
	Public Property GetOnDemandNodesFunction() As Func(Of T, INode) Implements IOnDemandLoadingNode(Of T).GetOnDemandNodesFunction
	Public Property HasLoaded() As Boolean Implements IOnDemandLoadingNode.HasLoaded
	Public Property IsExpandingAllChildren() As Boolean Implements IOnDemandLoadingNode.IsExpandingAllChildren
	Public Property IsLoading() As Boolean Implements IOnDemandLoadingNode.IsLoading
#End Region

#Region "constructors"
	Public Sub New(name As String, view As ViewDescription, createDummyChildNode As Boolean, id As Guid)
		MyBase.New(name, view, id)

		' The placeholder gives the node a child to expand before its real children are loaded.
		If createDummyChildNode Then
			Children.Add(New OnDemandLoadingPlaceholderNode)
		End If
	End Sub
#End Region

#Region "protected methods"
	Protected Sub InsertNewNode(newNode As INode, isExpanding As Boolean)
		IsLoading = False
		HasLoaded = True

		Dim currentNode As INode = Me
		Dim parent As INode = currentNode.Parent
		' The replacement takes the old node's index, so siblings keep their order. Inserting
		' before removing keeps that slot filled, and a node with no parent would fail here.
		Dim index = parent.Children.IndexOf(currentNode)
		Dim wasSelected = currentNode.IsSelected

		If isExpanding Then
			newNode.IsExpanded = True
		End If

		parent.Children.Insert(index, newNode)
		newNode.ViewModelNavigation = Me.ViewModelNavigation
		parent.Children.Remove(currentNode)

		' Selection moves to the replacement after the old node has left the parent.
		newNode.IsSelected = wasSelected

		Dim onDemandNode As IOnDemandLoadingNode = TryCast(currentNode, IOnDemandLoadingNode)
		If onDemandNode IsNot Nothing Then
			' A pending expand-all request is handed on to the replacement once and then cleared.
			If onDemandNode.IsExpandingAllChildren Then
				onDemandNode.IsExpandingAllChildren = False
				newNode.ExpandAllChildren()
			End If
		End If
	End Sub

	Protected Sub RetrieveOnDemandNodesAsync(isExpanding As Boolean)
		' While a load is running or after it has finished, further requests do nothing.
		If IsLoading Or HasLoaded Then Return

		IsLoading = True

		' The busy indicator is queued on the dispatcher, while the load itself starts at once.
		Application.Current.Dispatcher.BeginInvoke(Sub() UIServices.SetBusyState())
		RunSync(isExpanding)
	End Sub

	Private Sub RunSync(isExpanding As Boolean)
		' The load runs on the calling thread. Only the insertion and completion event are queued
		' on the dispatcher at Render priority. A load that throws clears IsLoading, so a later
		' expand tries again.
		Dim loadedNode As INode
		Try
			loadedNode = GetOnDemandNodesFunction.Invoke(DataContext)
		Catch
			IsLoading = False
			Throw
		End Try
		Application.Current.Dispatcher.BeginInvoke(Sub()
													   InsertNewNode(loadedNode, isExpanding)
													   RaiseEvent OnDemandLoadingComplete(Me)
												   End Sub, DispatcherPriority.Render)
	End Sub

	Private Sub BaseOnDemandLoadingNode_RetrieveOnDemandNodesAsync(isExpanding As Boolean) Implements IOnDemandLoadingNode.RetrieveOnDemandNodesAsync
		RetrieveOnDemandNodesAsync(isExpanding)
	End Sub
#End Region
End Class
End Namespace
