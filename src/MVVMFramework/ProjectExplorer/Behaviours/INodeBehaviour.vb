Imports System.Collections.ObjectModel
Imports System.Windows.Input

Namespace MVVMFramework.ProjectExplorer.Behaviours
''' <summary>
''' Items holds further INodeBehaviour objects, so behaviours can nest.
''' </summary>
Public Interface INodeBehaviour


  Property DataContext As Object

  Property ImageKey As String
  Property Command As ICommand
  ReadOnly Property Name As String
  ''' <summary>
  ''' Items is settable, so a whole new collection can replace the existing one.
  ''' </summary>
  Property Items As ObservableCollection(Of INodeBehaviour)

  Property IsVisible As Boolean
  Property IsEnabled As Boolean

  ''' <summary>
  ''' Indicates whether this behaviour is hidden when it is not on the selected node. Default is True.
  ''' </summary>
  Property HideBehaviourWhenNodeNotSelected As Boolean

  ''' <summary>
  ''' Indicates whether the behaviour is hidden when the node is displaying stacked views instead of the primary view. Default is True.
  ''' </summary>
  Property HideBehaviourOnStackedViews As Boolean

End Interface
End Namespace
