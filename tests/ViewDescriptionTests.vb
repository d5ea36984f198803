Imports GARTERO.MVVMFramework.Views

Public Class ViewDescriptionTests

    <Fact>
    Public Sub Copy_KeepsTheSettingsAndTakesTheNewDataContext()
        Dim parameter As New Object()
        ' A plain object is used as the parameter so that Assert.Same can check the copy keeps the
        ' same reference.
        Dim original As New ViewDescription("Orders", "old", parameter) With {
            .ValidationGroup = "Orders", .SupressUnloadWhenSwitchingBetweenSameViewName = True}
        ' Only the DataContext changes in the copy, and the last assertion shows the original
        ' still holds "old".
        Dim copy = original.Copy("new")
        Assert.Equal("Orders", copy.ViewName)
        Assert.Equal("new", copy.DataContext)
        Assert.Same(parameter, copy.Parameter)
        Assert.Equal("Orders", copy.ValidationGroup)
        Assert.True(copy.SupressUnloadWhenSwitchingBetweenSameViewName)
        Assert.Equal("old", original.DataContext)
    End Sub

    <Fact>
    Public Sub Copy_NameWinsOverTypeAndATypeOnlyDescriptionKeepsItsType()
        Dim both As New ViewDescription("Orders") With {.ViewType = GetType(String)}
        ' When both a name and a type are set, the copy keeps the name and drops the type. A
        ' description made from a type alone keeps that type.
        Assert.Null(both.Copy(Nothing).ViewType)
        Assert.Same(GetType(String), New ViewDescription(GetType(String)).Copy(Nothing).ViewType)
    End Sub

    <Fact>
    Public Sub Copy_OfAnEmptyViewDescriptionThrows()
        ' Copying an EmptyViewDescription throws ArgumentNullException.
        Assert.Throws(Of ArgumentNullException)(Function() New EmptyViewDescription("context").Copy("new"))
    End Sub

    <Fact>
    Public Sub Copy_KeepsEachSecondaryViewsPlacementAndGivesItTheNewDataContext()
        Dim original As New ViewDescription("Orders", "old")
        original.SecondaryViews.Add(New SecondaryViewDescription("Totals", "old"))
        Dim copy = original.Copy("new")
        ' Each secondary view is copied as a new instance, keeps its name and gets the new
        ' context, while the original's secondary view keeps "old".
        Dim secondary = Assert.Single(copy.SecondaryViews)
        Assert.NotSame(original.SecondaryViews(0), secondary)
        Assert.Equal("Totals", secondary.ViewName)
        Assert.Equal("new", secondary.DataContext)
        Assert.Equal("old", original.SecondaryViews(0).DataContext)
    End Sub

    <Fact>
    Public Sub ToString_PrefersTheNameThenTheType()
        ' The name is shown when set, even with a type present. The type's full name is shown
        ' otherwise. EmptyViewDescription shows only its own type's full name.
        Assert.Equal("ViewDescription.Name: Orders", New ViewDescription("Orders") With {.ViewType = GetType(String)}.ToString())
        Assert.Equal("ViewDescription.ViewType: System.String", New ViewDescription(GetType(String)).ToString())
        Assert.Equal(GetType(EmptyViewDescription).FullName, New EmptyViewDescription(Nothing).ToString())
    End Sub

End Class
