Imports GARTERO.Shared.Drawing

Namespace [Shared].CAD.RoomResolver.Model
    ''' <summary>
    ''' Which side of a line faces out of the building.
    ''' </summary>
    Public Enum ExternalSideEnum
        Outside
        Inside
    End Enum

    ''' <summary>
    ''' Which sides of a line may bound a room.
    ''' </summary>
    Public Enum ValidSidesEnum
        Both
    End Enum

    ''' <summary>
    ''' The lines a Resolver finds rooms between.
    ''' </summary>
    Public Class LineSet
        Private ReadOnly _lines As New List(Of Line)

        ''' <summary>
        ''' Starts with the given lines, or empty when lines is Nothing.
        ''' </summary>
        Public Sub New(lines As IEnumerable(Of Line))
            If lines IsNot Nothing Then _lines.AddRange(lines)
        End Sub

        ''' <summary>
        ''' Adds a line. The layer, side and valid-side values describe the line for the caller;
        ''' this resolver treats every line alike (lines that overlap count once).
        ''' </summary>
        Public Sub Add(layer As Integer, line As Line, externalSide As ExternalSideEnum, validSides As ValidSidesEnum)
            _lines.Add(line)
        End Sub

        ''' <summary>
        ''' The lines of the set.
        ''' </summary>
        Public Function OutputLines() As List(Of Line)
            Return _lines
        End Function
    End Class
End Namespace
