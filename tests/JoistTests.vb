Imports GARTERO.CAD.Joists
Imports GARTERO.Shared.Drawing

Public Class JoistTests

    ''' <summary>
    ''' Rect is 4000 wide and 3000 deep. LShape joins a 4000-wide, 10000-high leg to a 10000-wide,
    ''' 4000-high foot.
    ''' </summary>
    Private Const Rect As String = "0,0 0,3000 4000,3000 4000,0"
    Private Const LShape As String = "0,0 0,10000 4000,10000 4000,4000 10000,4000 10000,0"

    Private Shared Function ToPoly(outline As String) As Poly
        ' Points are "x,y" pairs separated by single spaces.
        Return New Poly(outline.Split(" "c).Select(Function(s) New Point2D(CDbl(s.Split(","c)(0)), CDbl(s.Split(","c)(1)))).ToArray())
    End Function

    ''' <summary>
    ''' Each joist as "Type x,y x,y" (its centre line), sorted.
    ''' </summary>
    Private Shared Function Describe(joists As IEnumerable(Of Joist)) As String()
        ' Sorting with an ordinal comparison makes the comparison independent of the order the
        ' helper adds joists. Coordinates keep at most one decimal, formatted invariantly.
        Return joists.Select(Function(j) FormattableString.Invariant($"{j.JoistType} {j.JoistCentrePointStart.X:0.#},{j.JoistCentrePointStart.Y:0.#} {j.JoistCentrePointEnd.X:0.#},{j.JoistCentrePointEnd.Y:0.#}")).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray()
    End Function

    ''' <summary>
    ''' The given joists ("|" between) plus count upright Middle joists 400 apart from x, y1 to y2.
    ''' </summary>
    Private Shared Function Expected(others As String, x As Double, count As Integer, y1 As Double, y2 As Double) As String()
        ' For example, x = 425 and count = 9 give Middle rows at 425, 825, …, 3625, each running
        ' from y1 to y2.
        Dim rows = Enumerable.Range(0, count).Select(Function(k) FormattableString.Invariant($"Middle {x + 400 * k:0.#},{y1} {x + 400 * k:0.#},{y2}"))
        ' RemoveEmptyEntries lets "" stand for no extra joists.
        Return others.Split({"|"c}, StringSplitOptions.RemoveEmptyEntries).Concat(rows).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray()
    End Function

    <Theory>
    <InlineData(FloorSpecTypeEnum.Suspended, "Start 25,0 25,3000|End 3975,0 3975,3000", 425, 9)>
    <InlineData(FloorSpecTypeEnum.Slab, "End 3974,0 3974,3000", 375, 9)>
    <InlineData(FloorSpecTypeEnum.BeamBlock, "End 3799.5,0 3799.5,3000", 375, 9)>
    Public Sub CreateAnyShapeJoistLines_Rectangle_LaysJoistsAtTheCentresForEachFloorType(floorType As FloorSpecTypeEnum, others As String, firstMiddle As Double, middles As Integer)
        ' Suspended: a joist on each end edge. Slab and beam-and-block: the first joist one gap in
        ' and an End joist 1 in from the far edge, which beam-and-block moves midway into the
        ' last space (3600 to 3999).
        Dim joists As New List(Of Joist)
        ' With 400 centres and 50 width, Suspended puts Start and End centres 25 in from each
        ' edge, with nine Middle joists at 425 + 400k up to 3625 between them.
        JoistHelper.CreateAnyShapeJoistLines(floorType, ToPoly(Rect), 400, 50, 0, joists)
        Assert.Equal(Expected(others, firstMiddle, middles, 0, 3000), Describe(joists))
    End Sub

    <Theory>
    <InlineData("0,0 0,3000 4000,3000 4000,0", 0, "Start 25,0 25,3000")>
    <InlineData("0,0 0,3000 4000,3000 4000,0", 1, "Start 0,2975 4000,2975")>
    <InlineData("0,0 0,3000 4000,3000 4000,0", 2, "Start 3975,3000 3975,0")>
    <InlineData("0,0 0,3000 4000,3000 4000,0", 3, "Start 4000,25 0,25")>
    <InlineData("0,0 4000,0 4000,3000 0,3000", 0, "Start 4000,25 0,25")>
    <InlineData("0,0 4000,0 4000,3000 0,3000", 1, "Start 3975,3000 3975,0")>
    <InlineData("0,0 4000,0 4000,3000 0,3000", 2, "Start 0,2975 4000,2975")>
    <InlineData("0,0 4000,0 4000,3000 0,3000", 3, "Start 25,0 25,3000")>
    Public Sub CreateAnyShapeJoistLines_Rectangle_StartsAtTheChosenEdgeWhicheverWayTheOutlineRuns(outline As String, segment As Integer, startJoist As String)
        Dim joists As New List(Of Joist)
        ' Reversing the outline renumbers the edges. Left edge 0,0→0,3000 is segment 0 one way and
        ' segment 3 the other, and the Start joist runs in the direction of its edge.
        JoistHelper.CreateAnyShapeJoistLines(FloorSpecTypeEnum.Suspended, ToPoly(outline), 400, 50, segment, joists)
        Assert.Contains(startJoist, Describe(joists))
    End Sub

    <Theory>
    <InlineData(FloorSpecTypeEnum.None, 400, 3000)>
    <InlineData(FloorSpecTypeEnum.Suspended, 0, 3000)>
    <InlineData(FloorSpecTypeEnum.Suspended, 400, 50)>
    Public Sub CreateRectJoistLines_NoneFloorNoCentresOrNoDepth_GivesNoJoists(floorType As FloorSpecTypeEnum, centres As Double, depth As Double)
        Dim joists As List(Of Joist) = Nothing
        ' The list starts as Nothing, so the test passes only if the call assigns an empty list. A
        ' depth of 50, equal to the joist width, counts as too shallow.
        JoistHelper.CreateRectJoistLines(floorType, ToPoly($"0,0 0,{depth} 4000,{depth} 4000,0"), centres, 50, JoistOrientationEnum.Horizontal, JoistHorizontalDirectionEnum.BottomToTop, JoistVerticalDirectionEnum.LeftToRight, joists)
        Assert.Empty(joists)
    End Sub

    <Fact>
    Public Sub CreateAnyShapeJoistLines_LShapeSuspended_TrimsRowsToTheShapeWithEndJoistsOnTheParallelEdges()
        Dim joists As New List(Of Joist)
        ' Rows continue past the leg: 4025 + 400k for 15 rows ends at 9625 and is cut to the
        ' foot's 4000 height. End joists sit 25 inside the x = 4000 and x = 10000 edges.
        JoistHelper.CreateAnyShapeJoistLines(FloorSpecTypeEnum.Suspended, ToPoly(LShape), 400, 50, 0, joists)
        Dim wide = Expected("Start 25,0 25,10000|End 3975,10000 3975,4000|End 9975,4000 9975,0", 425, 9, 0, 10000)
        Assert.Equal(wide.Concat(Expected("", 4025, 15, 0, 4000)).OrderBy(Function(s) s, StringComparer.Ordinal), Describe(joists))
    End Sub

    <Fact>
    Public Sub CreateAnyShapeJoistLines_LShapeBeamBlock_StartsOneGapInWithNoEndJoists()
        Dim joists As New List(Of Joist)
        ' Beam-and-block starts at 375, one gap in, runs rows from 775 through 9975, and adds no
        ' End joists on either parallel edge.
        JoistHelper.CreateAnyShapeJoistLines(FloorSpecTypeEnum.BeamBlock, ToPoly(LShape), 400, 50, 0, joists)
        Dim wide = Expected("Start 375,0 375,10000", 775, 9, 0, 10000)
        Assert.Equal(wide.Concat(Expected("", 4375, 15, 0, 4000)).OrderBy(Function(s) s, StringComparer.Ordinal), Describe(joists))
    End Sub

    <Theory>
    <InlineData("0,0 0,10000 4000,10000 4000,4000 10060,4000 10060,0", 0, "Middle 9985,0 9985,4000", "End 3975,10000 3975,4000|End 10035,4000 10035,0")>
    <InlineData("0,0 0,10000 4000,10000 4000,4000 10050,4000 10050,0", 0, "Middle 10025,0 10025,4000", "End 3975,10000 3975,4000")>
    <InlineData("0,10000 2060,10000 2060,4000 6000,4000 6000,0 0,0", 5, "Middle 1985,0 1985,10000", "End 2035,0 2035,10000|End 5975,4000 5975,0")>
    Public Sub CreateAnyShapeJoistLines_JoistOverlappingAnEndJoist_IsPushedOneThicknessAwayOrTakesItsPlace(outline As String, segment As Integer, pushedRow As String, ends As String)
        ' 1: the row at 10000-10050 overlaps the End joist at 10010-10060 and is pushed back 40.
        ' 2: the row lies on the End joist's place, so that End joist is left out. 3: the row at
        ' 2000-2050 (the sixth joist, started from segment 5) is pushed back and, being longer,
        ' replaces the End joist on the 2060 edge.
        Dim joists As New List(Of Joist)
        JoistHelper.CreateAnyShapeJoistLines(FloorSpecTypeEnum.Suspended, ToPoly(outline), 400, 50, segment, joists)
        Assert.Contains(pushedRow, Describe(joists))
        ' A count of 0 makes Expected return only the End joists given, sorted as Describe sorts
        ' them.
        Assert.Equal(Expected(ends, 0, 0, 0, 0), Describe(joists).Where(Function(j) j.StartsWith("End")))
    End Sub

End Class
