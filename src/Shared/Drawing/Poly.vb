Namespace [Shared].Drawing
    ''' <summary>
    ''' A closed outline in plan through the given points; Lines(i) runs from point i to the next.
    ''' </summary>
    Public Class Poly
        Private ReadOnly _points As List(Of Point2D)

        Public Sub New(points As Point2D())
            _points = points.ToList()
            Lines = New List(Of Line)
            For i As Integer = 0 To _points.Count - 1
                Lines.Add(New Line(_points(i), _points((i + 1) Mod _points.Count)))
            Next
        End Sub

        Public ReadOnly Property Lines As List(Of Line)

        Public ReadOnly Property SegmentCount As Integer
            Get
                Return Lines.Count
            End Get
        End Property

        ''' <summary>
        ''' Positive when the points run anticlockwise (Y up).
        ''' </summary>
        Friend ReadOnly Property SignedArea As Double
            Get
                Dim sum As Double = 0
                For Each l In Lines
                    sum += Functions.Cross(New Vec2(l.Start.X, l.Start.Y), New Vec2(l.End.X, l.End.Y))
                Next
                Return sum / 2
            End Get
        End Property

        Public ReadOnly Property IsClockwise As Boolean
            Get
                Return SignedArea < 0
            End Get
        End Property

        ''' <summary>
        ''' True for four edges that are strictly horizontal and vertical in turn: an upright
        ''' rectangle. A rectangle turned even slightly is not.
        ''' </summary>
        Public ReadOnly Property IsRectangular As Boolean
            Get
                If SegmentCount <> 4 Then Return False
                For i As Integer = 0 To 3
                    Dim h As Boolean = Lines(i).IsHorizontal(0.000000001)
                    If h = Lines(i).IsVertical(0.000000001) OrElse h = Lines((i + 1) Mod 4).IsHorizontal(0.000000001) Then Return False
                Next
                Return True
            End Get
        End Property

        Public Function GetExtents() As Extents
            Return New Extents(_points.Min(Function(p) p.X), _points.Min(Function(p) p.Y), _points.Max(Function(p) p.X), _points.Max(Function(p) p.Y))
        End Function

        ''' <summary>
        ''' Even-odd test; a point on an edge may fall either way.
        ''' </summary>
        Public Function IsPointInside(pt As Point2D) As Boolean
            Dim inside As Boolean = False
            For Each l In Lines
                If (l.Start.Y > pt.Y) <> (l.End.Y > pt.Y) AndAlso
                   pt.X < l.Start.X + (pt.Y - l.Start.Y) * (l.End.X - l.Start.X) / (l.End.Y - l.Start.Y) Then
                    inside = Not inside
                End If
            Next
            Return inside
        End Function

        ''' <summary>
        ''' True when both outlines pass through the same corners (to 0.001) in the same cyclic
        ''' order, whichever corner they start at and whichever way they run.
        ''' </summary>
        Public Function DoesOutlineMatch(other As Poly) As Boolean
            Dim n As Integer = _points.Count
            If n = 0 OrElse n <> other._points.Count Then Return False
            Dim j As Integer = other._points.FindIndex(Function(p) p.ApproxEqual(_points(0), 0.001))
            If j < 0 Then Return False
            For Each dirn In {1, n - 1}
                Dim match As Boolean = True
                For i As Integer = 1 To n - 1
                    If Not _points(i).ApproxEqual(other._points((j + i * dirn) Mod n), 0.001) Then match = False : Exit For
                Next
                If match Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' True when the outlines come within tol of each other or one holds a corner of the other.
        ''' </summary>
        Public Function DoesPolyIntersect(other As Poly, tol As Double) As Boolean
            For Each a In Lines
                For Each b In other.Lines
                    If Functions.SplitParams(a.Start, a.End, {b}, tol).Count > 2 OrElse
                       Functions.DistanceToSegment(a.Start, b.Start, b.End) <= tol OrElse
                       Functions.DistanceToSegment(b.Start, a.Start, a.End) <= tol Then Return True
                Next
            Next
            Return _points.Any(Function(p) other.IsPointInside(p)) OrElse other._points.Any(Function(p) IsPointInside(p))
        End Function
    End Class

    ''' <summary>
    ''' An upright bounding box.
    ''' </summary>
    Public Class Extents
        Private ReadOnly _minX, _minY, _maxX, _maxY As Double

        Public Sub New(minX As Double, minY As Double, maxX As Double, maxY As Double)
            _minX = minX
            _minY = minY
            _maxX = maxX
            _maxY = maxY
        End Sub

        Public ReadOnly Property Width As Double
            Get
                Return _maxX - _minX
            End Get
        End Property

        Public ReadOnly Property Height As Double
            Get
                Return _maxY - _minY
            End Get
        End Property

        Public ReadOnly Property BottomMid As Point2D
            Get
                Return New Point2D((_minX + _maxX) / 2, _minY)
            End Get
        End Property

        Public ReadOnly Property TopMid As Point2D
            Get
                Return New Point2D((_minX + _maxX) / 2, _maxY)
            End Get
        End Property

        Public ReadOnly Property LeftMid As Point2D
            Get
                Return New Point2D(_minX, (_minY + _maxY) / 2)
            End Get
        End Property

        Public ReadOnly Property RightMid As Point2D
            Get
                Return New Point2D(_maxX, (_minY + _maxY) / 2)
            End Get
        End Property
    End Class
End Namespace
