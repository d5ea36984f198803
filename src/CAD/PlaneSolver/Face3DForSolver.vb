Imports GARTERO.Shared.Drawing

Namespace CAD.PlaneSolver

  Public Class Face3DForSolver
    Inherits Face3D

    Public Property BaseLine As ILine
    Public Property SolvedFace As Face3D

    Public Property IntersectionLines As List(Of Line) 'Intersection lines within and outside the Planes Extents.
    Public Property IntersectionFromBaseLineStart As Line 'IL closest to the start of the BaseLine.
    Public Property IntersectionFromBaseLineEnd As Line 'IL furthermost to the end of the BaseLine.

    Public Property IntersectionFromBaseLinePoly As Poly

    ''' <summary>
    ''' IntersectionLines starts as an empty list. SolvedFace and the other intersection properties
    ''' are left unset here.
    ''' </summary>
    Public Sub New(points As List(Of Point3D), baseLine As ILine)
      MyBase.New(points)
      Me.IntersectionLines = New List(Of Line)
      Me.BaseLine = baseLine
    End Sub

  End Class

End Namespace
