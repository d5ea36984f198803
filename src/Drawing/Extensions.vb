' Converts a shared Point2D into a WPF Point by copying its X and Y coordinates.
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports GARTERO.Shared.Drawing

Namespace Drawing
Public Module Extensions
    <Extension>
    Public Function ToPoint(pt As Point2D) As Point
        Return New Point(pt.X, pt.Y)
    End Function
End Module
End Namespace
