Namespace [Shared].Drawing
    ''' <summary>
    ''' A flat face in space through its corner points; its plane is taken from the first three.
    ''' </summary>
    Public Class Face3D

        Public Sub New(points As List(Of Point3D))
            Me.Points = points
            Me.Plane = New Plane(points(0), points(1), points(2))
        End Sub

        Public ReadOnly Property Points As List(Of Point3D)

        Public ReadOnly Property Plane As Plane

        ''' <summary>
        ''' The face's outline in plan.
        ''' </summary>
        Public Function GetPoly() As Poly
            Return New Poly(Points.Select(Function(p) p.ToPoint2D()).ToArray())
        End Function

        ''' <summary>
        ''' Where the other plane meets this one, within this face's plan outline: the two ends of
        ''' that segment (for a convex face), or an empty list when the planes do not meet there.
        ''' </summary>
        Public Function GetPlaneIntersection(other As Plane) As List(Of Point3D)
            Dim result As New List(Of Point3D)
            ' Plan points where the heights agree: a * x + b * y + c = 0.
            Dim a As Double = other.A / other.C - Plane.A / Plane.C
            Dim b As Double = other.B / other.C - Plane.B / Plane.C
            Dim c As Double = Plane.D / Plane.C - other.D / other.C
            Dim n As Double = Math.Sqrt(a * a + b * b)
            If n < 0.000000001 Then Return result
            Dim f = Function(p As Point2D) (a * p.X + b * p.Y + c) / n
            Dim cuts As New List(Of Point2D)
            For Each l In GetPoly().Lines
                Dim fs As Double = f(l.Start), fe As Double = f(l.End)
                If Math.Abs(fs) < 0.000000001 Then
                    cuts.Add(l.Start)
                ElseIf Math.Sign(fs) = -Math.Sign(fe) Then
                    Dim t As Double = fs / (fs - fe)
                    cuts.Add(l.Start.ToTranslateXY((l.End.X - l.Start.X) * t, (l.End.Y - l.Start.Y) * t))
                End If
            Next
            If cuts.Count < 2 Then Return result
            ' The ends are the cuts furthest apart along the line's direction (-b, a).
            Dim ordered = cuts.OrderBy(Function(p) a * p.Y - b * p.X).ToList()
            For Each p In {ordered.First(), ordered.Last()}
                result.Add(Plane.ProjectPointToSurface(New Point3D(p, 0.0)).ToPoint3D())
            Next
            If result(0).ToPoint2D().ApproxEqual(result(1).ToPoint2D(), 0.000000001) Then result.Clear()
            Return result
        End Function

    End Class

    ''' <summary>
    ''' The plane A * x + B * y + C * z = D. It must not be upright (C is not 0).
    ''' </summary>
    Public Class Plane
        Friend ReadOnly A, B, C, D As Double

        Public Sub New(p1 As Point3D, p2 As Point3D, p3 As Point3D)
            Dim ux As Double = p2.X - p1.X, uy As Double = p2.Y - p1.Y, uz As Double = p2.Z - p1.Z
            Dim vx As Double = p3.X - p1.X, vy As Double = p3.Y - p1.Y, vz As Double = p3.Z - p1.Z
            A = uy * vz - uz * vy
            B = uz * vx - ux * vz
            C = ux * vy - uy * vx
            D = A * p1.X + B * p1.Y + C * p1.Z
        End Sub

        ''' <summary>
        ''' The point of the plane straight above or below p (p's Z is ignored).
        ''' </summary>
        Public Function ProjectPointToSurface(p As Point3D) As Vec3
            Return New Vec3(p.X, p.Y, (D - A * p.X - B * p.Y) / C)
        End Function
    End Class
End Namespace
