Namespace MVVMFramework.Views
''' <summary>
''' Implementers must provide OnClose, a parameterless Sub that returns nothing.
''' </summary>
Public Interface IDialogView

  Sub OnClose()

End Interface
End Namespace
