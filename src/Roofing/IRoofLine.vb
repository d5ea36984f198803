' Declares a roof line as an ILine with a read-only line type, an optional pitch as Double? and a
' height.
Imports GARTERO.Shared.Drawing


Namespace Roofing
Public Interface IRoofLine
    Inherits ILine

    ReadOnly Property RoofLineType As RoofLineTypeEnum

    Property Pitch As Double?

    Property Height As Double

End Interface
End Namespace
