Imports GARTERO.Data
Imports Microsoft.Practices.Prism.Commands

Namespace MVVMFramework.Commands
    ''' <summary>
    ''' Custom <see cref="DelegateCommand"/> that allows for <see cref="IHierarchy"/> type objects.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    Public Class HierarchyDelegateCommand(Of T As IHierarchy(Of T))
        Inherits DelegateCommand(Of T)

        ''' <summary>
        ''' T must implement IHierarchy(Of T). Both constructors only pass their delegates on to the
        ''' Prism DelegateCommand(Of T).
        ''' </summary>
        Public Sub New(executeMethod As Action(Of T))
            MyBase.New(executeMethod)
        End Sub

        Public Sub New(executeMethod As Action(Of T), canExecuteMethod As Func(Of T, Boolean))
            MyBase.New(executeMethod, canExecuteMethod)
        End Sub

    End Class

End Namespace
