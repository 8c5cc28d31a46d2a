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

End Enum
End Namespace
