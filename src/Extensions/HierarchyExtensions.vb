Imports System.Runtime.CompilerServices
Imports GARTERO.Data
Imports GARTERO.Extensions

Namespace Extensions
    Public Module HierarchyExtensions

        ''' <summary>
        ''' Returns all of the child nodes of the source node, flattened into a single observable collection
        ''' </summary>
        <Extension()>
        Public Function FlattenChildren(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T)) As ObjectModel.ObservableCollection(Of T)
            Return node.Children.Flatten(Function(x) x.Children).ToObservableCollection
        End Function

        ''' <summary>
        ''' Returns the source node and all of its children, flattened into a single observable collection
        ''' </summary>
        <Extension()>
        Public Function Flatten(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T)) As ObjectModel.ObservableCollection(Of T)
            ' The source node is added after all of its descendants, so it is the last item, not
            ' the first.
            Dim flattenedList As ObjectModel.ObservableCollection(Of T) = node.FlattenChildren
            flattenedList.Add(node)
            Return flattenedList
        End Function

        ''' <summary>
        ''' Returns an observable collection of the source node's siblings
        ''' </summary>
        <Extension()>
        Public Function Siblings(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T)) As ObjectModel.ObservableCollection(Of T)
            Dim siblingList As New ObjectModel.ObservableCollection(Of T)

            If Not node.Parent Is Nothing Then
                For Each sibling In node.Parent.Children
                    ' Siblings are matched by Id, so any node sharing this node's Id is left out,
                    ' not only the node itself. A root node has no siblings.
                    If sibling.Id <> node.Id Then
                        siblingList.Add(sibling)
                    End If
                Next
            End If

            Return siblingList
        End Function

        ''' <summary>
        ''' Returns true if the source node is descends from the specified node; otherwise returns false
        ''' </summary>
        <Extension()>
        Public Function IsDescendantOf(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T),
                                                                 ByVal nodeToTest As IHierarchy(Of T)) As Boolean
            ' A node is not treated as a descendant of itself.
            If node Is Nothing Or nodeToTest Is Nothing Then
                Return False
            ElseIf node.Equals(nodeToTest) Then
                Return False
            Else
                Return node.GetAncestors(False).Contains(nodeToTest)
            End If
        End Function

        ''' <summary>
        ''' Returns the root node of the source node's hierarchy; returns the source node if it has no parent
        ''' </summary>
        <Extension()>
        Public Function GetRoot(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T)) As T
            ' GetAncestors(True) is ordered root first, so its first item is the root, or the node
            ' itself when it has no parent.
            Return If(node Is Nothing, Nothing, node.GetAncestors(True).FirstOrDefault)
        End Function

        ''' <summary>
        ''' Returns all of the ancestors of the source node, starting with the root node; includes the source node if specified
        ''' </summary>
        ''' <param name="includeThisNode">Include <paramref name="node"/>?</param>
        <Extension()>
        Public Function GetAncestors(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T),
                                                               ByVal includeThisNode As Boolean) As List(Of T)
            ' Callers such as GetGeneration depend on Nothing, rather than an empty list, when the
            ' node is Nothing.
            If node Is Nothing Then Return Nothing

            Dim list As New List(Of T)

            ' The node goes in before its parents. Each parent is then inserted at index 0, which
            ' keeps the list ordered root first and the node last.
            If includeThisNode Then list.Insert(0, node)

            Dim parent As T = node.Parent

            ' Loop until we reach a node that does not have a parent,
            ' ie. we have reached the root node
            Do While Not (parent Is Nothing)
                ' Insert the parent node at the start of the list
                list.Insert(0, parent)

                ' Get the parent node of the current parent node
                parent = parent.Parent
            Loop

            Return list
        End Function

        ''' <summary>
        ''' Returns the path of the source node, starting with the root node, separated by the specified <paramref name="separator"/>; 
        ''' optionally adds a trailing seperator
        ''' </summary>
        <Extension()>
        Public Function GetPath(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T),
                                                          ByVal separator As String,
                                                          ByVal includeTrailingSeperator As Boolean) As String
            ' Never empty for a non-null node, since the node itself is included. Example: root
            ' "A", child "B" gives "A\B", or "A\B\" with a trailing separator.
            Dim ancestors As List(Of T) = node.GetAncestors(True)
            Dim path As String = Nothing

            For i = 0 To ancestors.Count - 1
                If includeTrailingSeperator Then
                    path &= ancestors(i).Name & separator
                Else
                    path &= If(i = ancestors.Count - 1,
                            ancestors(i).Name,
                            ancestors(i).Name & separator)
                End If
            Next

            Return path
        End Function

        ''' <summary>
        ''' Returns the path of the source node, starting with the root node, separated by the specified <paramref name="separator"/>
        ''' </summary>
        <Extension()>
        Public Function GetPath(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T),
                                                          ByVal separator As String) As String
            Return node.GetPath(separator, False)
        End Function

        ''' <summary>
        ''' Returns the path of the source node, starting with the root node, separated by a backslash;
        ''' optionally adds a trailing seperator
        ''' </summary>
        <Extension()>
        Public Function GetPath(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T),
                                                          ByVal includeTrailingSeperator As Boolean) As String
            Return node.GetPath("\", includeTrailingSeperator)
        End Function

        ''' <summary>
        ''' Returns the path of the source node, starting with the root node, separated by a backslash
        ''' </summary>
        <Extension()>
        Public Function GetPath(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T)) As String
            Return node.GetPath("\")
        End Function

        ''' <summary>
        ''' Returns the path of the source node, starting with the root node minus one, separated by a backslash
        ''' </summary>
        <Extension()>
        Public Function GetPathExcludingRoot(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T)) As String
            Return node.GetPathExcludingRoot("\")
        End Function

        ''' <summary>
        ''' Returns the path of the source node, starting with the root node minus one, separated by the specified <paramref name="separator"/>; 
        ''' optionally adds a trailing seperator
        ''' </summary>
        <Extension()>
        Public Function GetPathExcludingRoot(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T),
                                                                       ByVal separator As String,
                                                                       ByVal includeTrailingSeperator As Boolean) As String
            ' Index 0 is the root and is skipped. For a root node the loop never runs, so the
            ' result is Nothing rather than an empty string. Example: "A" then "B" then "C" gives
            ' "B\C".
            Dim ancestors As List(Of T) = node.GetAncestors(True)
            Dim path As String = Nothing

            For i = 1 To ancestors.Count - 1
                If includeTrailingSeperator Then
                    path &= ancestors(i).Name & separator
                Else
                    path &= If(i = ancestors.Count - 1,
                            ancestors(i).Name,
                            ancestors(i).Name & separator)
                End If
            Next

            Return path
        End Function

        ''' <summary>
        ''' Returns the path of the source node, starting with the root node minus one, separated by the specified <paramref name="separator"/>
        ''' </summary>
        <Extension()>
        Public Function GetPathExcludingRoot(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T),
                                                                       ByVal separator As String) As String
            Return node.GetPathExcludingRoot(separator, False)
        End Function

        ''' <summary>
        ''' Returns the path of the source node, starting with the root node minus one, separated by a backslash;
        ''' optionally adds a trailing seperator
        ''' </summary>
        <Extension()>
        Public Function GetPathExcludingRoot(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T),
                                                                       ByVal includeTrailingSeperator As Boolean) As String
            Return node.GetPathExcludingRoot("\", includeTrailingSeperator)
        End Function


        ''' <summary>
        ''' Returns the number of ancestors that the source node has
        ''' </summary>
        <Extension()>
        Public Function GetGeneration(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T)) As Integer
            ' A root node has generation 0, and its direct children have generation 1.
            Dim ancestors As List(Of T) = node.GetAncestors(False)

            Return If(ancestors Is Nothing, 0, ancestors.Count)
        End Function

        ''' <summary>
        ''' Returns true if the source node is the first child of its parent
        ''' </summary>
        <Extension()>
        Public Function IsFirst(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T)) As Boolean
            ' A root node counts as neither first nor last.
            If node.Parent Is Nothing Then
                Return False
            Else
                ' IndexOf finds the node through the Children collection's own equality.
                Return node.Parent.Children.IndexOf(node) = 0
            End If
        End Function

        ''' <summary>
        ''' Returns true if the source node is the last child of its parent
        ''' </summary>
        <Extension()>
        Public Function IsLast(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T)) As Boolean
            If node.Parent Is Nothing Then
                Return False
            Else
                Return node.Parent.Children.IndexOf(node) = node.Parent.Children.Count - 1
            End If
        End Function

        <Extension()>
        Public Function FirstSibling(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T)) As T
            ' Requires a parent. These sibling helpers dereference Parent without checking it, so
            ' calling them on a root node throws.
            Return node.Parent.Children.First
        End Function

        <Extension()>
        Public Function LastSibling(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T)) As T
            Return node.Parent.Children.Last
        End Function

        <Extension()>
        Public Function PreviousSibling(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T)) As T
            ' Returns Nothing (the default of T) when the node is first. NextSibling below does
            ' the same when the node is last.
            Dim index As Integer = node.Parent.Children.IndexOf(node)

            Return If(index = 0,
                      Nothing,
                      node.Parent.Children(index - 1))
        End Function

        <Extension()>
        Public Function NextSibling(Of T As IHierarchy(Of T))(ByVal node As IHierarchy(Of T)) As T
            Dim index As Integer = node.Parent.Children.IndexOf(node)

            Return If(index = node.Parent.Children.Count - 1,
                      Nothing,
                      node.Parent.Children(index + 1))
        End Function
    End Module
End Namespace
