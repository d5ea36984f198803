' Enums naming a joist's orientation, its position as start, end or middle, and its run direction
' in vertical or horizontal layouts; End is bracketed because it is a Visual Basic keyword.
Namespace CAD.Joists

Public Enum JoistOrientationEnum
        Horizontal
        Vertical
    End Enum

Public Enum JoistTypeEnum
        Start
        [End]
        Middle
    End Enum

Public Enum JoistVerticalDirectionEnum
        LeftToRight
        RightToLeft
    End Enum

Public Enum JoistHorizontalDirectionEnum
        BottomToTop
        TopToBottom
    End Enum

End Namespace
