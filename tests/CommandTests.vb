Imports System.Collections.ObjectModel
Imports System.Windows.Input
Imports GARTERO.Data
Imports GARTERO.MVVMFramework.Commands

Public Class CommandTests

    ''' <summary>
    ''' Bare IHierarchy type used only as the node type for HierarchyDelegateCommand. Children is
    ''' never created, so nothing here walks a tree.
    ''' </summary>
    Private Class Folder
        Implements IHierarchy(Of Folder)
        Public Property Children As ObservableCollection(Of Folder) Implements IHierarchy(Of Folder).Children
        Public Property Id As Guid Implements IHierarchy(Of Folder).Id
        Public ReadOnly Property IsLeafNode As Boolean Implements IHierarchy(Of Folder).IsLeafNode
        Public ReadOnly Property IsRoot As Boolean Implements IHierarchy(Of Folder).IsRoot
        Public Property Name As String Implements IHierarchy(Of Folder).Name
        Public Property Parent As Folder Implements IHierarchy(Of Folder).Parent
        Public Function NewItem() As Folder Implements IHierarchy(Of Folder).NewItem
            Return New Folder()
        End Function
        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            Return 0
        End Function
        Public Function CompareTo(other As Folder) As Integer Implements IComparable(Of Folder).CompareTo
            Return 0
        End Function
    End Class

    <Fact>
    Public Sub RelayCommand_RunsTheActionWithTheParameterAndAsksThePredicate()
        Dim received As Object = Nothing
        ' The action records whatever parameter arrives, and the predicate allows any parameter
        ' that is not Nothing.
        Dim command As ICommand = New RelayCommand(Sub(p) received = p, Function(p) p IsNot Nothing)
        command.Execute("save")
        Assert.Equal("save", received)
        Assert.True(command.CanExecute("save"))
        Assert.False(command.CanExecute(Nothing))
    End Sub

    <Fact>
    Public Sub RelayCommands_WithoutPredicateCanAlwaysRun()
        ' Built with only an action, both the untyped and the typed command report CanExecute
        ' True, even for Nothing.
        Assert.True(New RelayCommand(Sub(p) Return).CanExecute(Nothing))
        Assert.True(New RelayCommand(Of Integer)(Sub(p) Return).CanExecute(Nothing))
    End Sub

    <Fact>
    Public Sub RelayCommandOfT_ConvertsTheParameterAndNothingBecomesTheDefault()
        Dim received As Integer = -1
        ' Through ICommand the Object parameter is converted to Integer. Nothing becomes 0, 5
        ' passes through, and a plain object cannot be cast, so it throws InvalidCastException.
        Dim command As ICommand = New RelayCommand(Of Integer)(Sub(p) received = p, Function(p) p > 2)
        command.Execute(Nothing)
        Assert.Equal(0, received)
        command.Execute(5)
        Assert.Equal(5, received)
        ' The predicate p > 2 puts the boundary between 2 and 3.
        Assert.True(command.CanExecute(3))
        Assert.False(command.CanExecute(2))
        Assert.Throws(Of InvalidCastException)(Sub() command.Execute(New Object()))
    End Sub

    <Fact>
    Public Sub HierarchyDelegateCommand_RunsAndAsksForTheGivenNode()
        Dim received As Folder = Nothing
        Dim root As New Folder With {.Name = "Root"}
        ' The predicate receives the node typed as Folder, and only a node named "Root" may run. A
        ' command built without a predicate answers True even for Nothing.
        Dim command As ICommand = New HierarchyDelegateCommand(Of Folder)(Sub(f) received = f, Function(f) f IsNot Nothing AndAlso f.Name = "Root")
        command.Execute(root)
        Assert.Same(root, received)
        Assert.True(command.CanExecute(root))
        Assert.False(command.CanExecute(New Folder With {.Name = "Other"}))
        Assert.True(New HierarchyDelegateCommand(Of Folder)(Sub(f) Return).CanExecute(Nothing))
    End Sub

End Class
