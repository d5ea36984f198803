Imports GARTERO.Sequencing

Public Class SequenceManagerTests

    Private Class Floor
        Implements INamedSequence
        Public Property Name As String Implements INamedSequence.Name
    End Class

    ''' <summary>
    ''' Wraps each name in a Floor so it can be passed as a sequence entry.
    ''' </summary>
    Private Shared Function Floors(ParamArray names As String()) As List(Of INamedSequence)
        Return names.Select(Function(n) CType(New Floor With {.Name = n}, INamedSequence)).ToList()
    End Function

    <Fact>
    Public Sub FindNextInSequence_SuggestsTheFloorAfterAnUnbrokenRun()
        ' The names need not be listed in sequence order: First before Ground still gives Second.
        Assert.Equal("Second", New SequenceManager().FindNextInSequence(Floors("First", "Ground")))
    End Sub

    <Theory>
    <InlineData("Third", "Fourth")>
    <InlineData("First,Third", Nothing)>
    <InlineData("Ground,Ground", Nothing)>
    <InlineData("Ninth,Tenth", Nothing)>
    <InlineData("", Nothing)>
    Public Sub FindNextInSequence_NeedsAnUnbrokenRunOfDistinctNamesBeforeTheLastEntry(names As String, expected As String)
        ' RemoveEmptyEntries turns the "" row into an empty list, which gives Nothing. A gap
        ' (First, Third) or a repeated name (Ground, Ground) also gives Nothing, and so does the
        ' Ninth, Tenth row.
        Dim data = Floors(names.Split({","c}, StringSplitOptions.RemoveEmptyEntries))
        Assert.Equal(expected, New SequenceManager().FindNextInSequence(data))
    End Sub

    <Theory>
    <InlineData("roof", "Eaves")>
    <InlineData("Wall", "First")>
    <InlineData(Nothing, "Eaves")>
    Public Sub FindNextInSequence_UsesMatchingGroupsAndTheLastQualifyingSequenceWins(group As String, expected As String)
        Dim manager As New SequenceManager()
        ' Only the Roof sequence, Ground then Eaves, is registered. First for the "Wall" group
        ' therefore comes from a sequence a new manager already holds.
        Dim roof As New Sequence("Roof")
        roof.AddRange({"Ground", "Eaves"})
        manager.RegisterSequence(roof)
        ' "roof" matches the group "Roof" regardless of case. With Nothing as the group both
        ' sequences could follow Ground, and Eaves is expected.
        Assert.Equal(expected, manager.FindNextInSequence(group, Floors("Ground")))
    End Sub

    <Fact>
    Public Sub RegisterSequence_SkipsNothingAndSequencesEqualIgnoringCase()
        Dim manager As New SequenceManager()
        Dim first As New Sequence("Roof")
        first.AddRange({"Eaves", "Ridge"})
        Dim same As New Sequence("ROOF")
        same.AddRange({"eaves", "RIDGE"})
        Dim reordered As New Sequence("Roof")
        reordered.AddRange({"Ridge", "Eaves"})
        manager.RegisterSequence(first)
        manager.RegisterSequence(same)
        manager.RegisterSequence(Nothing)
        manager.RegisterSequence(reordered)
        ' Nothing is skipped, and same matches first by name and items when case is ignored, so it
        ' adds nothing. Reordered differs in item order, so it counts. The total of 3 thus implies
        ' the manager held one sequence before these calls.
        Assert.Equal(3, manager.Sequences.Count)
    End Sub

End Class
