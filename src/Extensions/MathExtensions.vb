Namespace Extensions
''' <summary>
''' Adds extensions for the vb Math library
''' </summary>
Public Module MathExtensions

    ''' <summary>
    ''' Rounds a number up or down to the nearest specified number.
    ''' Usefull for grouping things.
    ''' </summary>
    ''' <param name="value">Value to round.</param>
    ''' <param name="nearest">Number to round to.</param>
    Public Function RoundDownToNearest(ByVal value As Double, ByVal nearest As Integer) As Double
        ' Mod on Double keeps the sign of value, so negative numbers move toward zero. Examples:
        ' 47 with 10 gives 40, and -25 with 10 gives -20. A nearest of 0 gives NaN.
        Dim lRemainder As Double = value Mod nearest

        If lRemainder = 0 Then
            Return value
        Else
            Return (value - lRemainder) / nearest * nearest
        End If
    End Function

    ''' <summary>
    ''' Rounds a number up or down to the nearest specified number.
    ''' Useful for grouping things.
    ''' </summary>
    ''' <param name="value">Value to round.</param>
    ''' <param name="nearest">Number to round to.</param>
    Public Function RounUpToNearest(ByVal value As Double, ByVal nearest As Integer) As Double
        ' Example: 41 with 10 gives 50, and 40 stays 40. For negatives, -25 with 10 gives -20.
        Dim lRemainder As Double = value Mod nearest

        If lRemainder = 0 Then
            Return value
        Else
            Return (value - lRemainder) / nearest * nearest + If(lRemainder > 0, nearest, 0)
        End If
    End Function

    ''' <summary>
    ''' Rounds a number down to the nearest Ten.
    ''' Usefull for grouping things.
    ''' </summary>
    Public Function RoundDownToNearest10(ByVal value As Double) As Double
        Return RoundDownToNearest(value, 10)
    End Function

    ''' <summary>
    ''' Rounds a number up to the nearest Ten.
    ''' Usefull for grouping things.
    ''' </summary>
    Public Function RounUpToNearest10(ByVal value As Double) As Double
        Return RounUpToNearest(value, 10)
    End Function

    ''' <summary>
    ''' Rounds a number down to the nearest hundred.
    ''' Usefull for grouping things.
    ''' </summary>
    Public Function RoundDownToNearest100(ByVal value As Double) As Double
        Return RoundDownToNearest(value, 100)
    End Function

    ''' <summary>
    ''' Rounds a number up to the nearest hundred.
    ''' Usefull for grouping things.
    ''' </summary>
    Public Function RounUpToNearest100(ByVal value As Double) As Double
        Return RounUpToNearest(value, 100)
    End Function

End Module
End Namespace
