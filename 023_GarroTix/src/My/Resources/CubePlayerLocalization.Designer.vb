Option Strict On
Option Explicit On


Namespace My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")>  _
    Friend Class CubePlayerLocalization

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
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
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property DIALOG_CALCULATED_MEASURE_EDITOR_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_CALCULATED_MEASURE_EDITOR_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_CALCULATED_MEASURE_EDITOR_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_CALCULATED_MEASURE_EDITOR_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_CALCULATED_MEMBER_EDITOR_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_CALCULATED_MEMBER_EDITOR_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_CALCULATED_MEMBER_EDITOR_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_CALCULATED_MEMBER_EDITOR_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_CALCULATED_SET_EDITOR_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_CALCULATED_SET_EDITOR_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_CALCULATED_SET_EDITOR_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_CALCULATED_SET_EDITOR_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_MEASURE_GROUP_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_MEASURE_GROUP_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_MEASURE_GROUP_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_MEASURE_GROUP_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_NAMED_SET_EDITOR_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_NAMED_SET_EDITOR_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_NAMED_SET_EDITOR_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_NAMED_SET_EDITOR_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_NAMED_SET_GROUP_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_NAMED_SET_GROUP_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_NAMED_SET_GROUP_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_NAMED_SET_GROUP_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_POPUP_CUBE_DIMENSIONS_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_POPUP_CUBE_DIMENSIONS_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_POPUP_CUBE_DIMENSIONS_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_POPUP_CUBE_DIMENSIONS_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_POPUP_HEIRARCHY_MEMBERS_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_POPUP_HEIRARCHY_MEMBERS_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_POPUP_HEIRARCHY_MEMBERS_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_POPUP_HEIRARCHY_MEMBERS_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_SELECT_MEMBERS_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_MEMBERS_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_SELECT_MEMBERS_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_MEMBERS_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_SELECT_MEMBERS_WARNING_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_MEMBERS_WARNING_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_SELECT_MEMBERS_WARNING_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_MEMBERS_WARNING_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ACCEPT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ACCEPT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CANCEL() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CANCEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CHANGE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CHANGE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CUBE_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CUBE_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DATABASE_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DATABASE_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DESCRIPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DIM_HIER_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DIM_HIER_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_EXPRESSION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_EXPRESSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_FIND_MEMBERS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_FIND_MEMBERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_HELP() As String
            Get
                Return ResourceManager.GetString("ELEMENT_HELP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_LEVEL_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_LEVEL_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_MEMBER_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MEMBER_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PARENT_DIMENSION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PARENT_DIMENSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PARENT_MEMBER() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PARENT_MEMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PROPERTIES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_REFRESH() As String
            Get
                Return ResourceManager.GetString("ELEMENT_REFRESH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SELECT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SELECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SELECT_MEMBERS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SELECT_MEMBERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SERVER_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SERVER_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SET_DIMENSIONS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SET_DIMENSIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SET_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SET_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_STRING_VALUE_TO_COMPARE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_STRING_VALUE_TO_COMPARE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_WARNING_1() As String
            Get
                Return ResourceManager.GetString("ELEMENT_WARNING_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_WARNING_2() As String
            Get
                Return ResourceManager.GetString("ELEMENT_WARNING_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_WARNING_3() As String
            Get
                Return ResourceManager.GetString("ELEMENT_WARNING_3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property GROUP_BOX_I_WANT_TO() As String
            Get
                Return ResourceManager.GetString("GROUP_BOX_I_WANT_TO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property GROUP_BOX_MAX_NO_MEMBERS_RETURNED() As String
            Get
                Return ResourceManager.GetString("GROUP_BOX_MAX_NO_MEMBERS_RETURNED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property GROUP_BOX_RETURN_ONLY_MEMBER_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("GROUP_BOX_RETURN_ONLY_MEMBER_PROPERTIES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property GROUP_BOX_RETURN_ONLY_MEMBERS() As String
            Get
                Return ResourceManager.GetString("GROUP_BOX_RETURN_ONLY_MEMBERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OPTION_BEGIN_WITH() As String
            Get
                Return ResourceManager.GetString("OPTION_BEGIN_WITH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OPTION_COMPLEX_RESTRICTION() As String
            Get
                Return ResourceManager.GetString("OPTION_COMPLEX_RESTRICTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OPTION_CONTAIN() As String
            Get
                Return ResourceManager.GetString("OPTION_CONTAIN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OPTION_END_WITH() As String
            Get
                Return ResourceManager.GetString("OPTION_END_WITH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OPTION_EQUAL_TO() As String
            Get
                Return ResourceManager.GetString("OPTION_EQUAL_TO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OPTION_GREATER_THAN() As String
            Get
                Return ResourceManager.GetString("OPTION_GREATER_THAN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OPTION_GREATER_THAN_EQUAL_TO() As String
            Get
                Return ResourceManager.GetString("OPTION_GREATER_THAN_EQUAL_TO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OPTION_SELECT_ALL() As String
            Get
                Return ResourceManager.GetString("OPTION_SELECT_ALL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OPTION_SIMPLE_RESTRICTION() As String
            Get
                Return ResourceManager.GetString("OPTION_SIMPLE_RESTRICTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OPTION_SMALLER_THAN() As String
            Get
                Return ResourceManager.GetString("OPTION_SMALLER_THAN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property OPTION_SMALLER_THAN_EQUAL_TO() As String
            Get
                Return ResourceManager.GetString("OPTION_SMALLER_THAN_EQUAL_TO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TAB_GENERAL() As String
            Get
                Return ResourceManager.GetString("TAB_GENERAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TAB_MEMBER_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("TAB_MEMBER_PROPERTIES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TAB_PAGE_FUNCTIONS_EXPLORER() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_FUNCTIONS_EXPLORER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TAB_PAGE_MEASURE_DIMENSION() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_MEASURE_DIMENSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TAB_PAGE_NAMED_SET() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_NAMED_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TAB_PAGE_STANDARD_DIMENSION() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_STANDARD_DIMENSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TAB_PAGE_TIME_DIMENSION() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_TIME_DIMENSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_FIRSTX() As String
            Get
                Return ResourceManager.GetString("Z00001_FIRSTX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_LASTX() As String
            Get
                Return ResourceManager.GetString("Z00001_LASTX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_CACHED_MEMBERS() As String
            Get
                Return ResourceManager.GetString("Z00002_CACHED_MEMBERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_INNER_QUERIES() As String
            Get
                Return ResourceManager.GetString("Z00002_INNER_QUERIES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_MEASURES() As String
            Get
                Return ResourceManager.GetString("Z00002_MEASURES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_MEASURES_DEFAULT_GROUP() As String
            Get
                Return ResourceManager.GetString("Z00002_MEASURES_DEFAULT_GROUP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_MEMBER_DEFINITIONS() As String
            Get
                Return ResourceManager.GetString("Z00002_MEMBER_DEFINITIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_NAMED_SETS() As String
            Get
                Return ResourceManager.GetString("Z00002_NAMED_SETS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_SET_DEFINITIONS() As String
            Get
                Return ResourceManager.GetString("Z00002_SET_DEFINITIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_CAN_NOT_BE_EMPTY() As String
            Get
                Return ResourceManager.GetString("Z00003_CAN_NOT_BE_EMPTY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00004_INNER_FUNCTIONS() As String
            Get
                Return ResourceManager.GetString("Z00004_INNER_FUNCTIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00004_INSERT() As String
            Get
                Return ResourceManager.GetString("Z00004_INSERT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00005_DEFAULT() As String
            Get
                Return ResourceManager.GetString("Z00005_DEFAULT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00005_ELEMENT_EXISTS() As String
            Get
                Return ResourceManager.GetString("Z00005_ELEMENT_EXISTS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00005_MDX_CANNOT_BE_EMPTY() As String
            Get
                Return ResourceManager.GetString("Z00005_MDX_CANNOT_BE_EMPTY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00005_OVERWRITE_IT() As String
            Get
                Return ResourceManager.GetString("Z00005_OVERWRITE_IT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00006_FORMAT_STRING() As String
            Get
                Return ResourceManager.GetString("Z00006_FORMAT_STRING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00007_RETURN_LEVEL_MEMBERS() As String
            Get
                Return ResourceManager.GetString("Z00007_RETURN_LEVEL_MEMBERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00007_RETURN_LIST_OF_MEMBERS() As String
            Get
                Return ResourceManager.GetString("Z00007_RETURN_LIST_OF_MEMBERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00007_RETURN_MEMBER_CHILDREN() As String
            Get
                Return ResourceManager.GetString("Z00007_RETURN_MEMBER_CHILDREN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00008_MATCH_CASE() As String
            Get
                Return ResourceManager.GetString("Z00008_MATCH_CASE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00008_NO_MEMBERS() As String
            Get
                Return ResourceManager.GetString("Z00008_NO_MEMBERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00009_CUBENAME_EMPTY() As String
            Get
                Return ResourceManager.GetString("Z00009_CUBENAME_EMPTY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00009_FILENAME_EMPTY() As String
            Get
                Return ResourceManager.GetString("Z00009_FILENAME_EMPTY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00009_ITEM_EXISTS() As String
            Get
                Return ResourceManager.GetString("Z00009_ITEM_EXISTS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00009_LOCATION_EMPTY() As String
            Get
                Return ResourceManager.GetString("Z00009_LOCATION_EMPTY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00009_OVERWRITE() As String
            Get
                Return ResourceManager.GetString("Z00009_OVERWRITE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00010_BROWSE() As String
            Get
                Return ResourceManager.GetString("Z00010_BROWSE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00010_CREATE() As String
            Get
                Return ResourceManager.GetString("Z00010_CREATE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00010_CREATE_LOCAL_CUBE() As String
            Get
                Return ResourceManager.GetString("Z00010_CREATE_LOCAL_CUBE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00010_CubeName() As String
            Get
                Return ResourceManager.GetString("Z00010_CubeName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00010_EDIT_LOCAL_MDX() As String
            Get
                Return ResourceManager.GetString("Z00010_EDIT_LOCAL_MDX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00010_FIELD() As String
            Get
                Return ResourceManager.GetString("Z00010_FIELD", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00010_FIELD_1() As String
            Get
                Return ResourceManager.GetString("Z00010_FIELD_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00010_FILENAME() As String
            Get
                Return ResourceManager.GetString("Z00010_FILENAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00010_INVALID() As String
            Get
                Return ResourceManager.GetString("Z00010_INVALID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00010_LOCATION() As String
            Get
                Return ResourceManager.GetString("Z00010_LOCATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00011_DELETE() As String
            Get
                Return ResourceManager.GetString("Z00011_DELETE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00011_DO_SAVE() As String
            Get
                Return ResourceManager.GetString("Z00011_DO_SAVE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00011_EDIT() As String
            Get
                Return ResourceManager.GetString("Z00011_EDIT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00011_NEW_GROUP() As String
            Get
                Return ResourceManager.GetString("Z00011_NEW_GROUP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00011_WILL_BE_DELETED() As String
            Get
                Return ResourceManager.GetString("Z00011_WILL_BE_DELETED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00012_COMPLEX() As String
            Get
                Return ResourceManager.GetString("Z00012_COMPLEX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00014_CASE_SENSITIV() As String
            Get
                Return ResourceManager.GetString("Z00014_CASE_SENSITIV", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00014_CLEAR_CACHE() As String
            Get
                Return ResourceManager.GetString("Z00014_CLEAR_CACHE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00014_CLEAR_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z00014_CLEAR_MEMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00014_FIND() As String
            Get
                Return ResourceManager.GetString("Z00014_FIND", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00015_CELL_PROPERTIES_ACTIVE() As String
            Get
                Return ResourceManager.GetString("Z00015_CELL_PROPERTIES_ACTIVE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00015_CELL_PROPERTIES_DIALOG_ERROR() As String
            Get
                Return ResourceManager.GetString("Z00015_CELL_PROPERTIES_DIALOG_ERROR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00015_CELL_PROPERTIES_DIALOG_SELECT() As String
            Get
                Return ResourceManager.GetString("Z00015_CELL_PROPERTIES_DIALOG_SELECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00015_CELL_PROPERTIES_DIALOG_SELECT_1() As String
            Get
                Return ResourceManager.GetString("Z00015_CELL_PROPERTIES_DIALOG_SELECT_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00015_CELL_PROPERTIES_DIALOG_SELECT_2() As String
            Get
                Return ResourceManager.GetString("Z00015_CELL_PROPERTIES_DIALOG_SELECT_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00015_CELL_PROPERTIES_DIALOG_SELECT_3() As String
            Get
                Return ResourceManager.GetString("Z00015_CELL_PROPERTIES_DIALOG_SELECT_3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00016_CONTAINS() As String
            Get
                Return ResourceManager.GetString("Z00016_CONTAINS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00016_ENDS_WITH() As String
            Get
                Return ResourceManager.GetString("Z00016_ENDS_WITH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00016_STARTS_WITH() As String
            Get
                Return ResourceManager.GetString("Z00016_STARTS_WITH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00017_FIND_AND_LOGICAL_OR() As String
            Get
                Return ResourceManager.GetString("Z00017_FIND_AND_LOGICAL_OR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00018_CAPTION() As String
            Get
                Return ResourceManager.GetString("Z00018_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00018_CELL_P_NOT_DESIGNER() As String
            Get
                Return ResourceManager.GetString("Z00018_CELL_P_NOT_DESIGNER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00018_DIMENSION() As String
            Get
                Return ResourceManager.GetString("Z00018_DIMENSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00018_HIERARCHY() As String
            Get
                Return ResourceManager.GetString("Z00018_HIERARCHY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00018_IQ() As String
            Get
                Return ResourceManager.GetString("Z00018_IQ", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00018_LCM() As String
            Get
                Return ResourceManager.GetString("Z00018_LCM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00018_LCS() As String
            Get
                Return ResourceManager.GetString("Z00018_LCS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00018_LEVEL() As String
            Get
                Return ResourceManager.GetString("Z00018_LEVEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00018_MEASURE() As String
            Get
                Return ResourceManager.GetString("Z00018_MEASURE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00018_NS() As String
            Get
                Return ResourceManager.GetString("Z00018_NS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00018_PATH() As String
            Get
                Return ResourceManager.GetString("Z00018_PATH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00019_IMPORT() As String
            Get
                Return ResourceManager.GetString("Z00019_IMPORT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00020_SAVE() As String
            Get
                Return ResourceManager.GetString("Z00020_SAVE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00021_ERROR_LOADING_EXCEL() As String
            Get
                Return ResourceManager.GetString("Z00021_ERROR_LOADING_EXCEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00022_EXPORT_SAVE_SHEET_DEFINITION() As String
            Get
                Return ResourceManager.GetString("Z00022_EXPORT_SAVE_SHEET_DEFINITION", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
