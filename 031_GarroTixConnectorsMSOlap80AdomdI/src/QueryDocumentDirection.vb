''' <summary>
''' Explicit values: Horizontal is 0, so it is the default direction.
''' </summary>
Public Enum QueryDocumentDirection
    Horizontal = 0
    Vertical = 1
    ''' <summary>
    ''' Other names the callers use for the directions above. LEFT_TO_RIGHT and TOP_TO_BOTTOM are
    ''' the way a report's groups run, which is across its direction, as a dashboard's groups run.
    ''' </summary>
    Hotizontal = Horizontal
    LEFT_TO_RIGHT = Vertical
    TOP_TO_BOTTOM = Horizontal
    Horizon = Horizontal
    Left = Horizontal
    Right = Vertical
    North_South_Alphabetical = Vertical
End Enum
