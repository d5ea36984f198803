' Carries both sides of a selection change; SelectionChanging is raised before the old value is
' replaced, so both are still available.
Namespace MVVMFramework.ViewModel
    Public Class SelectionChangingEventArgs(Of T)
        Inherits EventArgs

        Public Sub New(ByVal newValue As T, ByVal oldValue As T)
            Me.NewValue = newValue
            Me.OldValue = oldValue
        End Sub

        Public Property NewValue As T

        Public Property OldValue As T

    End Class
End Namespace
