' Declares a view model that raises property change notifications, is set up through Initialize
' with an object and a parameter, is told when its view unloads, can refresh command enabled
' states and answers whether it may close.
Imports System.ComponentModel

Namespace MVVMFramework.ViewModel
Public Interface IViewModel
  Inherits INotifyPropertyChanged

  Property DisplayName As String

  Sub Initialize(obj As Object, parameter As Object)
  ''' <summary>
  ''' Called when view has unloaded
  ''' </summary>
  ''' <remarks></remarks>
  Sub ViewUnloaded()

  ReadOnly Property [Self] As Object

#Region "Command/validation rule stuff"


  Sub UpdateCommandsCanExecuteStatus(parameter As String)

  Function AllowClose() As Boolean

#End Region

End Interface
End Namespace
