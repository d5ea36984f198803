Namespace [Shared].Drawing
    ''' <summary>
    ''' A line from Start to End in plan.
    ''' </summary>
    Public Interface ILine
        ReadOnly Property Start As Point2D
        ReadOnly Property [End] As Point2D
        ReadOnly Property Length As Double
        ReadOnly Property MidPoint As Point2D
        Function GetNormal2() As Vec2
        Function GetVector() As Vec2
    End Interface

    ''' <summary>
    ''' A line segment. GetNormal2 is the right-hand normal, so it points inward along the edges of a
    ''' clockwise outline; GetNormal1 points the other way.
    ''' </summary>
    Public Class Line
        Implements ILine

        Public Sub New(start As Point2D, [end] As Point2D)
            Me.Start = start
            Me.End = [end]
        End Sub

        Public Property Start As Point2D Implements ILine.Start
        Public Property [End] As Point2D Implements ILine.End

        Public ReadOnly Property Length As Double Implements ILine.Length
            Get
                Return Start.Distance([End])
            End Get
        End Property

        Public ReadOnly Property MidPoint As Point2D Implements ILine.MidPoint
            Get
                Return (Start + [End]) / 2
            End Get
        End Property

        Public Function GetVector() As Vec2 Implements ILine.GetVector
            Return Start.GetVectorTo([End])
        End Function

        Public Function GetNormal1() As Vec2
            Return GetVector().GetNormal1()
        End Function

        Public Function GetNormal2() As Vec2 Implements ILine.GetNormal2
            Return GetVector().GetNormal2()
        End Function

        ''' <summary>
        ''' True when the line's direction is within tol (as a sine) of horizontal.
        ''' </summary>
        Public Function IsHorizontal(tol As Double) As Boolean
            Return Math.Abs(GetVector().ToSetMagnitude(1.0).Y) <= tol
        End Function

        Public Function IsVertical(tol As Double) As Boolean
            Return Math.Abs(GetVector().ToSetMagnitude(1.0).X) <= tol
        End Function

        ''' <summary>
        ''' True when the directions agree, either way round, to within tol (as a sine).
        ''' </summary>
        Public Function IsParallel(other As Line, tol As Double) As Boolean
            Return Math.Abs(Functions.Cross(GetVector().ToSetMagnitude(1.0), other.GetVector().ToSetMagnitude(1.0))) <= tol
        End Function

        Public Function ToTranslate(v As Vec2) As Line
            Return New Line(Start.ToTranslate(v), [End].ToTranslate(v))
        End Function
    End Class
End Namespace
