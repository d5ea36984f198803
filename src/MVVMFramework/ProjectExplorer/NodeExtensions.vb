Namespace MVVMFramework.ProjectExplorer

    ''' <summary>
    ''' Each function climbs Parent links one level per pass, so cost grows with tree depth and the
    ''' Parent chain must end at a node with no parent.
    ''' </summary>
    Public Module NodeExtensions

        ''' <summary>
        ''' Returns the node itself if it is already T, otherwise the nearest ancestor that is.
        ''' Returns Nothing when none matches.
        ''' </summary>
        Public Function GetAncestor(Of T)(ByVal node As INode) As INode
            ' A Nothing argument skips the loop and comes straight back as Nothing.
            While node IsNot Nothing AndAlso Not TypeOf node Is T
                node = node.Parent
            End While
            Return node
        End Function

        <Obsolete("Use GARTERO.MVVMFramework.Node.GetAncestor(Of T1, T2)")>
        Public Function GetAncestor(Of T1, T2)(ByVal node As INode) As INode
            ' Stops at the first node matching either type, so whichever of T1 or T2 sits lower in
            ' the chain wins.
            While node IsNot Nothing AndAlso Not (TypeOf node Is T1 OrElse TypeOf node Is T2)
                node = node.Parent
            End While
            Return node
        End Function

        <Obsolete("Use GARTERO.MVVMFramework.Node.GetAncestorUptoType(Of T)")>
        Public Function GetAncestorUptoType(Of T)(ByVal node As INode) As INode
            ' Tests the parent rather than the node itself, so the result is the child just below
            ' the nearest T ancestor; for the chain Leaf, Folder, Project with Project of type T,
            ' starting at Leaf returns Folder.
            While node IsNot Nothing AndAlso node.Parent IsNot Nothing AndAlso Not TypeOf node.Parent Is T
                node = node.Parent
            End While
            ' With no T ancestor the loop ends at the root, so the root comes back rather than
            ' Nothing.
            Return node
        End Function

        <Obsolete("Use GARTERO.MVVMFramework.Node.GetAncestorUptoType(Of T1, T2)")>
        Public Function GetAncestorUptoType(Of T1, T2)(ByVal node As INode) As INode
            ' Same walk, stopping just below whichever T1 or T2 ancestor is nearest.
            While node IsNot Nothing AndAlso node.Parent IsNot Nothing AndAlso Not (TypeOf node.Parent Is T1 OrElse TypeOf node.Parent Is T2)
                node = node.Parent
            End While
            Return node
        End Function

    End Module

End Namespace
