' Carries the item that SelectionChanged reports, raised after the new selection is stored.
Namespace MVVMFramework.ViewModel
    Public Class SelectionChangedEventArgs(Of T)
        Inherits EventArgs

        Public Sub New(ByVal selectedItem As T)
            Me.SelectedItem = selectedItem
        End Sub

        Public Property SelectedItem As T

    End Class
End Namespace
