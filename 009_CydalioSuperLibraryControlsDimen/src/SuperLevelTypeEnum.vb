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
    ' The level types below are those the program's explorers test.
    Custom = 6
    CategoricalGroup = 7
    Nodes = 8
    Local = 9
    Catalog = 10
    Repository = 11
    FirstLeavesLevel = 12
End Enum
