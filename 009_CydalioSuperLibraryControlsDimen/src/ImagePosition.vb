''' <summary>
''' Six image placements: the four sides, plus MiddleLeft and MiddleRight.
''' </summary>
Public Enum ImagePosition
    Left
    Top
    Right
    Bottom
    MiddleLeft
    MiddleRight
End Enum
