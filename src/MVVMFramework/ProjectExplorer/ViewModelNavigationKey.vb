' Pairs a navigation key of any type with a remove-on-first-navigation flag. The one-argument
' constructor leaves that flag False.
Namespace MVVMFramework.ProjectExplorer

    Public Class ViewModelNavigationKey

        Public Sub New(key As Object)
            Me.New(key, False)
        End Sub

        Public Sub New(key As Object, removeOnFirstNavigation As Boolean)
            Me.Key = key
            Me.RemoveOnFirstNavigation = removeOnFirstNavigation
        End Sub

        Property Key As Object

        Property RemoveOnFirstNavigation As Boolean

    End Class

End Namespace
