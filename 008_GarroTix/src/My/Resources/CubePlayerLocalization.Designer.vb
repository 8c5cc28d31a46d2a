Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Partial Friend Class CubePlayerLocalization

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CubePlayerLocalization", GetType(CubePlayerLocalization).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property _TO_MASTER_CATALOG() As String
            Get
                Return ResourceManager.GetString("_TO_MASTER_CATALOG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_ABOUT_CUBE_PLAYER_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_ABOUT_CUBE_PLAYER_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_ABOUT_CUBE_PLAYER_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_ABOUT_CUBE_PLAYER_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_CONFIG_APPLICATION_FOLDER_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_CONFIG_APPLICATION_FOLDER_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_CONFIG_APPLICATION_FOLDER_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_CONFIG_APPLICATION_FOLDER_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_CONFIG_GRAPH_SCHEMA_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_CONFIG_GRAPH_SCHEMA_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_CONFIG_GRAPH_SCHEMA_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_CONFIG_GRAPH_SCHEMA_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_CREATE_FILE_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_CREATE_FILE_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_CREATE_FILE_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_CREATE_FILE_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_CREATE_TABLE_STYLE_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_CREATE_TABLE_STYLE_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_CREATE_TABLE_STYLE_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_CREATE_TABLE_STYLE_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_DOCUMENT_DIRECTION_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_DOCUMENT_DIRECTION_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_DOCUMENT_DIRECTION_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_DOCUMENT_DIRECTION_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_FILE_LOCATION_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_FILE_LOCATION_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_FILE_LOCATION_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_FILE_LOCATION_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_LINKED_PARAMETERS_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_LINKED_PARAMETERS_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_LINKED_PARAMETERS_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_LINKED_PARAMETERS_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_LOAD_TABLE_STYLE_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_LOAD_TABLE_STYLE_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_LOAD_TABLE_STYLE_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_LOAD_TABLE_STYLE_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_MULTIPLE_QUERIES_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_MULTIPLE_QUERIES_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_MULTIPLE_QUERIES_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_MULTIPLE_QUERIES_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_OPENED_DOCUMENTS_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_OPENED_DOCUMENTS_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_OPENED_DOCUMENTS_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_OPENED_DOCUMENTS_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_PROJECT_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_PROJECT_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_PROJECT_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_PROJECT_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_PROPERTIES_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_PROPERTIES_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_PROPERTIES_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_PROPERTIES_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_RENAME_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_RENAME_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_RENAME_ITEM_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_RENAME_ITEM_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_RENAME_ITEM_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_RENAME_ITEM_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_RENAME_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_RENAME_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DOCKING_CONTENT_COMMENTS_EXPLORER() As String
            Get
                Return ResourceManager.GetString("DOCKING_CONTENT_COMMENTS_EXPLORER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DOCKING_CONTENT_CUBE_EXPLORER() As String
            Get
                Return ResourceManager.GetString("DOCKING_CONTENT_CUBE_EXPLORER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DOCKING_CONTENT_FILTER_EXPLORER() As String
            Get
                Return ResourceManager.GetString("DOCKING_CONTENT_FILTER_EXPLORER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DOCKING_CONTENT_FUNCTIONS_EXPLORER() As String
            Get
                Return ResourceManager.GetString("DOCKING_CONTENT_FUNCTIONS_EXPLORER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DOCKING_CONTENT_MEMBER_DATA() As String
            Get
                Return ResourceManager.GetString("DOCKING_CONTENT_MEMBER_DATA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DOCKING_CONTENT_MEMBER_PROPERTY_DATA() As String
            Get
                Return ResourceManager.GetString("DOCKING_CONTENT_MEMBER_PROPERTY_DATA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DOCKING_CONTENT_QUERY_EDITOR() As String
            Get
                Return ResourceManager.GetString("DOCKING_CONTENT_QUERY_EDITOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DOCKING_CONTENT_QUERY_GRAPH2D_SETTINGS() As String
            Get
                Return ResourceManager.GetString("DOCKING_CONTENT_QUERY_GRAPH2D_SETTINGS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DOCKING_CONTENT_QUERY_TABLE_SETTINGS() As String
            Get
                Return ResourceManager.GetString("DOCKING_CONTENT_QUERY_TABLE_SETTINGS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DOCKING_CONTENT_REGISTERED_OBJECTS() As String
            Get
                Return ResourceManager.GetString("DOCKING_CONTENT_REGISTERED_OBJECTS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DOCKING_CONTENT_REGISTERED_OBJECTS_EXPLORER() As String
            Get
                Return ResourceManager.GetString("DOCKING_CONTENT_REGISTERED_OBJECTS_EXPLORER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DOCKING_CONTENT_SET_FUNCTIONS() As String
            Get
                Return ResourceManager.GetString("DOCKING_CONTENT_SET_FUNCTIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DOCKING_CONTENT_START_PAGE() As String
            Get
                Return ResourceManager.GetString("DOCKING_CONTENT_START_PAGE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DOCKING_CONTENT_WORKSPACE() As String
            Get
                Return ResourceManager.GetString("DOCKING_CONTENT_WORKSPACE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DOCKING_CONTENT_WORKSPACE_EXPLORER() As String
            Get
                Return ResourceManager.GetString("DOCKING_CONTENT_WORKSPACE_EXPLORER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ACCEPT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ACCEPT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ADD_LOCAL_REPOSITORY() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ADD_LOCAL_REPOSITORY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ALL() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ALL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_AS_DIFFERENCE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_AS_DIFFERENCE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_AS_INTERSECT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_AS_INTERSECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_AS_UNION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_AS_UNION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_AVAILABLE_CONNECTIONS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_AVAILABLE_CONNECTIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_AVAILABLE_PARAMETERS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_AVAILABLE_PARAMETERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_BACK() As String
            Get
                Return ResourceManager.GetString("ELEMENT_BACK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_BACKGROUND() As String
            Get
                Return ResourceManager.GetString("ELEMENT_BACKGROUND", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_BROWSE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_BROWSE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_BUSINESS_ANALYSIS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_BUSINESS_ANALYSIS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CANCEL() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CANCEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CATEGORY() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CATEGORY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CHANGE_CONNECTION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CHANGE_CONNECTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CHANGE_ORIENTATION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CHANGE_ORIENTATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CHECK_ALL() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CHECK_ALL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CLIPBOARD() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CLIPBOARD", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CLOSE_ALL_BUT_THIS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CLOSE_ALL_BUT_THIS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_COLOR() As String
            Get
                Return ResourceManager.GetString("ELEMENT_COLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_COLOR_SCHEMAS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_COLOR_SCHEMAS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_COLUMN() As String
            Get
                Return ResourceManager.GetString("ELEMENT_COLUMN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_COMMENT_UNCOMMENT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_COMMENT_UNCOMMENT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CONFIGURE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CONFIGURE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_COPY_PANEL() As String
            Get
                Return ResourceManager.GetString("ELEMENT_COPY_PANEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_COPY_STYLE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_COPY_STYLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CP_LOCAL_REPOSITORY_LOCATION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CP_LOCAL_REPOSITORY_LOCATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CREATE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CREATE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CREATE_LOCAL_REPOSITORY() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CREATE_LOCAL_REPOSITORY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CUBE_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CUBE_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DATA() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DATA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DATA_POINT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DATA_POINT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DATABASE_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DATABASE_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DEFAULT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DEFAULT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DEFINED_GRAPH_COLORS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DEFINED_GRAPH_COLORS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DELETE_ALL_QUERIES() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DELETE_ALL_QUERIES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DELETE_NOT_OPENED() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DELETE_NOT_OPENED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DESCRIPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DISPLAY() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DISPLAY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DOCKING_WINDOWS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DOCKING_WINDOWS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DOCUMENT_DIRECTION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DOCUMENT_DIRECTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DOCUMENT_GENERATOR() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DOCUMENT_GENERATOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DYNAMIC() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DYNAMIC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_EDITING() As String
            Get
                Return ResourceManager.GetString("ELEMENT_EDITING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_EDITOR() As String
            Get
                Return ResourceManager.GetString("ELEMENT_EDITOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ENTIRE_GRAPH() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ENTIRE_GRAPH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ENUMERATE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ENUMERATE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_EXCEL_DOCUMENT_CREATED() As String
            Get
                Return ResourceManager.GetString("ELEMENT_EXCEL_DOCUMENT_CREATED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_EXECUTE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_EXECUTE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_EXPORT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_EXPORT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_FILTER() As String
            Get
                Return ResourceManager.GetString("ELEMENT_FILTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_FIND_CONNECTION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_FIND_CONNECTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_FIND_MEMBERS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_FIND_MEMBERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_FIND_NEXT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_FIND_NEXT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_FIND_REPLACE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_FIND_REPLACE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_FIND_WHAT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_FIND_WHAT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_FIRST() As String
            Get
                Return ResourceManager.GetString("ELEMENT_FIRST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_GOTO_LINE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_GOTO_LINE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_HELP() As String
            Get
                Return ResourceManager.GetString("ELEMENT_HELP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_HOME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_HOME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_HORIZONTAL() As String
            Get
                Return ResourceManager.GetString("ELEMENT_HORIZONTAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_HOW_MANY() As String
            Get
                Return ResourceManager.GetString("ELEMENT_HOW_MANY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_INCLUDE_SUB_DIRECTORIES() As String
            Get
                Return ResourceManager.GetString("ELEMENT_INCLUDE_SUB_DIRECTORIES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_INSERT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_INSERT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ISOLATE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ISOLATE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ITEM() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ITEM_CREATED() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEM_CREATED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_LAST() As String
            Get
                Return ResourceManager.GetString("ELEMENT_LAST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_LINKED_PARAMETERS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_LINKED_PARAMETERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_LOAD_EXISTING() As String
            Get
                Return ResourceManager.GetString("ELEMENT_LOAD_EXISTING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_LOCAL_FILES_REPOSITORY_EXPLORER() As String
            Get
                Return ResourceManager.GetString("ELEMENT_LOCAL_FILES_REPOSITORY_EXPLORER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_LOCATION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_LOCATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_LOOK_IN() As String
            Get
                Return ResourceManager.GetString("ELEMENT_LOOK_IN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_MATCH_CASE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MATCH_CASE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_MATCH_WHOLE_WORD() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MATCH_WHOLE_WORD", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_MDX_FUNCTIONS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MDX_FUNCTIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_MEMBER_DATA_AREA() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MEMBER_DATA_AREA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_NEW_ANALYSIS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_NEW_ANALYSIS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_NEW_FOLDER() As String
            Get
                Return ResourceManager.GetString("ELEMENT_NEW_FOLDER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_NEW_GROUP() As String
            Get
                Return ResourceManager.GetString("ELEMENT_NEW_GROUP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_NEW_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_NEW_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_NEXT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_NEXT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_NODE_SIZE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_NODE_SIZE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_NODE_SIZE_LARGE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_NODE_SIZE_LARGE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_NODE_SIZE_MEDIUM() As String
            Get
                Return ResourceManager.GetString("ELEMENT_NODE_SIZE_MEDIUM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_NODE_SIZE_SMALL() As String
            Get
                Return ResourceManager.GetString("ELEMENT_NODE_SIZE_SMALL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_OLD_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_OLD_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ON_COLUMNS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ON_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ON_ROWS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ON_ROWS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_OPEN_DOCUMENT_CREATED() As String
            Get
                Return ResourceManager.GetString("ELEMENT_OPEN_DOCUMENT_CREATED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_OPTIMIZE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_OPTIMIZE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_OPTIONS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_OPTIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PASTE_MEMBER() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PASTE_MEMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PASTE_PANEL() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PASTE_PANEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PASTE_SPECIAL() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PASTE_SPECIAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PASTE_STYLE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PASTE_STYLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PLOT_AREA() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PLOT_AREA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PREVIOUS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PREVIOUS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_QAT_TOOLTIP() As String
            Get
                Return ResourceManager.GetString("ELEMENT_QAT_TOOLTIP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_REGISTER_OBJECT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_REGISTER_OBJECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_REPLACE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_REPLACE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_REPLACE_ALL() As String
            Get
                Return ResourceManager.GetString("ELEMENT_REPLACE_ALL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_REPLACE_CONNECTION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_REPLACE_CONNECTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_REPLACE_WITH() As String
            Get
                Return ResourceManager.GetString("ELEMENT_REPLACE_WITH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_RESET_2D_GRAPH() As String
            Get
                Return ResourceManager.GetString("ELEMENT_RESET_2D_GRAPH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ROW() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ROW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SAVE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SAVE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SAVE_AS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SAVE_AS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SCHEMA() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SCHEMA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SEGMENTS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SEGMENTS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SELECT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SELECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SELECT_DIRECTION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SELECT_DIRECTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SELECTED_FOLDERS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SELECTED_FOLDERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SELECTED_PARAMETERS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SELECTED_PARAMETERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SERVER() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SERVER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SERVER_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SERVER_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SET_AS_DEFAULT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SET_AS_DEFAULT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SETTINGS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SETTINGS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SHOW_AS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SHOW_AS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SHOW_COMMENTS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SHOW_COMMENTS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SHOW_FILTERS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SHOW_FILTERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SHOW_ME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SHOW_ME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SIMULATION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SIMULATION", resourceCulture)
            End Get
        End Property


    End Class
End Namespace
