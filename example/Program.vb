Imports System.Globalization
Imports GARTERO.CAD.Joists
Imports GARTERO.CAD.PlaneSolver
Imports GARTERO.Roofing
Imports GARTERO.Shared.Drawing

''' <summary>
''' A host's part: reads an outline and a pitch, solves the roof faces over it and lays floor
''' joists in it.
''' Usage: Example.exe pitch x,y x,y x,y ...   (the outline's corners in millimetres, pitch in degrees)
''' </summary>
Module Program

    ''' <summary>
    ''' A roof line as the host keeps it: an eaves line at the default pitch.
    ''' </summary>
    Private Class RoofLine
        Inherits Line
        Implements IRoofLine

        Public Sub New(start As Point2D, [end] As Point2D)
            MyBase.New(start, [end])
        End Sub

        Public ReadOnly Property RoofLineType As RoofLineTypeEnum Implements IRoofLine.RoofLineType
        Public Property Pitch As Double? Implements IRoofLine.Pitch
        Public Property Height As Double Implements IRoofLine.Height
    End Class

    Function Main(args As String()) As Integer
        If args.Length < 4 Then
            Console.Error.WriteLine("Usage: Example.exe pitch x,y x,y x,y ...")
            Return 2
        End If
        Dim inv As CultureInfo = CultureInfo.InvariantCulture
        Dim pitch As Double = Double.Parse(args(0), inv)
        Dim pts As Point2D() = args.Skip(1).Select(Function(a) New Point2D(Double.Parse(a.Split(","c)(0), inv), Double.Parse(a.Split(","c)(1), inv))).ToArray()
        ' The library takes outlines clockwise: each line's right-hand normal points inward.
        If Not New Poly(pts).IsClockwise Then Array.Reverse(pts)
        Dim outline As New Poly(pts)

        Dim roofLines As List(Of IRoofLine) = outline.Lines.Select(Function(l) CType(New RoofLine(l.Start, l.End), IRoofLine)).ToList()
        Dim faces = PlaneSolver.SolveRoof(roofLines, outline.GetExtents(), pitch, 600)
        Console.WriteLine("{0} roof faces", faces.Count)
        For Each face In faces
            Console.WriteLine("  face: " & String.Join("  ", face.Points.Select(Function(p) String.Format(inv, "({0:0.#},{1:0.#},{2:0.#})", p.X, p.Y, p.Z))))
        Next

        Dim joists As New List(Of Joist)
        JoistHelper.CreateAnyShapeJoistLines(FloorSpecTypeEnum.Suspended, outline, 400, 50, 0, joists)
        Console.WriteLine("{0} joists (suspended floor, 400 centres, 50 thick)", joists.Count)
        For Each j In joists
            Console.WriteLine(String.Format(inv, "  {0}: ({1:0.#},{2:0.#}) to ({3:0.#},{4:0.#})", j.JoistType, j.JoistCentrePointStart.X, j.JoistCentrePointStart.Y, j.JoistCentrePointEnd.X, j.JoistCentrePointEnd.Y))
        Next
        Return 0
    End Function

End Module
