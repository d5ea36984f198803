Namespace [Shared].Drawing
    ''' <summary>
    ''' A point in plan, Y up. A value type: copies never share state.
    ''' </summary>
    Public Structure Point2D
        Public X As Double
        Public Y As Double

        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public Function ToTranslate(v As Vec2) As Point2D
            Return New Point2D(X + v.X, Y + v.Y)
        End Function

        Public Function ToTranslateXY(dx As Double, dy As Double) As Point2D
            Return New Point2D(X + dx, Y + dy)
        End Function

        ''' <summary>
        ''' Moves this point in place.
        ''' </summary>
        Public Sub Translate(v As Vec2)
            X += v.X
            Y += v.Y
        End Sub

        ''' <summary>
        ''' True when the points are no further apart than tolerance.
        ''' </summary>
        Public Function ApproxEqual(p As Point2D, tolerance As Double) As Boolean
            Return Distance(p) <= tolerance
        End Function

        Public Function Distance(p As Point2D) As Double
            Return GetVectorTo(p).Length
        End Function

        Public Function GetVectorTo(p As Point2D) As Vec2
            Return New Vec2(p.X - X, p.Y - Y)
        End Function

        Public Shared Operator +(a As Point2D, b As Point2D) As Point2D
            Return New Point2D(a.X + b.X, a.Y + b.Y)
        End Operator

        Public Shared Operator /(p As Point2D, d As Double) As Point2D
            Return New Point2D(p.X / d, p.Y / d)
        End Operator
    End Structure

    ''' <summary>
    ''' A point in space; Z is the height above the plan.
    ''' </summary>
    Public Structure Point3D
        Public X As Double
        Public Y As Double
        Public Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Sub New(p As Point2D, z As Double)
            Me.New(p.X, p.Y, z)
        End Sub

        Public Function ToPoint2D() As Point2D
            Return New Point2D(X, Y)
        End Function
    End Structure
End Namespace
