' Declares a self-referencing tree node whose type parameter must be the implementing type, so
' Parent, Children and NewItem all use that concrete type, and nodes can be compared with each
' other.
Imports System.Collections.ObjectModel

Namespace Data
Public Interface IHierarchy(Of T As IHierarchy(Of T))
    Inherits IComparable, IComparable(Of T)

    Property Children As ObservableCollection(Of T)

    Property Id As Guid

    ReadOnly Property IsLeafNode As Boolean

    ReadOnly Property IsRoot As Boolean

    Property Name As String

    Property Parent As T

    Function NewItem() As T
End Interface
End Namespace
