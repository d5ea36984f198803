Namespace [Shared].Drawing
    ''' <summary>
    ''' Plan geometry on points and lines.
    ''' </summary>
    Public NotInheritable Class Functions

        ''' <summary>
        ''' The length along b1-b2 that a1-a2 covers, when a1-a2 lies on the line through b1 and b2
        ''' (both its ends within tol of it); otherwise 0.
        ''' </summary>
        Public Shared Function GetLengthOverlappingForCoincidentLines(a1 As Point2D, a2 As Point2D, b1 As Point2D, b2 As Point2D, tol As Double) As Double
            Dim lenB As Double = b1.Distance(b2)
            If lenB = 0 OrElse PerpPointOnLine(b1, b2, a1).Distance(a1) > tol OrElse PerpPointOnLine(b1, b2, a2).Distance(a2) > tol Then Return 0
            Dim d As Vec2 = b1.GetVectorTo(b2)
            Dim t1 As Double = Dot(b1.GetVectorTo(a1), d) / lenB
            Dim t2 As Double = Dot(b1.GetVectorTo(a2), d) / lenB
            Return Math.Max(0, Math.Min(Math.Max(t1, t2), lenB) - Math.Max(Math.Min(t1, t2), 0))
        End Function

        ''' <summary>
        ''' The foot of the perpendicular from p to the (endless) line through s and e.
        ''' </summary>
        Public Shared Function PerpPointOnLine(s As Point2D, e As Point2D, p As Point2D) As Point2D
            Dim d As Vec2 = s.GetVectorTo(e)
            Dim t As Double = Dot(s.GetVectorTo(p), d) / Dot(d, d)
            Return s.ToTranslateXY(d.X * t, d.Y * t)
        End Function

        Friend Shared Function Dot(a As Vec2, b As Vec2) As Double
            Return a.X * b.X + a.Y * b.Y
        End Function

        Friend Shared Function Cross(a As Vec2, b As Vec2) As Double
            Return a.X * b.Y - a.Y * b.X
        End Function

        Friend Shared Function DistanceToSegment(p As Point2D, s As Point2D, e As Point2D) As Double
            Dim d As Vec2 = s.GetVectorTo(e)
            Dim len2 As Double = Dot(d, d)
            Dim t As Double = If(len2 = 0, 0, Math.Max(0, Math.Min(1, Dot(s.GetVectorTo(p), d) / len2)))
            Return p.Distance(s.ToTranslateXY(d.X * t, d.Y * t))
        End Function

        ''' <summary>
        ''' Sorted positions (0 at a, 1 at b) where the lines cross or touch a-b, with 0 and 1.
        ''' </summary>
        Friend Shared Function SplitParams(a As Point2D, b As Point2D, lines As IEnumerable(Of Line), tol As Double) As List(Of Double)
            Dim d As Vec2 = a.GetVectorTo(b)
            Dim len2 As Double = Dot(d, d)
            Dim ts As New List(Of Double) From {0.0, 1.0}
            If len2 = 0 Then Return ts
            For Each l In lines
                Dim e As Vec2 = l.GetVector()
                Dim denom As Double = Cross(d, e)
                Dim w As Vec2 = a.GetVectorTo(l.Start)
                If denom <> 0 Then
                    Dim t As Double = Cross(w, e) / denom
                    Dim u As Double = Cross(w, d) / denom
                    If t > 0 AndAlso t < 1 AndAlso u >= 0 AndAlso u <= 1 Then ts.Add(t)
                End If
                ' Ends of the other line on a-b: touching lines and overlapping collinear ones.
                For Each p In {l.Start, l.End}
                    Dim t As Double = Dot(a.GetVectorTo(p), d) / len2
                    If t > 0 AndAlso t < 1 AndAlso p.Distance(a.ToTranslateXY(d.X * t, d.Y * t)) <= tol Then ts.Add(t)
                Next
            Next
            ts.Sort()
            Return ts
        End Function

    End Class
End Namespace
