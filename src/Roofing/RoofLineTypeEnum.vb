' Names the kinds of roof line, from eaves and gables to ridges, hips and valleys.
Namespace Roofing
Public Enum RoofLineTypeEnum
  Eaves
  Gable
  Barn
  Dutch
  Flat
  Ridge
  Hip
  Valley
End Enum
End Namespace
