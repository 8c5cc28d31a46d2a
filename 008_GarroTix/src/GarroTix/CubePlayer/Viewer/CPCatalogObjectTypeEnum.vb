Namespace GarroTix.CubePlayer.Viewer
''' <summary>
''' Members carry explicit numbers. Add new kinds after IQ = 20 and keep the existing numbers, so
''' code that relies on them keeps working.
''' </summary>
Public Enum CPCatalogObjectTypeEnum
    Unknown = 0

    'CubePlayer Local Folders
    CalculatedObjects = 1
    CubePlayerObjects = 2
    CubePlayerStyles = 3
    LocalSet = 4
    Measure = 5
    Member = 6
    NamedSet = 7
    ABC = 8

    'Dashboard folder segmented out
    Dashboard = 9
    Designer = 10
    DynamicDocument = 11

    'Dashboard folder segmented out
    StaticReport = 12


    'User Folder
    GraphStyle = 13
    TableStyle = 14


    'User Folder
    GraphSetting = 15

    'Dashboard folder segmented out
    ControlPanel = 16

    DTF = 17  'DynamicTable
    MG = 18   'MiniGraph
    MMG = 19  'MultiMiniGraph
    IQ = 20   'InfoLens

    ' Other names the explorers and menus use for the kinds above.
    Calculate = CalculatedObjects
    LocalRepositoryFolder = CalculatedObjects
    CubePlayer = CubePlayerObjects
    Folder = CubePlayerObjects
    CPStyles = CubePlayerStyles
    Program = CubePlayerStyles
    LocalSets = LocalSet
    Measures = Measure
    Members = Member
    NamedSets = NamedSet
    ABCAnalysis = ABC
    Designers = Designer
    DynamicDocuments = DynamicDocument
    Solution = DynamicDocument
    StaticDocuments = StaticReport
    Presentation_TableStyle = TableStyle
    Presentation_Graph2DDashboard = GraphSetting
    DropDownMenu = ControlPanel
    ' The three subfolders of the styles folder, as the local repository explorer lists them.
    PreferredSoftware = TableStyle
    SoftwareStack = GraphStyle
    ServerStack = GraphSetting

    ' Catalog file kinds the local repository explorer gives their own icons.
    Kpi = 21
    XmlDocument = 22
    Mdx = 23
    Calculation = 24
    StandardReport = 25
    KpiReport = 26
    Dreport = 27
    UserDreport = 28
    KpiTemplate = 29
    Workflow = 30
    WorkflowScoreboard = 31
    IDashboard = 32

End Enum
End Namespace
