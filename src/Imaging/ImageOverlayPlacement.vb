' Names the four corners where an image overlay can be placed.
Namespace Imaging
Public Enum ImageOverlayPlacement
        BottomRight
        BottomLeft
        TopRight
        TopLeft
    End Enum
End Namespace
