' Declares an item that exposes a Name, the shape that ISequenceManager searches.
Namespace Sequencing
Public Interface INamedSequence

    Property Name As String

End Interface
End Namespace
