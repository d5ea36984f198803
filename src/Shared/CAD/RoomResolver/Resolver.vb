Imports GARTERO.Shared.CAD.RoomResolver.Model
Imports GARTERO.Shared.Drawing

Namespace [Shared].CAD.RoomResolver
    ''' <summary>
    ''' Finds rooms: the closed regions that the lines of a line set bound and that hold a seed
    ''' point. Lines are split where they cross or touch; loose ends bound nothing.
    ''' </summary>
    Public Class Resolver
        Private ReadOnly _lines As New List(Of Line)

        ''' <summary>
        ''' Rooms smaller than this area are dropped.
        ''' </summary>
        Public Property MinimumRoomArea As Double

        ''' <summary>
        ''' Line ends and crossings closer than this are one point.
        ''' </summary>
        Public Property Tolerance1 As Double = 0.001

        ' Settings callers give; this resolver does not need them.
        Public Property MinimumDistinctExternalReferencesRequired As Integer
        Public Property Tolerance2 As Double
        Public Property LineGapTolerance As Double
        Public Property ExternalFootprintTolerance As Double
        Public Property RoomCompletionTolerance As Double
        Public Property ResolveAllSpacing As Double

        ''' <summary>
        ''' The rooms the last Start found, one per region, in seed order.
        ''' </summary>
        Public ReadOnly Property Rooms As New List(Of Room)

        ''' <summary>
        ''' Takes the set's lines, after dropping those taken before when clear is True.
        ''' </summary>
        Public Sub SetLineSet(lineSet As LineSet, clear As Boolean)
            If clear Then _lines.Clear()
            _lines.AddRange(lineSet.OutputLines())
        End Sub

        ''' <summary>
        ''' Forgets the lines and the rooms.
        ''' </summary>
        Public Sub Reset()
            _lines.Clear()
            Rooms.Clear()
        End Sub

        ''' <summary>
        ''' Finds the room around each seed point.
        ''' </summary>
        Public Sub Start(seeds As List(Of Point2D))
            Rooms.Clear()
            Dim pts As New List(Of Point2D)
            Dim links As New List(Of HashSet(Of Integer))
            Dim indexOf = Function(p As Point2D) As Integer
                              Dim i As Integer = pts.FindIndex(Function(q) q.ApproxEqual(p, Tolerance1))
                              If i >= 0 Then Return i
                              pts.Add(p)
                              links.Add(New HashSet(Of Integer))
                              Return pts.Count - 1
                          End Function

            ' Split every line where others cross or touch it; the pieces are the graph's edges.
            For Each l In _lines
                Dim ts As List(Of Double) = Functions.SplitParams(l.Start, l.End, _lines, Tolerance1)
                Dim d As Vec2 = l.GetVector()
                Dim prev As Integer = indexOf(l.Start)
                For Each t In ts.Skip(1)
                    Dim cur As Integer = indexOf(l.Start.ToTranslateXY(d.X * t, d.Y * t))
                    If cur <> prev Then
                        links(prev).Add(cur)
                        links(cur).Add(prev)
                    End If
                    prev = cur
                Next
            Next

            ' Loose ends bound no region: drop them until none is left.
            Dim pruned As Boolean = True
            While pruned
                pruned = False
                For i As Integer = 0 To pts.Count - 1
                    If links(i).Count = 1 Then
                        links(links(i).First()).Remove(i)
                        links(i).Clear()
                        pruned = True
                    End If
                Next
            End While

            ' Each point's neighbours anticlockwise by angle.
            Dim around As New List(Of List(Of Integer))
            For i As Integer = 0 To pts.Count - 1
                Dim p As Point2D = pts(i)
                around.Add(links(i).OrderBy(Function(j) Math.Atan2(pts(j).Y - p.Y, pts(j).X - p.X)).ToList())
            Next

            ' Walk each region keeping it on the left: at each point turn onto the neighbour just
            ' clockwise of the way back. Regions come out anticlockwise, the outer boundary clockwise.
            Dim regions As New List(Of Poly)
            Dim walked As New HashSet(Of Tuple(Of Integer, Integer))
            For u As Integer = 0 To pts.Count - 1
                For Each v In around(u)
                    If walked.Contains(Tuple.Create(u, v)) Then Continue For
                    Dim outline As New List(Of Point2D)
                    Dim a As Integer = u, b As Integer = v
                    While walked.Add(Tuple.Create(a, b))
                        outline.Add(pts(a))
                        Dim k As Integer = around(b).IndexOf(a)
                        Dim c As Integer = around(b)((k + around(b).Count - 1) Mod around(b).Count)
                        a = b
                        b = c
                    End While
                    Dim region As New Poly(outline.ToArray())
                    If region.SignedArea > 0 Then regions.Add(region)
                Next
            Next

            ' The room around a seed is the smallest region that holds it.
            For Each seed In seeds
                Dim region As Poly = regions.Where(Function(r) r.IsPointInside(seed)).OrderBy(Function(r) r.SignedArea).FirstOrDefault()
                If region Is Nothing OrElse region.SignedArea < MinimumRoomArea Then Continue For
                If Rooms.Any(Function(r) r.Region Is region) Then Continue For
                Rooms.Add(New Room(region, Tolerance1))
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A room: its outline without corners that lie on a straight run.
    ''' </summary>
    Public Class Room
        Private ReadOnly _pts As New List(Of Point2D)

        Friend Sub New(region As Poly, tol As Double)
            Me.Region = region
            For i As Integer = 0 To region.SegmentCount - 1
                Dim l As Line = region.Lines(i)
                Dim prev As Line = region.Lines((i + region.SegmentCount - 1) Mod region.SegmentCount)
                If Functions.DistanceToSegment(l.Start, prev.Start, l.End) > tol Then _pts.Add(l.Start)
            Next
            Lines = New Poly(_pts.ToArray()).Lines
        End Sub

        Friend ReadOnly Property Region As Poly

        Public ReadOnly Property Lines As List(Of Line)

        Public Function GetPts() As IEnumerable(Of Point2D)
            Return _pts
        End Function
    End Class
End Namespace
