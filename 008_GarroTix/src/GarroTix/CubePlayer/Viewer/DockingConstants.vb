' Gathers the captions of the viewer's dockable panels as string constants, so code naming a panel
' can refer to one constant instead of repeating the text.
Namespace GarroTix.CubePlayer.Viewer
Friend Class DockingConstants

#Region " Docking Content Constants "
    ''' <summary>
    ''' Several names differ from their captions: the start page reads Control Panel, the query
    ''' editor Mdx Command and the query settings just General.
    ''' </summary>
    Friend Const DOCKING_CONTENT_START_PAGE As String = "Control Panel"
    Friend Const DOCKING_CONTENT_REGISTERED_OBJECTS_EXPLORER As String = "Registered Objects Explorer"
    Friend Const DOCKING_CONTENT_WORKSPACE_EXPLORER As String = "Workspace Explorer"
    Friend Const DOCKING_CONTENT_SERVER_EXPLORER As String = "Server Explorer"
    Friend Const DOCKING_CONTENT_CUBE_EXPLORER As String = "Cube Explorer"
    ''' <summary>
    ''' The caption is singular, Function Explorer, although the constant says FUNCTIONS.
    ''' </summary>
    Friend Const DOCKING_CONTENT_FUNCTIONS_EXPLORER As String = "Function Explorer"
    Friend Const DOCKING_CONTENT_ROW_DATA As String = "Row Data"
    Friend Const DOCKING_CONTENT_COLUMN_DATA As String = "Column Data"
    Friend Const DOCKING_CONTENT_MEMBER_DATA As String = "Member Data"
    Friend Const DOCKING_CONTENT_SET_FUNCTIONS As String = "Set Functions"
    Friend Const DOCKING_CONTENT_FILTER_DATA As String = "Filter Data"
    Friend Const DOCKING_CONTENT_MEMBER_PROPERTY_DATA As String = "Member Property"
    Friend Const DOCKING_CONTENT_QUERY_EDITOR As String = "Mdx Command"
    Friend Const DOCKING_CONTENT_QUERY_SETTINGS As String = "General"
    Friend Const DOCKING_CONTENT_QUERY_TABLE_SETTINGS As String = "Table Settings"
    Friend Const DOCKING_CONTENT_QUERY_GRAPH2D_SETTINGS As String = "Graph2D Settings"
    Friend Const DOCKING_CONTENT_QUERY_PARAMETERS As String = "Parameters"
    Friend Const DOCKING_CONTENT_QUERY_HISTORY As String = "History"
    ''' <summary>
    ''' All twenty captions are distinct, and the row and column function panels are separate from
    ''' the plain Set Functions panel.
    ''' </summary>
    Friend Const DOCKING_CONTENT_ROW_SET_FUNCTIONS As String = "Row Functions"
    Friend Const DOCKING_CONTENT_COLUMN_SET_FUNCTIONS As String = "Column Functions"
#End Region

End Class
End Namespace
