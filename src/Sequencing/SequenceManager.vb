Imports System.Collections.Generic

Namespace Sequencing
Public Class SequenceManager
    Implements ISequenceManager

    Public Property Sequences As List(Of Sequence) Implements ISequenceManager.Sequences
    Public Sub New()
        Sequences = New List(Of Sequence)
        Dim sq = New Sequence
        ' Group-less default that applies to every requested group.
        sq.AddRange({"Ground", "First", "Second", "Third", "Fourth", "Fifth", "Sixth", "Seventh", "Eighth", "Ninth", "Tenth"})
        Sequences.Add(sq)
    End Sub
    Public Function FindNextInSequence(ByVal dataCollection As IEnumerable(Of INamedSequence)) As String Implements ISequenceManager.FindNextInSequence
        Return FindNextInSequence(String.Empty, dataCollection)
    End Function
    Public Function FindNextInSequence(ByVal group As String, ByVal dataCollection As IEnumerable(Of INamedSequence)) As String Implements ISequenceManager.FindNextInSequence
        Dim nextitem As String = Nothing
        'First we need to find the lowest point in the sequence, the first item belonging to the current collection.
        'Then check that there is a complete unbroken run of items belonging to the collection.
        'If there is then the next item to show is the one after that.
        'Find out if there are all of the items in the dataCollection, also to determine if there's a gap
        For Each currentSequence In Me.Sequences
            Dim gapFound = False
            Dim countotalsequence = 0
            Dim lowpoint = -1
            ' A sequence takes part when either side has no group, or the groups match ignoring
            ' case.
            If String.IsNullOrEmpty(currentSequence.Group) Or String.IsNullOrEmpty(group) OrElse group.Equals(currentSequence.Group, StringComparison.InvariantCultureIgnoreCase) Then
                For Each entry In currentSequence
                    For Each item In dataCollection
                        If item.Name = entry Then
                            countotalsequence += 1
                            If lowpoint = -1 Then
                                lowpoint = currentSequence.IndexOf(entry)
                                Exit For
                            Else
                                ' Each later match must sit directly after the previous one.
                                ' Example: Ground and First give lowpoint 0, count 2, so the
                                ' suggestion is Second. First and Third fail, because Third is at
                                ' 3, not 1 + 2 - 1 = 2.
                                If lowpoint + countotalsequence - 1 = currentSequence.IndexOf(entry) Then
                                    Exit For
                                Else
                                    'There's a gap in this sequence
                                    gapFound = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    If gapFound Then Exit For
                Next
                ' Every item must have matched a distinct entry. Names outside the sequence,
                ' duplicate names and an empty collection give Nothing.
                If lowpoint > -1 And Not gapFound And countotalsequence = dataCollection.Count Then
                    Dim nextIndex = lowpoint + countotalsequence
                    ' After the last entry there is no suggestion. When several sequences qualify,
                    ' the last one checked wins.
                    If nextIndex < currentSequence.Count Then nextitem = currentSequence.Item(nextIndex)
                End If
            End If
        Next
        Return nextitem
    End Function
    Public Sub RegisterSequence(sequence As Sequence) Implements ISequenceManager.RegisterSequence
        If sequence Is Nothing Then Exit Sub
        ' Skips both the same instance and any sequence equal by group and entries.
        If Not Sequences.Contains(sequence) Then
            For Each existing In Sequences
                If existing.Equals(sequence) Then
                    Exit Sub
                End If
            Next
            Sequences.Add(sequence)
        End If
    End Sub
End Class

End Namespace
