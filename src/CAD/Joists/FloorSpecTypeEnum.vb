Imports GARTERO.CAD.Helpers

Namespace CAD.Joists


''' <summary>
''' Slab is 0 and so the default value. The member comments describe typical construction.
''' </summary>
Public Enum FloorSpecTypeEnum
    Slab '- slab (Eg: floor construction: wood)
    Suspended '- suspended (Eg. floor construction: concrete)
    BeamBlock 'Beam & Block
    None
End Enum

End Namespace
