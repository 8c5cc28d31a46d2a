''' <summary>
''' Explicit values: Horizontal is 0, so it is the default direction.
''' </summary>
Public Enum QueryDocumentDirection
    Horizontal = 0
    Vertical = 1
    ''' <summary>
    ''' Other names the callers use for the directions above.
    ''' </summary>
    Hotizontal = Horizontal
    LEFT_TO_RIGHT = Horizontal
    TOP_TO_BOTTOM = Vertical
    Horizon = Horizontal
    Left = Horizontal
    Right = Vertical
    North_South_Alphabetical = Vertical
End Enum
