Imports GARTERO.Extensions

Public Class MathExtensionsTests

    <Theory>
    <InlineData(47.5, 10, 40.0)>
    <InlineData(40.0, 10, 40.0)>
    Public Sub RoundDownToNearest_DropsTheRemainder(value As Double, nearest As Integer, expected As Double)
        ' 47.5 with a step of 10 loses its remainder of 7.5 and becomes 40, while 40 is already on
        ' a step and stays 40.
        Assert.Equal(expected, MathExtensions.RoundDownToNearest(value, nearest))
    End Sub

    <Theory>
    <InlineData(41.0, 10, 50.0)>
    <InlineData(40.0, 10, 40.0)>
    Public Sub RounUpToNearest_GoesToTheNextStep(value As Double, nearest As Integer, expected As Double)
        ' 41 moves up to the next step, 50, while 40 is already a multiple of 10 and stays at 40
        ' rather than moving to 50.
        Assert.Equal(expected, MathExtensions.RounUpToNearest(value, nearest))
    End Sub

End Class
