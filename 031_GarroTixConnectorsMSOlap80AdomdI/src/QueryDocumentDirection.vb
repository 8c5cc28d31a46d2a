''' <summary>
''' Explicit values: Horizontal is 0, so it is the default direction.
''' </summary>
Public Enum QueryDocumentDirection
    Horizontal = 0
    Vertical = 1
End Enum
