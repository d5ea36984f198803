Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports GARTERO.Data
Imports GARTERO.Extensions

Public Class CollectionExtensionsTests

    ''' <summary>
    ''' Minimal IHierarchy node. IsLeafNode and IsRoot are never set, and both CompareTo overloads
    ''' return 0, so the extension methods under test can only use Parent and Children.
    ''' </summary>
    Public Class Node
        Implements IHierarchy(Of Node)
        Public Property Children As New ObservableCollection(Of Node) Implements IHierarchy(Of Node).Children
        Public Property Id As Guid = Guid.NewGuid() Implements IHierarchy(Of Node).Id
        Public ReadOnly Property IsLeafNode As Boolean Implements IHierarchy(Of Node).IsLeafNode
        Public ReadOnly Property IsRoot As Boolean Implements IHierarchy(Of Node).IsRoot
        Public Property Name As String Implements IHierarchy(Of Node).Name
        Public Property Parent As Node Implements IHierarchy(Of Node).Parent

        Public Function NewItem() As Node Implements IHierarchy(Of Node).NewItem
            Return New Node
        End Function

        Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
            Return 0
        End Function

        Public Function CompareTo(other As Node) As Integer Implements IComparable(Of Node).CompareTo
            Return 0
        End Function

        ''' <summary>
        ''' Links both directions, setting the child's Parent and appending it to Children. The
        ''' ancestor helpers walk Parent and the sibling helpers read the parent's Children.
        ''' </summary>
        Public Function Add(childName As String) As Node
            Dim child As New Node With {.Name = childName, .Parent = Me}
            Children.Add(child)
            Return child
        End Function
    End Class

    ' root -> a (a1, a2), b
    Private ReadOnly root As New Node With {.Name = "root"}
    ''' <summary>
    ''' Initializers run in declaration order, so each parent exists before its children are added.
    ''' xUnit creates a new instance per test, so each test gets a fresh tree.
    ''' </summary>
    Private ReadOnly a As Node = root.Add("a")
    Private ReadOnly a1 As Node = a.Add("a1")
    Private ReadOnly a2 As Node = a.Add("a2")
    Private ReadOnly b As Node = root.Add("b")

    Private Shared Function Names(nodes As IEnumerable(Of Node)) As String
        Return String.Join(",", nodes.Select(Function(n) n.Name))
    End Function

    <Fact>
    Public Sub GetPath_JoinsNamesFromTheRoot()
        ' The default separator is a backslash, and the path starts with the root's own name.
        Assert.Equal("root\a\a1", a1.GetPath())
    End Sub

    <Fact>
    Public Sub GetPath_SeparatorTrailingAndExcludingRoot()
        ' The second argument appends a trailing separator.
        Assert.Equal("root/a/a1/", a1.GetPath("/", True))
        Assert.Equal("a\a1", a1.GetPathExcludingRoot())
        Assert.Equal("a/a1/", a1.GetPathExcludingRoot("/", True))
        ' The root has nothing below it, and the result is expected to be Nothing rather than an
        ' empty string.
        Assert.Null(root.GetPathExcludingRoot())
    End Sub

    <Fact>
    Public Sub Flatten_ChildrenDepthFirstAndTheNodeLast()
        ' Children come depth first, each subtree before its next sibling; Flatten adds the
        ' starting node after all of them.
        Assert.Equal("a,a1,a2,b", Names(root.FlattenChildren()))
        Assert.Equal("a,a1,a2,b,root", Names(root.Flatten()))
    End Sub

    <Fact>
    Public Sub GetAncestors_RootFirstRootAndGeneration()
        ' Ancestors are listed root first, and the Boolean decides whether the node itself ends
        ' the list. A Nothing start gives Nothing, not an empty sequence. Generation counts the
        ' steps up to the root, so a1 is 2 and root is 0.
        Assert.Equal("root,a,a1", Names(a1.GetAncestors(True)))
        Assert.Equal("root,a", Names(a1.GetAncestors(False)))
        Assert.Null(HierarchyExtensions.GetAncestors(Of Node)(Nothing, True))
        Assert.Same(root, a1.GetRoot())
        Assert.Same(root, root.GetRoot())
        Assert.Equal(2, a1.GetGeneration())
        Assert.Equal(0, root.GetGeneration())
    End Sub

    <Fact>
    Public Sub IsDescendantOf_OnlyForStrictAncestors()
        ' Only a strict ancestor counts; the node itself, a descendant, Nothing and a node on
        ' another branch all give False.
        Assert.True(a1.IsDescendantOf(root))
        Assert.False(root.IsDescendantOf(a1))
        Assert.False(a1.IsDescendantOf(a1))
        Assert.False(a1.IsDescendantOf(Nothing))
        Assert.False(a1.IsDescendantOf(b))
    End Sub

    <Fact>
    Public Sub SiblingHelpers_FollowTheParentsChildren()
        ' Siblings excludes the node itself. The root has no parent, so it has no siblings and is
        ' neither first nor last.
        Assert.Equal("b", Names(a.Siblings()))
        Assert.Empty(root.Siblings())
        Assert.True(a.IsFirst())
        Assert.False(a.IsLast())
        Assert.True(b.IsLast())
        Assert.False(root.IsFirst())
        Assert.False(root.IsLast())
        Assert.Same(a1, a2.FirstSibling())
        Assert.Same(a2, a1.LastSibling())
        Assert.Same(a1, a2.PreviousSibling())
        Assert.Null(a1.PreviousSibling())
        Assert.Same(a2, a1.NextSibling())
        Assert.Null(a2.NextSibling())
    End Sub

    <Fact>
    Public Sub LinqFlatten_PreOrderWithNothingAsLeaf()
        ' This overload takes a child selector instead of using IHierarchy and lists each node
        ' before its children. A Nothing result for a leaf must be read as no children.
        Dim result = {root}.Flatten(Function(n) If(n.Children.Count = 0, Nothing, n.Children))
        Assert.Equal("root,a,a1,a2,b", Names(result))
    End Sub

    <Fact>
    Public Sub DistinctBy_KeepsTheFirstItemPerKey()
        ' Keying on the first letter drops avocado behind apple. In the second case the Nothing
        ' key is kept as a key of its own: the first empty string survives and the second is
        ' dropped.
        Assert.Equal({"apple", "banana"}, {"apple", "avocado", "banana"}.DistinctBy(Function(s) s(0)))
        Assert.Equal({"a", ""}, {"a", "", ""}.DistinctBy(Function(s) If(s = "", Nothing, s)))
    End Sub

    <Fact>
    Public Sub NonGenericConversions_KeepOnlyItemsOfTheType()
        ' ToList and ForEach with Of Integer skip the string and the Nothing. ToCollection keeps
        ' all four items, and a VB Collection is indexed from 1, so c(2) is "x".
        Dim mixed As New ArrayList From {1, "x", 2, Nothing}
        Assert.Equal({1, 2}, LinqExtensions.ToList(Of Integer)(mixed))
        Dim sum As Integer = 0
        mixed.ForEach(Of Integer)(Sub(i) sum += i)
        Assert.Equal(3, sum)
        Dim c As Collection = mixed.ToCollection()
        Assert.Equal(4, c.Count)
        Assert.Equal("x", c(2))
        Assert.Equal({1, 2}, {1, 2}.ToObservableCollection())
        ' A Nothing array converts to Nothing rather than to an empty collection.
        Assert.Null(CType(Nothing, Integer()).ToObservableCollection())
    End Sub

    <Fact>
    Public Sub BubbleSort_SortsInPlaceWithDuplicates()
        ' The two equal 1s check that duplicates survive the swaps; the ArrayList itself is
        ' reordered, not a copy.
        Dim items As New ArrayList From {3, 1, 2, 1}
        items.BubbleSort()
        Assert.Equal(New Object() {1, 1, 2, 3}, items.ToArray())
    End Sub

    <Fact>
    Public Sub ObservableHelpers_RaiseOneEventPerItemExceptInsertRange()
        Dim items As New ObservableCollection(Of Integer)
        Dim actions As New List(Of NotifyCollectionChangedAction)
        AddHandler items.CollectionChanged, Sub(s, e) actions.Add(e.Action)

        ' AddRange raises one Add event per item, so these calls raise three events in all; a
        ' Nothing source adds and raises nothing.
        items.AddRange(New List(Of Integer) From {1, 2})
        items.AddRange({3})
        items.AddRange(CType(Nothing, Integer()))
        Assert.Equal({1, 2, 3}, items)
        Assert.Equal(3, actions.Count)

        actions.Clear()
        ' InsertRange instead raises a single Reset for the whole batch, and an empty range raises
        ' no event.
        items.InsertRange({4, 5})
        items.InsertRange(New Integer() {})
        Assert.Equal({1, 2, 3, 4, 5}, items)
        Assert.Equal(NotifyCollectionChangedAction.Reset, Assert.Single(actions))

        actions.Clear()
        ' RemoveAll removes items one at a time, raising a Remove event for each of the five.
        items.RemoveAll()
        Assert.Empty(items)
        Assert.Equal(Enumerable.Repeat(NotifyCollectionChangedAction.Remove, 5), actions)
    End Sub

End Class
