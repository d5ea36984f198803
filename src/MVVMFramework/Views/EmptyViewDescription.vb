Namespace MVVMFramework.Views
''' <summary>
''' ViewDescription for empty ViewModels.
''' The are used to provided view scopes without a
''' content. They can e.g. be used to define View-DataContext-Separation.
''' </summary>
Public NotInheritable Class EmptyViewDescription
    Inherits ViewDescription
    ''' <summary>
    ''' Neither ViewType nor ViewName is set, so HasViewType and HasViewName are both False.
    ''' </summary>
    Public Sub New(ByVal dataContext As Object)
        MyBase.New(dataContext)
    End Sub

End Class
End Namespace
