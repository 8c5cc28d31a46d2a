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
    ' The control panel's explorer and its styles name the six panel node types otherwise: the
    ' same members, in the order group, item (connections, workspaces, reports).
    SiteNode = ConnectionGroup
    ServerNode = Connection
    SolutionNode = WorkspaceGroup
    ProjectNode = Workspace
    DirectoryNode = ReportGroup
    FileNode = Report
    LevelNode = ConnectionGroup
    MemberNode = Connection
    PropertyNode = WorkspaceGroup
    NamedSetNode = Workspace
    HierarchyNode = ReportGroup
    DimensionNode = Report
    cpConnectionGroup = ConnectionGroup
    cpConnection = Connection
    cpWorkspaceGroup = WorkspaceGroup
    cpWorkspace = Workspace
    cpReportGroup = ReportGroup
    cpReport = Report
End Enum
