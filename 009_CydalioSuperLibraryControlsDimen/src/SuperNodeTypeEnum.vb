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
    ' The types below are those the tree's own handlers and the program's explorers test.
    ConnectionItem = 7
    ConnectionItemExtra = 8
    ProjectGroup = 9
    SolutionGroup = 10
    NetworkingGridProjectItem = 11
    StaticReport = 12
    SiteNode = 13
    ServerNode = 14
    SolutionNode = 15
    ProjectNode = 16
    DirectoryNode = 17
    FileNode = 18
    DimensionNode = 19
    HierarchyNode = 20
    LevelNode = 21
    MemberNode = 22
    NamedSetNode = 23
    PropertyNode = 24
    cpConnectionGroup = 25
    cpConnection = 26
    cpWorkspaceGroup = 27
    cpWorkspace = 28
    cpReportGroup = 29
    cpReport = 30
End Enum
