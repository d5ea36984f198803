Namespace [Shared].Mathematics
    ''' <summary>
    ''' Numeric constants for geometry.
    ''' </summary>
    Public NotInheritable Class Functions

        ''' <summary>
        ''' Multiply degrees by this to get radians.
        ''' </summary>
        Public Const DegsToRad As Double = Math.PI / 180.0

    End Class
End Namespace
