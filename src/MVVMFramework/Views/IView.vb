Imports System.Windows.Forms
Namespace MVVMFramework.Views
''' <summary>
''' Separate from the IView in GARTERO.WWW, despite having the same name.
''' </summary>
Public Interface IView

    Property Title As String
    ReadOnly Property ViewModel As ViewModel.IViewModel


    Sub SetFocus()
    Sub UnloadView()

    Sub OnSetViewModel()
    Sub SetDataContext()

    Sub SourceInitializedFromHost()
End Interface
End Namespace
