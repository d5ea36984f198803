Imports Microsoft.Practices.Prism.ViewModel

Namespace WWW
''' <summary>
''' T must derive from Prism's NotificationObject, so every view model used here can raise property
''' change notifications.
''' </summary>
Public Interface IView(Of T As NotificationObject)
    Inherits IView

    ''' <summary>
    ''' The view model for this view.
    ''' </summary>
    Property ViewModel As T
End Interface
End Namespace
