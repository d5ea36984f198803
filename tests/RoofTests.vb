Imports GARTERO.CAD.PlaneSolver
Imports GARTERO.Roofing
Imports GARTERO.Shared.Drawing

Public Class RoofTests

    ''' <summary>
    ''' A host's roof line: an edge of its outline with a type and an optional pitch.
    ''' </summary>
    Private Class RoofLine
        Inherits Line
        Implements IRoofLine

        ''' <summary>
        ''' Start and end go to the Line base. Type and pitch are stored so the solver can read them
        ''' through IRoofLine.
        ''' </summary>
        Public Sub New(start As Point2D, [end] As Point2D, type As RoofLineTypeEnum, pitch As Double?)
            MyBase.New(start, [end])
            RoofLineType = type
            Me.Pitch = pitch
        End Sub

        Public ReadOnly Property RoofLineType As RoofLineTypeEnum Implements IRoofLine.RoofLineType
        Public Property Pitch As Double? Implements IRoofLine.Pitch
        Public Property Height As Double Implements IRoofLine.Height
    End Class

    ''' <summary>
    ''' Solves the roof over a clockwise outline ("x,y x,y ..."), the first edge with the given type
    ''' and pitch, and returns each face's corners as "x,y,z" sorted.
    ''' </summary>
    Private Shared Function Solve(outline As String, pitch As Double, Optional firstType As RoofLineTypeEnum = RoofLineTypeEnum.Eaves, Optional firstPitch As Double? = Nothing) As String()
        ' Points are separated by spaces and coordinates by commas, so "0,0 0,6000" gives two
        ' points.
        Dim poly As New Poly(outline.Split(" "c).Select(Function(s) New Point2D(CDbl(s.Split(","c)(0)), CDbl(s.Split(","c)(1)))).ToArray())
        ' The index passed to Select marks edge 0, which the expected faces show to be the one
        ' from the first point to the second. Only that edge gets firstType and firstPitch, and
        ' every other edge is Eaves with a Nothing pitch, so the default pitch applies to it.
        Dim lines As List(Of IRoofLine) = poly.Lines.Select(Function(l, i) CType(New RoofLine(l.Start, l.End, If(i = 0, firstType, RoofLineTypeEnum.Eaves), If(i = 0, firstPitch, Nothing)), IRoofLine)).ToList()
        Dim faces As List(Of Face3D) = PlaneSolver.SolveRoof(lines, poly.GetExtents(), pitch, 600)
        ' CLng rounds each coordinate to the nearest whole number, so a height such as 1732.05
        ' compares as 1732.
        Return Sorted(faces.Select(Function(f) String.Join(" ", f.Points.Select(Function(p) $"{CLng(p.X)},{CLng(p.Y)},{CLng(p.Z)}"))))
    End Function

    <Fact>
    Public Sub SolveRoof_ARoofLineGivenTwice_StillSolvesTheOtherFaces()
        ' A 10000 by 6000 rectangle whose first edge is added to the list a second time.
        Dim poly As New Poly({New Point2D(0, 0), New Point2D(0, 6000), New Point2D(10000, 6000), New Point2D(10000, 0)})
        Dim lines As List(Of IRoofLine) = poly.Lines.Select(Function(l) CType(New RoofLine(l.Start, l.End, RoofLineTypeEnum.Eaves, Nothing), IRoofLine)).ToList()
        lines.Add(New RoofLine(lines(0).Start, lines(0).End, RoofLineTypeEnum.Eaves, Nothing))
        Dim faces = PlaneSolver.SolveRoof(lines, poly.GetExtents(), 30, 600)
        ' Four faces are expected, the same as for the plain rectangle, so the repeated edge adds
        ' no face of its own.
        Assert.Equal(4, faces.Count)
    End Sub

    ''' <summary>
    ''' Corners are sorted within each face, and then the faces are sorted, both by ordinal order.
    ''' Both sides of each assertion go through this, so neither the solver's corner order nor its
    ''' face order affects the result.
    ''' </summary>
    Private Shared Function Sorted(faces As IEnumerable(Of String)) As String()
        Return faces.Select(Function(f) String.Join(" ", f.Split(" "c).OrderBy(Function(c) c, StringComparer.Ordinal))).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray()
    End Function

    <Fact>
    Public Sub SolveRoof_RectangleOfEaves_GivesHippedRoofOfTwoTrapezoidsAndTwoTrianglesAtThePitch()
        ' Pitch 30: the ridge, 3000 in from the long eaves, is 3000 * tan 30 = 1732 high.
        Assert.Equal(Sorted({"0,0,0 0,6000,0 3000,3000,1732",
                             "10000,0,0 10000,6000,0 7000,3000,1732",
                             "0,0,0 10000,0,0 7000,3000,1732 3000,3000,1732",
                             "0,6000,0 10000,6000,0 7000,3000,1732 3000,3000,1732"}),
                     Solve("0,0 0,6000 10000,6000 10000,0", 30))
    End Sub

    <Fact>
    Public Sub SolveRoof_LShape_GivesSixFacesMeetingAtTheValley()
        ' Each wing is 4000 wide, so its ridge is 2000 in from the eaves and 2000 * tan 45 = 2000
        ' high. The two ridges meet over the inner corner at 2000,2000.
        Assert.Equal(Sorted({"0,10000,0 4000,10000,0 2000,8000,2000",
                             "10000,4000,0 10000,0,0 8000,2000,2000",
                             "4000,10000,0 4000,4000,0 2000,2000,2000 2000,8000,2000",
                             "4000,4000,0 10000,4000,0 8000,2000,2000 2000,2000,2000",
                             "0,0,0 0,10000,0 2000,8000,2000 2000,2000,2000",
                             "0,0,0 10000,0,0 8000,2000,2000 2000,2000,2000"}),
                     Solve("0,0 0,10000 4000,10000 4000,4000 10000,4000 10000,0", 45))
    End Sub

    <Fact>
    Public Sub SolveRoof_GableLine_GetsNoFaceAndTheSlopesRunToIt()
        ' The gable edge at x = 0 yields no face, and the ridge runs right to it at 0,3000. At 45
        ' degrees the height is 3000 * tan 45 = 3000.
        Assert.Equal(Sorted({"10000,0,0 10000,6000,0 7000,3000,3000",
                             "0,0,0 10000,0,0 7000,3000,3000 0,3000,3000",
                             "0,6000,0 10000,6000,0 7000,3000,3000 0,3000,3000"}),
                     Solve("0,0 0,6000 10000,6000 10000,0", 45, RoofLineTypeEnum.Gable))
    End Sub

    <Fact>
    Public Sub SolveRoof_LinePitch_OverridesTheDefaultForThatLinesFace()
        ' The end at 60 meets the sides at 30 where 1000 * tan 60 = 3000 * tan 30 = 1732.
        Assert.Equal(Sorted({"0,0,0 0,6000,0 1000,3000,1732",
                             "10000,0,0 10000,6000,0 7000,3000,1732",
                             "0,0,0 10000,0,0 7000,3000,1732 1000,3000,1732",
                             "0,6000,0 10000,6000,0 7000,3000,1732 1000,3000,1732"}),
                     Solve("0,0 0,6000 10000,6000 10000,0", 30, firstPitch:=60))
    End Sub

End Class
