Namespace [Shared].Drawing
    ''' <summary>
    ''' Cuts a line against an outline.
    ''' </summary>
    Public NotInheritable Class TrimLines

        ''' <summary>
        ''' Inside keeps the pieces within the outline, and the pieces that run along its edges.
        ''' </summary>
        Public Enum TrimModeEnum
            Inside
        End Enum

        ''' <summary>
        ''' Appends to output the pieces of a-b that mode keeps, joining pieces that meet.
        ''' </summary>
        Public Shared Sub TrimLine(poly As Poly, a As Point2D, b As Point2D, mode As TrimModeEnum, output As List(Of Line), tol As Double)
            Dim ts As List(Of Double) = Functions.SplitParams(a, b, poly.Lines, tol)
            Dim d As Vec2 = a.GetVectorTo(b)
            Dim len As Double = d.Length
            Dim current As Line = Nothing
            For i As Integer = 1 To ts.Count - 1
                If (ts(i) - ts(i - 1)) * len <= tol Then Continue For
                Dim p0 As Point2D = a.ToTranslateXY(d.X * ts(i - 1), d.Y * ts(i - 1))
                Dim p1 As Point2D = a.ToTranslateXY(d.X * ts(i), d.Y * ts(i))
                Dim mid As Point2D = (p0 + p1) / 2
                Dim onEdge As Boolean = poly.Lines.Any(Function(l) Functions.DistanceToSegment(mid, l.Start, l.End) <= tol)
                Dim keep As Boolean = onEdge OrElse poly.IsPointInside(mid)
                If Not keep Then
                    current = Nothing
                ElseIf current IsNot Nothing AndAlso current.End.ApproxEqual(p0, tol) Then
                    current.End = p1
                Else
                    current = New Line(p0, p1)
                    output.Add(current)
                End If
            Next
        End Sub

    End Class
End Namespace
