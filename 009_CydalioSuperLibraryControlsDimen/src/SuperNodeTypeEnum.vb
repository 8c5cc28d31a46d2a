''' <summary>
''' None = 0 is the value of an unset field. Values 1 to 3 are groups, and 4 to 6 are their items.
''' </summary>
Public Enum SuperNodeTypeEnum
    None = 0
    ConnectionGroup = 1
    WorkspaceGroup = 2
    ReportGroup = 3
    Connection = 4
    Workspace = 5
    Report = 6
End Enum
