''' <summary>
''' None = 0 is the unset default. Empty and Header have no matching node type.
''' </summary>
Public Enum SuperLevelTypeEnum
    None = 0
    Connection = 1
    Workspace = 2
    Report = 3
    Empty = 4
    Header = 5
End Enum
