' Holds registered Sequence objects and finds the next name for a set of named items, either
' across all sequences or within a named group.
Namespace Sequencing
Public Interface ISequenceManager

  Property Sequences As List(Of Sequence)
  Sub RegisterSequence(sequence As Sequence)

  Function FindNextInSequence(dataCollection As IEnumerable(Of INamedSequence)) As String
  Function FindNextInSequence(group As String, dataCollection As IEnumerable(Of INamedSequence)) As String

End Interface

End Namespace
