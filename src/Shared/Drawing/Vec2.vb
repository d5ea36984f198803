Namespace [Shared].Drawing
    ''' <summary>
    ''' A vector in plan, Y up. A value type, so SetMagnitude on a copy (of Up, say) changes only
    ''' that copy.
    ''' </summary>
    Public Structure Vec2
        Public X As Double
        Public Y As Double

        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub

        Public Shared ReadOnly Property Up As Vec2
            Get
                Return New Vec2(0, 1)
            End Get
        End Property

        Public Shared ReadOnly Property Down As Vec2
            Get
                Return New Vec2(0, -1)
            End Get
        End Property

        Public Shared ReadOnly Property Left As Vec2
            Get
                Return New Vec2(-1, 0)
            End Get
        End Property

        Public Shared ReadOnly Property Right As Vec2
            Get
                Return New Vec2(1, 0)
            End Get
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(X * X + Y * Y)
            End Get
        End Property

        ''' <summary>
        ''' Returns a vector of the same direction and length d.
        ''' </summary>
        Public Function ToSetMagnitude(d As Double) As Vec2
            Dim len As Double = Length
            Return New Vec2(X / len * d, Y / len * d)
        End Function

        Public Sub SetMagnitude(d As Double)
            Dim v As Vec2 = ToSetMagnitude(d)
            X = v.X
            Y = v.Y
        End Sub

        Public Function ToInvert() As Vec2
            Return New Vec2(-X, -Y)
        End Function

        Public ReadOnly Property IsHorizontal As Boolean
            Get
                Return Math.Abs(Y) <= 0.000000001 * Length
            End Get
        End Property

        Public ReadOnly Property IsRight As Boolean
            Get
                Return X > 0
            End Get
        End Property

        Public ReadOnly Property IsDown As Boolean
            Get
                Return Y < 0
            End Get
        End Property

        ''' <summary>
        ''' The unit normal to the left (a quarter turn anticlockwise).
        ''' </summary>
        Public Function GetNormal1() As Vec2
            Return New Vec2(-Y, X).ToSetMagnitude(1.0)
        End Function

        ''' <summary>
        ''' The unit normal to the right (a quarter turn clockwise): inward for a clockwise outline.
        ''' </summary>
        Public Function GetNormal2() As Vec2
            Return New Vec2(Y, -X).ToSetMagnitude(1.0)
        End Function

        Public Shared Operator +(a As Vec2, b As Vec2) As Vec2
            Return New Vec2(a.X + b.X, a.Y + b.Y)
        End Operator
    End Structure

    ''' <summary>
    ''' A point on a plane as Plane.ProjectPointToSurface gives it.
    ''' </summary>
    Public Structure Vec3
        Public X As Double
        Public Y As Double
        Public Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub

        Public Function ToPoint3D() As Point3D
            Return New Point3D(X, Y, Z)
        End Function
    End Structure
End Namespace
