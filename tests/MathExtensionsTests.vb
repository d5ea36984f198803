Imports GARTERO.Extensions

Public Class MathExtensionsTests

    <Fact>
    Public Sub RoundDownToNearest10_GroupsByTens()
        Assert.Equal(40.0, MathExtensions.RoundDownToNearest10(47))
    End Sub

    <Theory>
    <InlineData(47.5, 10, 40.0)>
    <InlineData(40.0, 10, 40.0)>
    Public Sub RoundDownToNearest_DropsTheRemainder(value As Double, nearest As Integer, expected As Double)
        Assert.Equal(expected, MathExtensions.RoundDownToNearest(value, nearest))
    End Sub

    <Theory>
    <InlineData(41.0, 10, 50.0)>
    <InlineData(40.0, 10, 40.0)>
    Public Sub RounUpToNearest_GoesToTheNextStep(value As Double, nearest As Integer, expected As Double)
        Assert.Equal(expected, MathExtensions.RounUpToNearest(value, nearest))
    End Sub

    <Fact>
    Public Sub FixedStepWrappers_UseTensAndHundreds()
        Assert.Equal(50.0, MathExtensions.RounUpToNearest10(41))
        Assert.Equal(200.0, MathExtensions.RoundDownToNearest100(250))
        Assert.Equal(300.0, MathExtensions.RounUpToNearest100(201))
    End Sub

End Class
