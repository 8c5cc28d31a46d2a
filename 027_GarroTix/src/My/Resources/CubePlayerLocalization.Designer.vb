Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")> _
    Friend Class CubePlayerLocalization

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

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

        Friend Shared ReadOnly Property DIALOG_DEFINE_DIM_MEMBERS_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_DEFINE_DIM_MEMBERS_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_DEFINE_DIM_MEMBERS_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_DEFINE_DIM_MEMBERS_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_DEFINE_EXCEPTIONS_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_DEFINE_EXCEPTIONS_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_DEFINE_EXCEPTIONS_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_DEFINE_EXCEPTIONS_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_DEFINE_FILTER_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_DEFINE_FILTER_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_DEFINE_FILTER_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_DEFINE_FILTER_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_EMPTY_CELLSET_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_EMPTY_CELLSET_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_EMPTY_CELLSET_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_EMPTY_CELLSET_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_MULTIPLE_DRILL_SELECT_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_MULTIPLE_DRILL_SELECT_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_MULTIPLE_DRILL_SELECT_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_MULTIPLE_DRILL_SELECT_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_ORGANIZE_ALL_MEMBERS_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_ORGANIZE_ALL_MEMBERS_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_ORGANIZE_MEMBERS_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_ORGANIZE_MEMBERS_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_SELECT_DIMENSION_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_DIMENSION_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_SELECT_DIMENSION_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_DIMENSION_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_3D_EFFECT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_3D_EFFECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ACCEPT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ACCEPT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ADD_GROUP() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ADD_GROUP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ANALYSIS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ANALYSIS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_AVAILABLE_DIMENSIONS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_AVAILABLE_DIMENSIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_AVAILABLE_MEASURES() As String
            Get
                Return ResourceManager.GetString("ELEMENT_AVAILABLE_MEASURES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_BACKCOLOR() As String
            Get
                Return ResourceManager.GetString("ELEMENT_BACKCOLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_BORDERCOLOR() As String
            Get
                Return ResourceManager.GetString("ELEMENT_BORDERCOLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CANCEL() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CANCEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_COLUMN_MEMBERS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_COLUMN_MEMBERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_COLUMNS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CONNECTOR() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CONNECTOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_COPY_MEMBER() As String
            Get
                Return ResourceManager.GetString("ELEMENT_COPY_MEMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DEPTH() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DEPTH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DIMENSION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DIMENSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DIMENSIONS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DIMENSIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ELEVATION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ELEVATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_EXCLUDE_EMPTY_CELLS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_EXCLUDE_EMPTY_CELLS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_FILTER_COLUMNS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_FILTER_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_FONT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_FONT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_FORECOLOR() As String
            Get
                Return ResourceManager.GetString("ELEMENT_FORECOLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_HELP() As String
            Get
                Return ResourceManager.GetString("ELEMENT_HELP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_HOW_MANY() As String
            Get
                Return ResourceManager.GetString("ELEMENT_HOW_MANY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_HOW_MANY_MEMBERS_ROWS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_HOW_MANY_MEMBERS_ROWS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_INCLUDE_DIMENSION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_INCLUDE_DIMENSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_LOAD_EXISTING_SCHEMA() As String
            Get
                Return ResourceManager.GetString("ELEMENT_LOAD_EXISTING_SCHEMA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_MAXIMUM() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MAXIMUM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_MEASURE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MEASURE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_MEMBERS_COLUMNS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MEMBERS_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_MINIMUM() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MINIMUM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_OPERATOR() As String
            Get
                Return ResourceManager.GetString("ELEMENT_OPERATOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_OPERATOR_MEASURE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_OPERATOR_MEASURE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PASTE_MEMBER() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PASTE_MEMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PASTE_SPECIAL() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PASTE_SPECIAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PREVIEW() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PREVIEW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_REFERENCE_DIMENSION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_REFERENCE_DIMENSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_REMOVE_GROUP() As String
            Get
                Return ResourceManager.GetString("ELEMENT_REMOVE_GROUP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_REPLACE_FILTER() As String
            Get
                Return ResourceManager.GetString("ELEMENT_REPLACE_FILTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ROTATION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ROTATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ROW_MEMBERS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ROW_MEMBERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ROWS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ROWS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SELECT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SELECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SELECTED_MEASURE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SELECTED_MEASURE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SHADING() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SHADING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SHOW_3D_VIEW() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SHOW_3D_VIEW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SHOW_ME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SHOW_ME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_STYLE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_STYLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUMMARY_ONLY() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUMMARY_ONLY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_THROUGH_MEASURE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_THROUGH_MEASURE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_VALUE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_VALUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property EXTENDED() As String
            Get
                Return ResourceManager.GetString("EXTENDED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_ALL() As String
            Get
                Return ResourceManager.GetString("MEASURE_ALL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_AVERAGE_CALCULATIONS() As String
            Get
                Return ResourceManager.GetString("MEASURE_AVERAGE_CALCULATIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_CUSTOM() As String
            Get
                Return ResourceManager.GetString("MEASURE_CUSTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_DIFFERENCE_CALCULATIONS() As String
            Get
                Return ResourceManager.GetString("MEASURE_DIFFERENCE_CALCULATIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_DIFFERENCE_CALCULATIONS_ALL() As String
            Get
                Return ResourceManager.GetString("MEASURE_DIFFERENCE_CALCULATIONS_ALL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_DIFFERENCE_CALCULATIONS_INDEX() As String
            Get
                Return ResourceManager.GetString("MEASURE_DIFFERENCE_CALCULATIONS_INDEX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_DIFFERENCE_CALCULATIONS_PERCENT() As String
            Get
                Return ResourceManager.GetString("MEASURE_DIFFERENCE_CALCULATIONS_PERCENT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_DIFFERENCE_CALCULATIONS_SIMPLE() As String
            Get
                Return ResourceManager.GetString("MEASURE_DIFFERENCE_CALCULATIONS_SIMPLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_PERCENT_IN_SERIES_CALCULATIONS() As String
            Get
                Return ResourceManager.GetString("MEASURE_PERCENT_IN_SERIES_CALCULATIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_PERCENT_IN_SET_CALCULATIONS() As String
            Get
                Return ResourceManager.GetString("MEASURE_PERCENT_IN_SET_CALCULATIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_RANK_CALCULATIONS() As String
            Get
                Return ResourceManager.GetString("MEASURE_RANK_CALCULATIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_RATIO_CALCULATIONS() As String
            Get
                Return ResourceManager.GetString("MEASURE_RATIO_CALCULATIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_RATIO_CALCULATIONS_COLUMN() As String
            Get
                Return ResourceManager.GetString("MEASURE_RATIO_CALCULATIONS_COLUMN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_RATIO_CALCULATIONS_ROW() As String
            Get
                Return ResourceManager.GetString("MEASURE_RATIO_CALCULATIONS_ROW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_SELECTED() As String
            Get
                Return ResourceManager.GetString("MEASURE_SELECTED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_SIMPLE_CALCULATIONS() As String
            Get
                Return ResourceManager.GetString("MEASURE_SIMPLE_CALCULATIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_SIMPLE_DIFFERENCE() As String
            Get
                Return ResourceManager.GetString("MEASURE_SIMPLE_DIFFERENCE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_SIMPLE_DIFFERENCE_PERCENT() As String
            Get
                Return ResourceManager.GetString("MEASURE_SIMPLE_DIFFERENCE_PERCENT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_SIMPLE_MARKUP() As String
            Get
                Return ResourceManager.GetString("MEASURE_SIMPLE_MARKUP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_SIMPLE_PRODUCT() As String
            Get
                Return ResourceManager.GetString("MEASURE_SIMPLE_PRODUCT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_SIMPLE_RATIO() As String
            Get
                Return ResourceManager.GetString("MEASURE_SIMPLE_RATIO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_SIMPLE_SUM() As String
            Get
                Return ResourceManager.GetString("MEASURE_SIMPLE_SUM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_SUM_CALCULATIONS() As String
            Get
                Return ResourceManager.GetString("MEASURE_SUM_CALCULATIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_SUM_CALCULATIONS_ALL() As String
            Get
                Return ResourceManager.GetString("MEASURE_SUM_CALCULATIONS_ALL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_SUM_CALCULATIONS_BOTTOM() As String
            Get
                Return ResourceManager.GetString("MEASURE_SUM_CALCULATIONS_BOTTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MEASURE_SUM_CALCULATIONS_RIGHT() As String
            Get
                Return ResourceManager.GetString("MEASURE_SUM_CALCULATIONS_RIGHT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_ADD_FILTER() As String
            Get
                Return ResourceManager.GetString("MENU_ADD_FILTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_ALL() As String
            Get
                Return ResourceManager.GetString("MENU_ALL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_ASCENDING() As String
            Get
                Return ResourceManager.GetString("MENU_ASCENDING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_ASCENDING_HIERARCHY() As String
            Get
                Return ResourceManager.GetString("MENU_ASCENDING_HIERARCHY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_BACK() As String
            Get
                Return ResourceManager.GetString("MENU_BACK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_BEST() As String
            Get
                Return ResourceManager.GetString("MENU_BEST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_CELL() As String
            Get
                Return ResourceManager.GetString("MENU_CELL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_CHECK_ALL() As String
            Get
                Return ResourceManager.GetString("MENU_CHECK_ALL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_CREATE_SET() As String
            Get
                Return ResourceManager.GetString("MENU_CREATE_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_DESCENDING() As String
            Get
                Return ResourceManager.GetString("MENU_DESCENDING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_DESCENDING_HIERARCHY() As String
            Get
                Return ResourceManager.GetString("MENU_DESCENDING_HIERARCHY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_DRILL_DOWN_CELL() As String
            Get
                Return ResourceManager.GetString("MENU_DRILL_DOWN_CELL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_DRILL_DOWN_LEVEL() As String
            Get
                Return ResourceManager.GetString("MENU_DRILL_DOWN_LEVEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_DRILL_DOWN_LEVEL_EXTENDED() As String
            Get
                Return ResourceManager.GetString("MENU_DRILL_DOWN_LEVEL_EXTENDED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_DRILL_DOWN_MEMBER() As String
            Get
                Return ResourceManager.GetString("MENU_DRILL_DOWN_MEMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_DRILL_DOWN_MEMBER_EXTENDED() As String
            Get
                Return ResourceManager.GetString("MENU_DRILL_DOWN_MEMBER_EXTENDED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_DRILL_DOWN_MORE_OPTIONS() As String
            Get
                Return ResourceManager.GetString("MENU_DRILL_DOWN_MORE_OPTIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_DRILL_DOWN_SET() As String
            Get
                Return ResourceManager.GetString("MENU_DRILL_DOWN_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_DRILL_UP_CELL() As String
            Get
                Return ResourceManager.GetString("MENU_DRILL_UP_CELL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_DRILL_UP_MEMBER() As String
            Get
                Return ResourceManager.GetString("MENU_DRILL_UP_MEMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_DRILL_UP_MORE_OPTIONS() As String
            Get
                Return ResourceManager.GetString("MENU_DRILL_UP_MORE_OPTIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_DRILL_UP_SET() As String
            Get
                Return ResourceManager.GetString("MENU_DRILL_UP_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_FILTER() As String
            Get
                Return ResourceManager.GetString("MENU_FILTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_FILTER_MORE_OPTIONS() As String
            Get
                Return ResourceManager.GetString("MENU_FILTER_MORE_OPTIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_GRAPH_2D_TYPE() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_2D_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_GRAPH_TYPE_BAR() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_TYPE_BAR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_GRAPH_TYPE_LINE() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_TYPE_LINE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_GRAPH_TYPE_PIE() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_TYPE_PIE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_GRAPH_TYPE_POLAR() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_TYPE_POLAR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_GRAPH_TYPE_RADAR() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_TYPE_RADAR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_GRAPH_TYPE_STACKED_BAR() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_TYPE_STACKED_BAR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_HIERARCHIZE() As String
            Get
                Return ResourceManager.GetString("MENU_HIERARCHIZE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_HIGH() As String
            Get
                Return ResourceManager.GetString("MENU_HIGH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_INTERNAL_DRILL_DOWN_LEVEL() As String
            Get
                Return ResourceManager.GetString("MENU_INTERNAL_DRILL_DOWN_LEVEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_INTERNAL_DRILL_DOWN_MEMBER() As String
            Get
                Return ResourceManager.GetString("MENU_INTERNAL_DRILL_DOWN_MEMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_INTERNAL_DRILL_DOWN_SET() As String
            Get
                Return ResourceManager.GetString("MENU_INTERNAL_DRILL_DOWN_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_INTERNAL_DRILL_UP_MEMBER() As String
            Get
                Return ResourceManager.GetString("MENU_INTERNAL_DRILL_UP_MEMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_INTERNAL_DRILL_UP_SET() As String
            Get
                Return ResourceManager.GetString("MENU_INTERNAL_DRILL_UP_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_ISOLATE() As String
            Get
                Return ResourceManager.GetString("MENU_ISOLATE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_LEVEL() As String
            Get
                Return ResourceManager.GetString("MENU_LEVEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_LOW() As String
            Get
                Return ResourceManager.GetString("MENU_LOW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_MEMBERS() As String
            Get
                Return ResourceManager.GetString("MENU_MEMBERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_MIDDLE() As String
            Get
                Return ResourceManager.GetString("MENU_MIDDLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_MOVE_DOWN() As String
            Get
                Return ResourceManager.GetString("MENU_MOVE_DOWN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_MOVE_LEFT() As String
            Get
                Return ResourceManager.GetString("MENU_MOVE_LEFT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_MOVE_RIGHT() As String
            Get
                Return ResourceManager.GetString("MENU_MOVE_RIGHT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_MOVE_UP() As String
            Get
                Return ResourceManager.GetString("MENU_MOVE_UP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_NEXT() As String
            Get
                Return ResourceManager.GetString("MENU_NEXT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_ORDER() As String
            Get
                Return ResourceManager.GetString("MENU_ORDER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_ORGANIZE_MEASURES() As String
            Get
                Return ResourceManager.GetString("MENU_ORGANIZE_MEASURES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_ORGANIZE_MEMBERS() As String
            Get
                Return ResourceManager.GetString("MENU_ORGANIZE_MEMBERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_REMOVE_FILTER() As String
            Get
                Return ResourceManager.GetString("MENU_REMOVE_FILTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_SELECTED_MEASURE() As String
            Get
                Return ResourceManager.GetString("MENU_SELECTED_MEASURE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_SELECTION_TYPE() As String
            Get
                Return ResourceManager.GetString("MENU_SELECTION_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_SORT() As String
            Get
                Return ResourceManager.GetString("MENU_SORT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_ADD_CUBE_DIMENSIONS() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_ADD_CUBE_DIMENSIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_ADD_REMOVE_MEASURES() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_ADD_REMOVE_MEASURES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_ADD_REMOVE_OBJECTS() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_ADD_REMOVE_OBJECTS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_CHANGE_AXIS() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_CHANGE_AXIS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_CONNECT_TO_CUBE() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_CONNECT_TO_CUBE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_DEFINE_EXCEPTIONS() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_DEFINE_EXCEPTIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_DISPLAY() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_DISPLAY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_DISPLAY_FULL() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_DISPLAY_FULL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_DISPLAY_PARTIAL() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_DISPLAY_PARTIAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_DISPLAY_SIMPLE() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_DISPLAY_SIMPLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_RESULTS_DISPLAY() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_RESULTS_DISPLAY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_RESULTS_DISPLAY_AVERAGE() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_RESULTS_DISPLAY_AVERAGE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_RESULTS_DISPLAY_DIFFERENCE() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_RESULTS_DISPLAY_DIFFERENCE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_RESULTS_DISPLAY_MAX_MIN() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_RESULTS_DISPLAY_MAX_MIN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_RESULTS_DISPLAY_PERCENT_SERIES() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_RESULTS_DISPLAY_PERCENT_SERIES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_RESULTS_DISPLAY_PERCENT_SET() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_RESULTS_DISPLAY_PERCENT_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_RESULTS_DISPLAY_QUERY_RESULTS() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_RESULTS_DISPLAY_QUERY_RESULTS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_RESULTS_DISPLAY_RANK() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_RESULTS_DISPLAY_RANK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_TABLE_RESULTS_DISPLAY_SUMS() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_RESULTS_DISPLAY_SUMS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_UNCHECK_ALL() As String
            Get
                Return ResourceManager.GetString("MENU_UNCHECK_ALL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MENU_WORST() As String
            Get
                Return ResourceManager.GetString("MENU_WORST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MESSAGE_EMPTY_CELLSET() As String
            Get
                Return ResourceManager.GetString("MESSAGE_EMPTY_CELLSET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property MORE() As String
            Get
                Return ResourceManager.GetString("MORE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property POPUP_MENU_CREATE_MEASURE() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CREATE_MEASURE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property STATUS_CONNECTION_TO_CUBE() As String
            Get
                Return ResourceManager.GetString("STATUS_CONNECTION_TO_CUBE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_APPLY() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_APPLY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_AVAILABLE_STYLE() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_AVAILABLE_STYLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_AVERAGE_BOTTOM() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_AVERAGE_BOTTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_AVERAGE_RIGHT() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_AVERAGE_RIGHT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_AVERAGE_RIGHT_BOTTOM() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_AVERAGE_RIGHT_BOTTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_COLUMN_HEADER() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_COLUMN_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_DATA_CELL() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_DATA_CELL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_DEFAULT() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_DEFAULT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_DIFFERENCE_BOTTOM() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_DIFFERENCE_BOTTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_DIFFERENCE_RIGHT() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_DIFFERENCE_RIGHT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_DIFFERENCE_RIGHT_BOTTOM() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_DIFFERENCE_RIGHT_BOTTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_EMPTY_AREA() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_EMPTY_AREA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_EXTRA_COLUMN_HEADER() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_EXTRA_COLUMN_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_EXTRA_ROW_HEADER() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_EXTRA_ROW_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_LOAD() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_LOAD", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_MAX() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_MAX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_MIN() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_MIN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_RANK_BOTTOM() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_RANK_BOTTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_RANK_RIGHT() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_RANK_RIGHT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_RANK_RIGHT_BOTTOM() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_RANK_RIGHT_BOTTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_RESET() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_RESET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_ROW_HEADER() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_ROW_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_SAVE() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_SAVE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_SERIES_BOTTOM() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_SERIES_BOTTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_SERIES_RIGHT() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_SERIES_RIGHT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_SERIES_RIGHT_BOTTOM() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_SERIES_RIGHT_BOTTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_SET_BOTTOM() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_SET_BOTTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_SET_RIGHT() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_SET_RIGHT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_SET_RIGHT_BOTTOM() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_SET_RIGHT_BOTTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_SUM_BOTTOM() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_SUM_BOTTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_SUM_RIGHT() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_SUM_RIGHT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_SUM_RIGHT_BOTTOM() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_SUM_RIGHT_BOTTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TABLE_STYLE_TEXT_ALIGN() As String
            Get
                Return ResourceManager.GetString("TABLE_STYLE_TEXT_ALIGN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_PRINTING_ERROR_MESSAGE_TITLE() As String
            Get
                Return ResourceManager.GetString("Z00001_PRINTING_ERROR_MESSAGE_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_PRINTING_ERROR_PRINTER_NOT_FOUND() As String
            Get
                Return ResourceManager.GetString("Z00001_PRINTING_ERROR_PRINTER_NOT_FOUND", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_PRINTING_ERROR_UNKNOWN() As String
            Get
                Return ResourceManager.GetString("Z00001_PRINTING_ERROR_UNKNOWN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_MENU_DD_LEVEL_MINUS() As String
            Get
                Return ResourceManager.GetString("Z00002_MENU_DD_LEVEL_MINUS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_MENU_DD_LEVEL_PLUS() As String
            Get
                Return ResourceManager.GetString("Z00002_MENU_DD_LEVEL_PLUS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_MENU_DD_MEMBER_MINUS() As String
            Get
                Return ResourceManager.GetString("Z00002_MENU_DD_MEMBER_MINUS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_MENU_DD_MEMBER_PLUS() As String
            Get
                Return ResourceManager.GetString("Z00002_MENU_DD_MEMBER_PLUS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_MENU_DD_SET_MINUS() As String
            Get
                Return ResourceManager.GetString("Z00002_MENU_DD_SET_MINUS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_MENU_DD_SET_PLUS() As String
            Get
                Return ResourceManager.GetString("Z00002_MENU_DD_SET_PLUS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_ADD_DIMENSION_ABOVE() As String
            Get
                Return ResourceManager.GetString("Z00003_ADD_DIMENSION_ABOVE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_ADD_DIMENSION_BEFORE() As String
            Get
                Return ResourceManager.GetString("Z00003_ADD_DIMENSION_BEFORE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_APPLY_NONEMPTY_IN_COLUMNS() As String
            Get
                Return ResourceManager.GetString("Z00003_APPLY_NONEMPTY_IN_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_APPLY_NONEMPTY_IN_ROWS() As String
            Get
                Return ResourceManager.GetString("Z00003_APPLY_NONEMPTY_IN_ROWS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_APPLY_TO_DATA_ALSO() As String
            Get
                Return ResourceManager.GetString("Z00003_APPLY_TO_DATA_ALSO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_AVG_VALUE() As String
            Get
                Return ResourceManager.GetString("Z00003_AVG_VALUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_CAPTION() As String
            Get
                Return ResourceManager.GetString("Z00003_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_COLUMNS() As String
            Get
                Return ResourceManager.GetString("Z00003_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_DIMENSION() As String
            Get
                Return ResourceManager.GetString("Z00003_DIMENSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_HIERARCHY() As String
            Get
                Return ResourceManager.GetString("Z00003_HIERARCHY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_LEVEL_CAPTION() As String
            Get
                Return ResourceManager.GetString("Z00003_LEVEL_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_LEVEL_DEPTH() As String
            Get
                Return ResourceManager.GetString("Z00003_LEVEL_DEPTH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_LEVEL_OF() As String
            Get
                Return ResourceManager.GetString("Z00003_LEVEL_OF", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_MAX_VALUE() As String
            Get
                Return ResourceManager.GetString("Z00003_MAX_VALUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_MEASURE() As String
            Get
                Return ResourceManager.GetString("Z00003_MEASURE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_MIN_VALUE() As String
            Get
                Return ResourceManager.GetString("Z00003_MIN_VALUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_ROWS() As String
            Get
                Return ResourceManager.GetString("Z00003_ROWS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_VALUES() As String
            Get
                Return ResourceManager.GetString("Z00003_VALUES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00007_Function() As String
            Get
                Return ResourceManager.GetString("Z00007_Function", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00014_REPLACE_DIMENZ0014_REPLACE_DIMENSIONSION_ONLY() As String
            Get
                Return ResourceManager.GetString("Z00014_REPLACE_DIMENZ0014_REPLACE_DIMENSIONSION_ONLY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0004_CELLSET_MORE_AXIS() As String
            Get
                Return ResourceManager.GetString("Z0004_CELLSET_MORE_AXIS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0004_EMPTY_RESULT() As String
            Get
                Return ResourceManager.GetString("Z0004_EMPTY_RESULT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0004_FORMAT_STRING() As String
            Get
                Return ResourceManager.GetString("Z0004_FORMAT_STRING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0004_NAME() As String
            Get
                Return ResourceManager.GetString("Z0004_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0004_RELATION() As String
            Get
                Return ResourceManager.GetString("Z0004_RELATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0004_SOLVE_ORDER() As String
            Get
                Return ResourceManager.GetString("Z0004_SOLVE_ORDER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0005_COLUMN() As String
            Get
                Return ResourceManager.GetString("Z0005_COLUMN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0005_IMPORT_MASTER_CATALOG() As String
            Get
                Return ResourceManager.GetString("Z0005_IMPORT_MASTER_CATALOG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0005_IMPORT_MY_CATALOG() As String
            Get
                Return ResourceManager.GetString("Z0005_IMPORT_MY_CATALOG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0005_OPTIONS() As String
            Get
                Return ResourceManager.GetString("Z0005_OPTIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0005_ROW() As String
            Get
                Return ResourceManager.GetString("Z0005_ROW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0005_SAVE() As String
            Get
                Return ResourceManager.GetString("Z0005_SAVE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0005_SUBTOTALS() As String
            Get
                Return ResourceManager.GetString("Z0005_SUBTOTALS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0005_SUM() As String
            Get
                Return ResourceManager.GetString("Z0005_SUM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0006_MEMBER_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("Z0006_MEMBER_PROPERTIES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0006_PUSH_TO_FILTER() As String
            Get
                Return ResourceManager.GetString("Z0006_PUSH_TO_FILTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0006_REPLACE_DIMENSION() As String
            Get
                Return ResourceManager.GetString("Z0006_REPLACE_DIMENSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Automatic() As String
            Get
                Return ResourceManager.GetString("Z00069_Automatic", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Backgrounf() As String
            Get
                Return ResourceManager.GetString("Z00069_Backgrounf", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Bar_will_cover() As String
            Get
                Return ResourceManager.GetString("Z00069_Bar_will_cover", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Exceptions() As String
            Get
                Return ResourceManager.GetString("Z00069_Exceptions", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Font_Size() As String
            Get
                Return ResourceManager.GetString("Z00069_Font_Size", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Forecast() As String
            Get
                Return ResourceManager.GetString("Z00069_Forecast", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Height() As String
            Get
                Return ResourceManager.GetString("Z00069_Height", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Max() As String
            Get
                Return ResourceManager.GetString("Z00069_Max", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Max_Y() As String
            Get
                Return ResourceManager.GetString("Z00069_Max_Y", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Merge_columns() As String
            Get
                Return ResourceManager.GetString("Z00069_Merge_columns", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Merge_rows() As String
            Get
                Return ResourceManager.GetString("Z00069_Merge_rows", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_MG() As String
            Get
                Return ResourceManager.GetString("Z00069_MG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_MG_Type() As String
            Get
                Return ResourceManager.GetString("Z00069_MG_Type", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Min() As String
            Get
                Return ResourceManager.GetString("Z00069_Min", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_MiniGraf_Config() As String
            Get
                Return ResourceManager.GetString("Z00069_MiniGraf_Config", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_MinMaxDots() As String
            Get
                Return ResourceManager.GetString("Z00069_MinMaxDots", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Percentage_of() As String
            Get
                Return ResourceManager.GetString("Z00069_Percentage_of", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Redish() As String
            Get
                Return ResourceManager.GetString("Z00069_Redish", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Reset() As String
            Get
                Return ResourceManager.GetString("Z00069_Reset", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Single_bar_size() As String
            Get
                Return ResourceManager.GetString("Z00069_Single_bar_size", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_SINGLE_SERIE_COLOR() As String
            Get
                Return ResourceManager.GetString("Z00069_SINGLE_SERIE_COLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Spred() As String
            Get
                Return ResourceManager.GetString("Z00069_Spred", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Width() As String
            Get
                Return ResourceManager.GetString("Z00069_Width", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00069_Y_numbers() As String
            Get
                Return ResourceManager.GetString("Z00069_Y_numbers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0007_CHANGED() As String
            Get
                Return ResourceManager.GetString("Z0007_CHANGED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0007_EXCEPTIONS() As String
            Get
                Return ResourceManager.GetString("Z0007_EXCEPTIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0007_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z0007_MEMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0007_REMOVED() As String
            Get
                Return ResourceManager.GetString("Z0007_REMOVED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0007_SET() As String
            Get
                Return ResourceManager.GetString("Z0007_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00070_PREVIEW() As String
            Get
                Return ResourceManager.GetString("Z00070_PREVIEW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00071_BACKWARD_DIAGONAL() As String
            Get
                Return ResourceManager.GetString("Z00071_BACKWARD_DIAGONAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00071_FORWARD_DIAGONAL() As String
            Get
                Return ResourceManager.GetString("Z00071_FORWARD_DIAGONAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00071_HORIZONTAL() As String
            Get
                Return ResourceManager.GetString("Z00071_HORIZONTAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00071_ROTATION() As String
            Get
                Return ResourceManager.GetString("Z00071_ROTATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00071_VERTICAL() As String
            Get
                Return ResourceManager.GetString("Z00071_VERTICAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00071_XLABELS() As String
            Get
                Return ResourceManager.GetString("Z00071_XLABELS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00072_Avg() As String
            Get
                Return ResourceManager.GetString("Z00072_Avg", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00072_FirstLast() As String
            Get
                Return ResourceManager.GetString("Z00072_FirstLast", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00072_LOAD_CONFIG() As String
            Get
                Return ResourceManager.GetString("Z00072_LOAD_CONFIG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00072_MinMax() As String
            Get
                Return ResourceManager.GetString("Z00072_MinMax", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00072_PIN_RELATIVE() As String
            Get
                Return ResourceManager.GetString("Z00072_PIN_RELATIVE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00072_SAVE_CONGIG() As String
            Get
                Return ResourceManager.GetString("Z00072_SAVE_CONGIG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0008_ADD_DIMENSION() As String
            Get
                Return ResourceManager.GetString("Z0008_ADD_DIMENSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0008_ADD_REMOVE_MEASURE() As String
            Get
                Return ResourceManager.GetString("Z0008_ADD_REMOVE_MEASURE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0008_ADD_REMOVE_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z0008_ADD_REMOVE_MEMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0008_EMPTY_CELLSET() As String
            Get
                Return ResourceManager.GetString("Z0008_EMPTY_CELLSET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0008_PARENT() As String
            Get
                Return ResourceManager.GetString("Z0008_PARENT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0009_MOVE_DIMENSION_TO_ANOTHER_AXIS() As String
            Get
                Return ResourceManager.GetString("Z0009_MOVE_DIMENSION_TO_ANOTHER_AXIS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0009_MOVE_DIMENSION_TO_COLUMNS() As String
            Get
                Return ResourceManager.GetString("Z0009_MOVE_DIMENSION_TO_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0009_MOVE_DIMENSION_TO_ROWS() As String
            Get
                Return ResourceManager.GetString("Z0009_MOVE_DIMENSION_TO_ROWS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0009_MOVE_MEMBER_TO_ANOTHER_AXIS() As String
            Get
                Return ResourceManager.GetString("Z0009_MOVE_MEMBER_TO_ANOTHER_AXIS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0010_NONEMPTY_ADD_COL() As String
            Get
                Return ResourceManager.GetString("Z0010_NONEMPTY_ADD_COL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0010_NONEMPTY_ADD_ROW() As String
            Get
                Return ResourceManager.GetString("Z0010_NONEMPTY_ADD_ROW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0010_NONEMPTY_REMOVE_COL() As String
            Get
                Return ResourceManager.GetString("Z0010_NONEMPTY_REMOVE_COL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0010_NONEMPTY_REMOVE_ROW() As String
            Get
                Return ResourceManager.GetString("Z0010_NONEMPTY_REMOVE_ROW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0011_ADD_TO_COLUMNS() As String
            Get
                Return ResourceManager.GetString("Z0011_ADD_TO_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0011_ADD_TO_ROW() As String
            Get
                Return ResourceManager.GetString("Z0011_ADD_TO_ROW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0011_LABEL_BOTTOM() As String
            Get
                Return ResourceManager.GetString("Z0011_LABEL_BOTTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0011_LABEL_LEFT() As String
            Get
                Return ResourceManager.GetString("Z0011_LABEL_LEFT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0011_LABEL_RIGHT() As String
            Get
                Return ResourceManager.GetString("Z0011_LABEL_RIGHT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0011_LABEL_TOP() As String
            Get
                Return ResourceManager.GetString("Z0011_LABEL_TOP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0012_DISSIPATION() As String
            Get
                Return ResourceManager.GetString("Z0012_DISSIPATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0013_CHANGE_AXIS() As String
            Get
                Return ResourceManager.GetString("Z0013_CHANGE_AXIS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0013_ISOLATE_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z0013_ISOLATE_MEMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0013_REMOVE_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z0013_REMOVE_MEMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0015_ADD_CALC_MEAUSRE() As String
            Get
                Return ResourceManager.GetString("Z0015_ADD_CALC_MEAUSRE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0016_CANCEL() As String
            Get
                Return ResourceManager.GetString("Z0016_CANCEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0016_EMPTY_CELLSET() As String
            Get
                Return ResourceManager.GetString("Z0016_EMPTY_CELLSET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0016_ERROR_OCCURED() As String
            Get
                Return ResourceManager.GetString("Z0016_ERROR_OCCURED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0016_EXECUTING() As String
            Get
                Return ResourceManager.GetString("Z0016_EXECUTING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0016_EXECUTION_CANCELED() As String
            Get
                Return ResourceManager.GetString("Z0016_EXECUTION_CANCELED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0016_NO_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("Z0016_NO_DESCRIPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0017_PLEASE_WAIT() As String
            Get
                Return ResourceManager.GetString("Z0017_PLEASE_WAIT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0018_DIALOG_SELECT_MEMBER_FOR_COLORS() As String
            Get
                Return ResourceManager.GetString("Z0018_DIALOG_SELECT_MEMBER_FOR_COLORS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0019_SELECTED_MEASURE_1() As String
            Get
                Return ResourceManager.GetString("Z0019_SELECTED_MEASURE_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0019_SELECTED_MEASURE_2() As String
            Get
                Return ResourceManager.GetString("Z0019_SELECTED_MEASURE_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0020_WITH_ELEMENTS_1() As String
            Get
                Return ResourceManager.GetString("Z0020_WITH_ELEMENTS_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0020_WITH_ELEMENTS_2() As String
            Get
                Return ResourceManager.GetString("Z0020_WITH_ELEMENTS_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0021_DO_YOU_WANT() As String
            Get
                Return ResourceManager.GetString("Z0021_DO_YOU_WANT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0022_DDLEVEL_EX_BOTTOM() As String
            Get
                Return ResourceManager.GetString("Z0022_DDLEVEL_EX_BOTTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0022_DDLEVEL_EX_TOP() As String
            Get
                Return ResourceManager.GetString("Z0022_DDLEVEL_EX_TOP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0022_DDMEMBER_EX_BOTTOM1() As String
            Get
                Return ResourceManager.GetString("Z0022_DDMEMBER_EX_BOTTOM1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0022_DDMEMBER_EX_TOP1() As String
            Get
                Return ResourceManager.GetString("Z0022_DDMEMBER_EX_TOP1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0023_REPORT_PROTECTED() As String
            Get
                Return ResourceManager.GetString("Z0023_REPORT_PROTECTED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0023_REPORT_PROTECTED_1() As String
            Get
                Return ResourceManager.GetString("Z0023_REPORT_PROTECTED_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0024_LICENSE_RESTRICTION() As String
            Get
                Return ResourceManager.GetString("Z0024_LICENSE_RESTRICTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0024_LICENSE_RESTRICTION_1() As String
            Get
                Return ResourceManager.GetString("Z0024_LICENSE_RESTRICTION_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0025_REMOVE_FROM_TOOLTIP() As String
            Get
                Return ResourceManager.GetString("Z0025_REMOVE_FROM_TOOLTIP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0025_SHOW_ALL_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("Z0025_SHOW_ALL_PROPERTIES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0025_SHOW_IN_TOOLTIP() As String
            Get
                Return ResourceManager.GetString("Z0025_SHOW_IN_TOOLTIP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0026_ADD_TO_TABLE() As String
            Get
                Return ResourceManager.GetString("Z0026_ADD_TO_TABLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0026_DO_YOU_WANT_TO_EXIT() As String
            Get
                Return ResourceManager.GetString("Z0026_DO_YOU_WANT_TO_EXIT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0026_MP_FOR_HIERARCHY() As String
            Get
                Return ResourceManager.GetString("Z0026_MP_FOR_HIERARCHY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0026_MP_FOR_HIERARCHY1() As String
            Get
                Return ResourceManager.GetString("Z0026_MP_FOR_HIERARCHY1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0027_AT_LEAST() As String
            Get
                Return ResourceManager.GetString("Z0027_AT_LEAST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0027_USE_MDX() As String
            Get
                Return ResourceManager.GetString("Z0027_USE_MDX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0027_USE_MDX_1() As String
            Get
                Return ResourceManager.GetString("Z0027_USE_MDX_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0027_USE_MDX_LABEL() As String
            Get
                Return ResourceManager.GetString("Z0027_USE_MDX_LABEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0028_20000_CELLS() As String
            Get
                Return ResourceManager.GetString("Z0028_20000_CELLS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0028_20000_CELLS_1() As String
            Get
                Return ResourceManager.GetString("Z0028_20000_CELLS_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0029_ADD_DIMENSION() As String
            Get
                Return ResourceManager.GetString("Z0029_ADD_DIMENSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0029_CREATING_RENDERERS() As String
            Get
                Return ResourceManager.GetString("Z0029_CREATING_RENDERERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0029_PREPARING_MG_VALUES() As String
            Get
                Return ResourceManager.GetString("Z0029_PREPARING_MG_VALUES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0029_PREPARING_MINIGRAPHS() As String
            Get
                Return ResourceManager.GetString("Z0029_PREPARING_MINIGRAPHS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0029_SIZING_COLUMNS() As String
            Get
                Return ResourceManager.GetString("Z0029_SIZING_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0029_TABLE() As String
            Get
                Return ResourceManager.GetString("Z0029_TABLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0030_FOLDER() As String
            Get
                Return ResourceManager.GetString("Z0030_FOLDER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0030_FOLDER_1() As String
            Get
                Return ResourceManager.GetString("Z0030_FOLDER_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0030_MEASURE_CONTAINS_1() As String
            Get
                Return ResourceManager.GetString("Z0030_MEASURE_CONTAINS_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0030_MEASURE_CONTAINS_2() As String
            Get
                Return ResourceManager.GetString("Z0030_MEASURE_CONTAINS_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0030_PF() As String
            Get
                Return ResourceManager.GetString("Z0030_PF", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0030_PF_1() As String
            Get
                Return ResourceManager.GetString("Z0030_PF_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0030_PF_2() As String
            Get
                Return ResourceManager.GetString("Z0030_PF_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0030_PF_3() As String
            Get
                Return ResourceManager.GetString("Z0030_PF_3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0030_PF_4() As String
            Get
                Return ResourceManager.GetString("Z0030_PF_4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0030_PF_5() As String
            Get
                Return ResourceManager.GetString("Z0030_PF_5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0030_PF_6() As String
            Get
                Return ResourceManager.GetString("Z0030_PF_6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0030_PUSH_TO_FILTER() As String
            Get
                Return ResourceManager.GetString("Z0030_PUSH_TO_FILTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0031_REPLACE_FILTER() As String
            Get
                Return ResourceManager.GetString("Z0031_REPLACE_FILTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0032_FILTER_AXIS_NO_DEF() As String
            Get
                Return ResourceManager.GetString("Z0032_FILTER_AXIS_NO_DEF", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0032_FILTER_AXIS_NO_DEF_1() As String
            Get
                Return ResourceManager.GetString("Z0032_FILTER_AXIS_NO_DEF_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0032_GOTO() As String
            Get
                Return ResourceManager.GetString("Z0032_GOTO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0032_MENU_ENUMERATE_COL() As String
            Get
                Return ResourceManager.GetString("Z0032_MENU_ENUMERATE_COL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0032_MENU_ENUMERATE_ROW() As String
            Get
                Return ResourceManager.GetString("Z0032_MENU_ENUMERATE_ROW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0033_PASTE_DB() As String
            Get
                Return ResourceManager.GetString("Z0033_PASTE_DB", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0034_CONNECTION_TO_SERVER_LOST() As String
            Get
                Return ResourceManager.GetString("Z0034_CONNECTION_TO_SERVER_LOST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0035_CAN_NOT_CONNECT() As String
            Get
                Return ResourceManager.GetString("Z0035_CAN_NOT_CONNECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0035_DB_DROP_QUERY() As String
            Get
                Return ResourceManager.GetString("Z0035_DB_DROP_QUERY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0035_DB_DROP_QUERY1() As String
            Get
                Return ResourceManager.GetString("Z0035_DB_DROP_QUERY1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0035_DB_DROP_QUERY11() As String
            Get
                Return ResourceManager.GetString("Z0035_DB_DROP_QUERY11", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0035_DB_DROP_QUERY111() As String
            Get
                Return ResourceManager.GetString("Z0035_DB_DROP_QUERY111", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0035_MEASURE_PAIR() As String
            Get
                Return ResourceManager.GetString("Z0035_MEASURE_PAIR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0036_ERR_DIFF_HIERARCHY() As String
            Get
                Return ResourceManager.GetString("Z0036_ERR_DIFF_HIERARCHY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0036_ERR_DIFF_HIERARCHY_1() As String
            Get
                Return ResourceManager.GetString("Z0036_ERR_DIFF_HIERARCHY_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0037_DAmode_GroupName1() As String
            Get
                Return ResourceManager.GetString("Z0037_DAmode_GroupName1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0037_DAmode_PanelName() As String
            Get
                Return ResourceManager.GetString("Z0037_DAmode_PanelName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0037_DBAmode() As String
            Get
                Return ResourceManager.GetString("Z0037_DBAmode", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0037_DBAmode_1() As String
            Get
                Return ResourceManager.GetString("Z0037_DBAmode_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0037_DBAmode_2() As String
            Get
                Return ResourceManager.GetString("Z0037_DBAmode_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0037_DBAmode_COLUMNS() As String
            Get
                Return ResourceManager.GetString("Z0037_DBAmode_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0037_DBAmode_ROWS() As String
            Get
                Return ResourceManager.GetString("Z0037_DBAmode_ROWS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0038_NEW_WINDOW() As String
            Get
                Return ResourceManager.GetString("Z0038_NEW_WINDOW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0039_CLEAR_SUBTOTALS() As String
            Get
                Return ResourceManager.GetString("Z0039_CLEAR_SUBTOTALS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0039_COL_AVERAGE() As String
            Get
                Return ResourceManager.GetString("Z0039_COL_AVERAGE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0039_COL_COUNT() As String
            Get
                Return ResourceManager.GetString("Z0039_COL_COUNT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0039_COL_SUM() As String
            Get
                Return ResourceManager.GetString("Z0039_COL_SUM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0039_COL_SUM_ALL() As String
            Get
                Return ResourceManager.GetString("Z0039_COL_SUM_ALL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0039_GROUPING() As String
            Get
                Return ResourceManager.GetString("Z0039_GROUPING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0039_GROUPING_BY() As String
            Get
                Return ResourceManager.GetString("Z0039_GROUPING_BY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0039_GROUPING_CLEAR() As String
            Get
                Return ResourceManager.GetString("Z0039_GROUPING_CLEAR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0039_GROUPING_SET() As String
            Get
                Return ResourceManager.GetString("Z0039_GROUPING_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0040_ADD_ROW_NUMBERS() As String
            Get
                Return ResourceManager.GetString("Z0040_ADD_ROW_NUMBERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0040_ADD_USER_GROUPS() As String
            Get
                Return ResourceManager.GetString("Z0040_ADD_USER_GROUPS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0040_DEFINE_USER_GROUPS() As String
            Get
                Return ResourceManager.GetString("Z0040_DEFINE_USER_GROUPS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0040_FILTER_AXIS_PROBLEM() As String
            Get
                Return ResourceManager.GetString("Z0040_FILTER_AXIS_PROBLEM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0040_FILTER_AXIS_PROBLEM_1() As String
            Get
                Return ResourceManager.GetString("Z0040_FILTER_AXIS_PROBLEM_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0040_REMOVE_ROW_NUMBERS() As String
            Get
                Return ResourceManager.GetString("Z0040_REMOVE_ROW_NUMBERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0040_REMOVE_USER_GROUPS() As String
            Get
                Return ResourceManager.GetString("Z0040_REMOVE_USER_GROUPS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_CAPTION() As String
            Get
                Return ResourceManager.GetString("Z0041_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_CLEAR() As String
            Get
                Return ResourceManager.GetString("Z0041_CLEAR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_CLEAR_ALL_COLORS() As String
            Get
                Return ResourceManager.GetString("Z0041_CLEAR_ALL_COLORS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_CLEAR_COLUMN_COLORS() As String
            Get
                Return ResourceManager.GetString("Z0041_CLEAR_COLUMN_COLORS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_CLEAR_ROW_COLORS() As String
            Get
                Return ResourceManager.GetString("Z0041_CLEAR_ROW_COLORS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_COLOR_COLUMN() As String
            Get
                Return ResourceManager.GetString("Z0041_COLOR_COLUMN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_COLOR_ROW() As String
            Get
                Return ResourceManager.GetString("Z0041_COLOR_ROW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_COLORS() As String
            Get
                Return ResourceManager.GetString("Z0041_COLORS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_FORMAT() As String
            Get
                Return ResourceManager.GetString("Z0041_FORMAT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_FROZEN_COLUMNS() As String
            Get
                Return ResourceManager.GetString("Z0041_FROZEN_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_FROZEN_COLUMNS_TITLE() As String
            Get
                Return ResourceManager.GetString("Z0041_FROZEN_COLUMNS_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_MEASURE_FORMAT() As String
            Get
                Return ResourceManager.GetString("Z0041_MEASURE_FORMAT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_MERGE() As String
            Get
                Return ResourceManager.GetString("Z0041_MERGE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_MERGE_CELLS() As String
            Get
                Return ResourceManager.GetString("Z0041_MERGE_CELLS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_MERGE_COLUMNS() As String
            Get
                Return ResourceManager.GetString("Z0041_MERGE_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_MERGE_ROWS() As String
            Get
                Return ResourceManager.GetString("Z0041_MERGE_ROWS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_UNMERGE_CELLS() As String
            Get
                Return ResourceManager.GetString("Z0041_UNMERGE_CELLS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_UNMERGE_COLUMNS() As String
            Get
                Return ResourceManager.GetString("Z0041_UNMERGE_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0041_UNMERGE_ROWS() As String
            Get
                Return ResourceManager.GetString("Z0041_UNMERGE_ROWS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0042_FROZEN_DEFAULT() As String
            Get
                Return ResourceManager.GetString("Z0042_FROZEN_DEFAULT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0042_REMOVE_BARS() As String
            Get
                Return ResourceManager.GetString("Z0042_REMOVE_BARS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0042_SET_FROZEN() As String
            Get
                Return ResourceManager.GetString("Z0042_SET_FROZEN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0042_SHOW_BARS() As String
            Get
                Return ResourceManager.GetString("Z0042_SHOW_BARS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0042_Y_GRAPH_MIN_VALUE() As String
            Get
                Return ResourceManager.GetString("Z0042_Y_GRAPH_MIN_VALUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0043_AVG() As String
            Get
                Return ResourceManager.GetString("Z0043_AVG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0043_COUNT() As String
            Get
                Return ResourceManager.GetString("Z0043_COUNT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0043_SUM() As String
            Get
                Return ResourceManager.GetString("Z0043_SUM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0044_ALIGNMENT() As String
            Get
                Return ResourceManager.GetString("Z0044_ALIGNMENT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0044_CENTER() As String
            Get
                Return ResourceManager.GetString("Z0044_CENTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0044_COMPANY_LOGO() As String
            Get
                Return ResourceManager.GetString("Z0044_COMPANY_LOGO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0044_COVER_PAGE() As String
            Get
                Return ResourceManager.GetString("Z0044_COVER_PAGE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0044_FOOTER() As String
            Get
                Return ResourceManager.GetString("Z0044_FOOTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0044_HEADER() As String
            Get
                Return ResourceManager.GetString("Z0044_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0044_OBJECT_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("Z0044_OBJECT_PROPERTIES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0044_PAGE_SETUP() As String
            Get
                Return ResourceManager.GetString("Z0044_PAGE_SETUP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0044_PRINTING() As String
            Get
                Return ResourceManager.GetString("Z0044_PRINTING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0044_TEXT() As String
            Get
                Return ResourceManager.GetString("Z0044_TEXT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0045_FILTER() As String
            Get
                Return ResourceManager.GetString("Z0045_FILTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0045_PAGE_COUNT() As String
            Get
                Return ResourceManager.GetString("Z0045_PAGE_COUNT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0045_PAGE_NUMBER() As String
            Get
                Return ResourceManager.GetString("Z0045_PAGE_NUMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0045_REPORT_NAME() As String
            Get
                Return ResourceManager.GetString("Z0045_REPORT_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0045_SHORT_DATE() As String
            Get
                Return ResourceManager.GetString("Z0045_SHORT_DATE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0046_MG() As String
            Get
                Return ResourceManager.GetString("Z0046_MG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0046_MG_DO_NOT_GROUP_MEASURES() As String
            Get
                Return ResourceManager.GetString("Z0046_MG_DO_NOT_GROUP_MEASURES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0046_MG_GROUP_MEASURES() As String
            Get
                Return ResourceManager.GetString("Z0046_MG_GROUP_MEASURES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0047_BACGROUND_CLEAR() As String
            Get
                Return ResourceManager.GetString("Z0047_BACGROUND_CLEAR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0047_GRAPH_STYLES() As String
            Get
                Return ResourceManager.GetString("Z0047_GRAPH_STYLES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0047_VS_OFF() As String
            Get
                Return ResourceManager.GetString("Z0047_VS_OFF", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0047_VS_ON() As String
            Get
                Return ResourceManager.GetString("Z0047_VS_ON", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0048_NOTES() As String
            Get
                Return ResourceManager.GetString("Z0048_NOTES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0048_NOTES_EDIT() As String
            Get
                Return ResourceManager.GetString("Z0048_NOTES_EDIT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0049_MGCONFIG_1() As String
            Get
                Return ResourceManager.GetString("Z0049_MGCONFIG_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0049_MGCONFIG_2() As String
            Get
                Return ResourceManager.GetString("Z0049_MGCONFIG_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0049_MGCONFIG_SELECT_BASE_COLOR() As String
            Get
                Return ResourceManager.GetString("Z0049_MGCONFIG_SELECT_BASE_COLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0049_MGCONFIG_SELECT_TYPE() As String
            Get
                Return ResourceManager.GetString("Z0049_MGCONFIG_SELECT_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0050_MENU_GRAPH_2D_INVERTED() As String
            Get
                Return ResourceManager.GetString("Z0050_MENU_GRAPH_2D_INVERTED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0050_MENU_GRAPH_2D_OUTLINE() As String
            Get
                Return ResourceManager.GetString("Z0050_MENU_GRAPH_2D_OUTLINE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0051_CLEAR_MG_QUESTION_1() As String
            Get
                Return ResourceManager.GetString("Z0051_CLEAR_MG_QUESTION_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0051_CLEAR_MG_QUESTION_2() As String
            Get
                Return ResourceManager.GetString("Z0051_CLEAR_MG_QUESTION_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0051_MENU_SINGLE_MG_CONFIG() As String
            Get
                Return ResourceManager.GetString("Z0051_MENU_SINGLE_MG_CONFIG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0051_MENU_SINGLE_MG_CONFIG_CLEAR_ALL() As String
            Get
                Return ResourceManager.GetString("Z0051_MENU_SINGLE_MG_CONFIG_CLEAR_ALL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0051_MENU_SINGLE_MG_CONFIG_CLEAR_SELECTED() As String
            Get
                Return ResourceManager.GetString("Z0051_MENU_SINGLE_MG_CONFIG_CLEAR_SELECTED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0052_COLOR() As String
            Get
                Return ResourceManager.GetString("Z0052_COLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0052_PIN_SHAPE() As String
            Get
                Return ResourceManager.GetString("Z0052_PIN_SHAPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0052_PIN_SHAPE__LINE_VERTICAL() As String
            Get
                Return ResourceManager.GetString("Z0052_PIN_SHAPE__LINE_VERTICAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0052_PIN_SHAPE_BOX() As String
            Get
                Return ResourceManager.GetString("Z0052_PIN_SHAPE_BOX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0052_PIN_SHAPE_DIAMOND() As String
            Get
                Return ResourceManager.GetString("Z0052_PIN_SHAPE_DIAMOND", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0052_PIN_SHAPE_DOT() As String
            Get
                Return ResourceManager.GetString("Z0052_PIN_SHAPE_DOT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0052_PIN_SHAPE_LINE_HOR() As String
            Get
                Return ResourceManager.GetString("Z0052_PIN_SHAPE_LINE_HOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0052_PIN_SHAPE_MINUS() As String
            Get
                Return ResourceManager.GetString("Z0052_PIN_SHAPE_MINUS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0052_PIN_SHAPE_PLUS() As String
            Get
                Return ResourceManager.GetString("Z0052_PIN_SHAPE_PLUS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0052_PIN_SHAPE_STAR() As String
            Get
                Return ResourceManager.GetString("Z0052_PIN_SHAPE_STAR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0052_PIN_SHAPE_TRI() As String
            Get
                Return ResourceManager.GetString("Z0052_PIN_SHAPE_TRI", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0053_AXIS_X() As String
            Get
                Return ResourceManager.GetString("Z0053_AXIS_X", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0053_AXIS_X_AVG() As String
            Get
                Return ResourceManager.GetString("Z0053_AXIS_X_AVG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0053_AXIS_X_Labels() As String
            Get
                Return ResourceManager.GetString("Z0053_AXIS_X_Labels", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0053_AXIS_X_MIN_MAX() As String
            Get
                Return ResourceManager.GetString("Z0053_AXIS_X_MIN_MAX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0053_AXIS_Y() As String
            Get
                Return ResourceManager.GetString("Z0053_AXIS_Y", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0053_AXIS_Y_NUMBERS() As String
            Get
                Return ResourceManager.GetString("Z0053_AXIS_Y_NUMBERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0054_MG_COMBI_1() As String
            Get
                Return ResourceManager.GetString("Z0054_MG_COMBI_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0054_MG_COMBI_2() As String
            Get
                Return ResourceManager.GetString("Z0054_MG_COMBI_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0055_REFERENCE_LINE_CLAER() As String
            Get
                Return ResourceManager.GetString("Z0055_REFERENCE_LINE_CLAER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0055_REFERENCE_LINE_HIGH() As String
            Get
                Return ResourceManager.GetString("Z0055_REFERENCE_LINE_HIGH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0055_REFERENCE_LINE_LOW() As String
            Get
                Return ResourceManager.GetString("Z0055_REFERENCE_LINE_LOW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0055_REFERENCE_LINE_MID() As String
            Get
                Return ResourceManager.GetString("Z0055_REFERENCE_LINE_MID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0055_REFERENCE_LINE_NONE() As String
            Get
                Return ResourceManager.GetString("Z0055_REFERENCE_LINE_NONE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0055_REFERENCE_LINE_SET() As String
            Get
                Return ResourceManager.GetString("Z0055_REFERENCE_LINE_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0055_REFERENCE_LINE_VALUE() As String
            Get
                Return ResourceManager.GetString("Z0055_REFERENCE_LINE_VALUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0056_REFERENCE_LINE() As String
            Get
                Return ResourceManager.GetString("Z0056_REFERENCE_LINE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0056_SCROLL_OFF() As String
            Get
                Return ResourceManager.GetString("Z0056_SCROLL_OFF", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0056_SCROLL_ON() As String
            Get
                Return ResourceManager.GetString("Z0056_SCROLL_ON", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0056_TEXT_ANGLE() As String
            Get
                Return ResourceManager.GetString("Z0056_TEXT_ANGLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0056_Y_AXIS_START_VALUE() As String
            Get
                Return ResourceManager.GetString("Z0056_Y_AXIS_START_VALUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0057_SUBTOTALS_ABOVE() As String
            Get
                Return ResourceManager.GetString("Z0057_SUBTOTALS_ABOVE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0057_SUBTOTALS_BELOW() As String
            Get
                Return ResourceManager.GetString("Z0057_SUBTOTALS_BELOW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0058_CELL_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("Z0058_CELL_PROPERTIES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0059_TABLE() As String
            Get
                Return ResourceManager.GetString("Z0059_TABLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0060_HIDE() As String
            Get
                Return ResourceManager.GetString("Z0060_HIDE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0060_UNHIDE() As String
            Get
                Return ResourceManager.GetString("Z0060_UNHIDE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0060_UNHIDE_ALL() As String
            Get
                Return ResourceManager.GetString("Z0060_UNHIDE_ALL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0061_SET_TABLE_BACK_COLOR() As String
            Get
                Return ResourceManager.GetString("Z0061_SET_TABLE_BACK_COLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0061_SET_TABLE_COLUMN_WIDTH() As String
            Get
                Return ResourceManager.GetString("Z0061_SET_TABLE_COLUMN_WIDTH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0061_SET_TABLE_CONDITION() As String
            Get
                Return ResourceManager.GetString("Z0061_SET_TABLE_CONDITION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0061_SET_TABLE_CONDITION_CONTAINS() As String
            Get
                Return ResourceManager.GetString("Z0061_SET_TABLE_CONDITION_CONTAINS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0061_SET_TABLE_CONDITION_ENDS() As String
            Get
                Return ResourceManager.GetString("Z0061_SET_TABLE_CONDITION_ENDS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0061_SET_TABLE_CONDITION_LEVEL() As String
            Get
                Return ResourceManager.GetString("Z0061_SET_TABLE_CONDITION_LEVEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0061_SET_TABLE_CONDITION_NONE() As String
            Get
                Return ResourceManager.GetString("Z0061_SET_TABLE_CONDITION_NONE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0061_SET_TABLE_CONDITION_STARTS() As String
            Get
                Return ResourceManager.GetString("Z0061_SET_TABLE_CONDITION_STARTS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0061_SET_TABLE_CONDITION_STRING() As String
            Get
                Return ResourceManager.GetString("Z0061_SET_TABLE_CONDITION_STRING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0061_SET_TABLE_FORE_COLOR() As String
            Get
                Return ResourceManager.GetString("Z0061_SET_TABLE_FORE_COLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0061_SET_TABLE_HIERARCHY() As String
            Get
                Return ResourceManager.GetString("Z0061_SET_TABLE_HIERARCHY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0061_SET_TABLE_HIERARCHY_UN() As String
            Get
                Return ResourceManager.GetString("Z0061_SET_TABLE_HIERARCHY_UN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0061_SET_TABLE_Member() As String
            Get
                Return ResourceManager.GetString("Z0061_SET_TABLE_Member", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0061_SET_TABLE_ROW_SET() As String
            Get
                Return ResourceManager.GetString("Z0061_SET_TABLE_ROW_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0062_STRIPES() As String
            Get
                Return ResourceManager.GetString("Z0062_STRIPES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0062_STRIPES_DATA() As String
            Get
                Return ResourceManager.GetString("Z0062_STRIPES_DATA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0062_STRIPES_HIERARCHY() As String
            Get
                Return ResourceManager.GetString("Z0062_STRIPES_HIERARCHY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0063_COLORS() As String
            Get
                Return ResourceManager.GetString("Z0063_COLORS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0063_CONDITION() As String
            Get
                Return ResourceManager.GetString("Z0063_CONDITION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0064_NO_AVAILABLE_NOTES() As String
            Get
                Return ResourceManager.GetString("Z0064_NO_AVAILABLE_NOTES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0065_RESET_COLUMN_WIDTH() As String
            Get
                Return ResourceManager.GetString("Z0065_RESET_COLUMN_WIDTH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0065_SET_COLUMN_WIDTH() As String
            Get
                Return ResourceManager.GetString("Z0065_SET_COLUMN_WIDTH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0066_CELL_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("Z0066_CELL_PROPERTIES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0066_DRILL_THROUGH() As String
            Get
                Return ResourceManager.GetString("Z0066_DRILL_THROUGH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0066_EXCEL_MODE_OFF() As String
            Get
                Return ResourceManager.GetString("Z0066_EXCEL_MODE_OFF", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0066_EXCEL_MODE_ON() As String
            Get
                Return ResourceManager.GetString("Z0066_EXCEL_MODE_ON", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0066_RESET_COLUMNS_ORDER() As String
            Get
                Return ResourceManager.GetString("Z0066_RESET_COLUMNS_ORDER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0066_RUN_ACTION() As String
            Get
                Return ResourceManager.GetString("Z0066_RUN_ACTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0067_PASTE_FROM_EXTERNAL_CLIPBOARD() As String
            Get
                Return ResourceManager.GetString("Z0067_PASTE_FROM_EXTERNAL_CLIPBOARD", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0068_ALREADY_EXISTS() As String
            Get
                Return ResourceManager.GetString("Z0068_ALREADY_EXISTS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0068_ALREADY_EXISTS_COLS() As String
            Get
                Return ResourceManager.GetString("Z0068_ALREADY_EXISTS_COLS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0069_CLPBOARD_CONTAINS() As String
            Get
                Return ResourceManager.GetString("Z0069_CLPBOARD_CONTAINS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0069_CLPBOARD_CONTAINS_1() As String
            Get
                Return ResourceManager.GetString("Z0069_CLPBOARD_CONTAINS_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0069_CLPBOARD_CONTAINS_2() As String
            Get
                Return ResourceManager.GetString("Z0069_CLPBOARD_CONTAINS_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0070_HIERARCHICAL() As String
            Get
                Return ResourceManager.GetString("Z0070_HIERARCHICAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0070_PRESERVE_PARENT() As String
            Get
                Return ResourceManager.GetString("Z0070_PRESERVE_PARENT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0070_REMOVE_PARENT() As String
            Get
                Return ResourceManager.GetString("Z0070_REMOVE_PARENT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0071_COPY_AND_PASTE() As String
            Get
                Return ResourceManager.GetString("Z0071_COPY_AND_PASTE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0071_ENABLED() As String
            Get
                Return ResourceManager.GetString("Z0071_ENABLED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0071_ITEM() As String
            Get
                Return ResourceManager.GetString("Z0071_ITEM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0071_ORGANIZE() As String
            Get
                Return ResourceManager.GetString("Z0071_ORGANIZE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0071_ORGANIZE_DIMENSIONS() As String
            Get
                Return ResourceManager.GetString("Z0071_ORGANIZE_DIMENSIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0072_RAG_DIALOG() As String
            Get
                Return ResourceManager.GetString("Z0072_RAG_DIALOG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0073_COLUMNS() As String
            Get
                Return ResourceManager.GetString("Z0073_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0073_ROWS() As String
            Get
                Return ResourceManager.GetString("Z0073_ROWS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0073_WRAP_OFF() As String
            Get
                Return ResourceManager.GetString("Z0073_WRAP_OFF", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0073_WRAP_ON() As String
            Get
                Return ResourceManager.GetString("Z0073_WRAP_ON", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0074_MEASURE_LABEL_FORMAT() As String
            Get
                Return ResourceManager.GetString("Z0074_MEASURE_LABEL_FORMAT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0075_END_VALUE() As String
            Get
                Return ResourceManager.GetString("Z0075_END_VALUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0075_NEGATIVE_TREND() As String
            Get
                Return ResourceManager.GetString("Z0075_NEGATIVE_TREND", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0075_POSITIVE_TREND() As String
            Get
                Return ResourceManager.GetString("Z0075_POSITIVE_TREND", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0075_START_VALUE() As String
            Get
                Return ResourceManager.GetString("Z0075_START_VALUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0076_LABELS_ANGLE() As String
            Get
                Return ResourceManager.GetString("Z0076_LABELS_ANGLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0077_MATH_EXPRESSION() As String
            Get
                Return ResourceManager.GetString("Z0077_MATH_EXPRESSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0077_MATH_EXPRESSION_1() As String
            Get
                Return ResourceManager.GetString("Z0077_MATH_EXPRESSION_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0078_ALREADY_EXISTS_MEASURE() As String
            Get
                Return ResourceManager.GetString("Z0078_ALREADY_EXISTS_MEASURE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0078_ALREADY_EXISTS_MEASURE_1() As String
            Get
                Return ResourceManager.GetString("Z0078_ALREADY_EXISTS_MEASURE_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0078_DIFF_AS_INDEX() As String
            Get
                Return ResourceManager.GetString("Z0078_DIFF_AS_INDEX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0078_DIFF_AS_PERCENT() As String
            Get
                Return ResourceManager.GetString("Z0078_DIFF_AS_PERCENT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0078_DIFF_AS_VALUE() As String
            Get
                Return ResourceManager.GetString("Z0078_DIFF_AS_VALUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0078_DIFF_PERCENT_1() As String
            Get
                Return ResourceManager.GetString("Z0078_DIFF_PERCENT_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0078_RANK() As String
            Get
                Return ResourceManager.GetString("Z0078_RANK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0078_RELATIONS() As String
            Get
                Return ResourceManager.GetString("Z0078_RELATIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0078_SERIES() As String
            Get
                Return ResourceManager.GetString("Z0078_SERIES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0078_SERIES_1() As String
            Get
                Return ResourceManager.GetString("Z0078_SERIES_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0078_SET_1() As String
            Get
                Return ResourceManager.GetString("Z0078_SET_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0078_WRITE_OWN_FORMAT() As String
            Get
                Return ResourceManager.GetString("Z0078_WRITE_OWN_FORMAT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0079_FORMULA_ERRORS() As String
            Get
                Return ResourceManager.GetString("Z0079_FORMULA_ERRORS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0079_MEASURE_NAME_COTAINS() As String
            Get
                Return ResourceManager.GetString("Z0079_MEASURE_NAME_COTAINS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0080_REFERENCED_MEASURE() As String
            Get
                Return ResourceManager.GetString("Z0080_REFERENCED_MEASURE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0080_REFERENCED_MEASURE_1() As String
            Get
                Return ResourceManager.GetString("Z0080_REFERENCED_MEASURE_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0080_REFERENCED_MEASURE_2() As String
            Get
                Return ResourceManager.GetString("Z0080_REFERENCED_MEASURE_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0080_REFERENCED_MEASURE_2_1() As String
            Get
                Return ResourceManager.GetString("Z0080_REFERENCED_MEASURE_2_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0080_REFERENCED_MEASURE_2_2() As String
            Get
                Return ResourceManager.GetString("Z0080_REFERENCED_MEASURE_2_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0081_MEASURE_M2_NOT_DEFINED() As String
            Get
                Return ResourceManager.GetString("Z0081_MEASURE_M2_NOT_DEFINED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0081_MEASURE_NAME_EMPTY() As String
            Get
                Return ResourceManager.GetString("Z0081_MEASURE_NAME_EMPTY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0082_CONNECTION_LOST() As String
            Get
                Return ResourceManager.GetString("Z0082_CONNECTION_LOST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0083_CANNOT_TEST_LOGICAL_EXPRESSIONS() As String
            Get
                Return ResourceManager.GetString("Z0083_CANNOT_TEST_LOGICAL_EXPRESSIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0083_CANNOT_TEST_LOGICAL_EXPRESSIONS_1() As String
            Get
                Return ResourceManager.GetString("Z0083_CANNOT_TEST_LOGICAL_EXPRESSIONS_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0083_TEST_MATH_EXPRESSION() As String
            Get
                Return ResourceManager.GetString("Z0083_TEST_MATH_EXPRESSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0084_LINE_THICKNESS() As String
            Get
                Return ResourceManager.GetString("Z0084_LINE_THICKNESS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0084_POINT_SIZE() As String
            Get
                Return ResourceManager.GetString("Z0084_POINT_SIZE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0085_RENAME() As String
            Get
                Return ResourceManager.GetString("Z0085_RENAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0086_RESET_HIERARCHY_NAME() As String
            Get
                Return ResourceManager.GetString("Z0086_RESET_HIERARCHY_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0086_SET_HIERARCHY_NAME() As String
            Get
                Return ResourceManager.GetString("Z0086_SET_HIERARCHY_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0087_CREATE_CALCULATED_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z0087_CREATE_CALCULATED_MEMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0087_M1() As String
            Get
                Return ResourceManager.GetString("Z0087_M1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0088_Measures_in_columns() As String
            Get
                Return ResourceManager.GetString("Z0088_Measures_in_columns", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0088_Measures_in_rows() As String
            Get
                Return ResourceManager.GetString("Z0088_Measures_in_rows", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0089_Difference_Pair() As String
            Get
                Return ResourceManager.GetString("Z0089_Difference_Pair", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0090_M1() As String
            Get
                Return ResourceManager.GetString("Z0090_M1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0090_M2() As String
            Get
                Return ResourceManager.GetString("Z0090_M2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0091_Difference_Columns() As String
            Get
                Return ResourceManager.GetString("Z0091_Difference_Columns", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0091_Difference_Rows() As String
            Get
                Return ResourceManager.GetString("Z0091_Difference_Rows", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0091_HIERYRCHY_STYLE() As String
            Get
                Return ResourceManager.GetString("Z0091_HIERYRCHY_STYLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0091_HIERYRCHY_STYLE_RB_DOWN() As String
            Get
                Return ResourceManager.GetString("Z0091_HIERYRCHY_STYLE_RB_DOWN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0091_HIERYRCHY_STYLE_RB_HORIZONTAL() As String
            Get
                Return ResourceManager.GetString("Z0091_HIERYRCHY_STYLE_RB_HORIZONTAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0091_HIERYRCHY_STYLE_RB_UP() As String
            Get
                Return ResourceManager.GetString("Z0091_HIERYRCHY_STYLE_RB_UP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0091_SET() As String
            Get
                Return ResourceManager.GetString("Z0091_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0091_TEXT_ORIENTATION() As String
            Get
                Return ResourceManager.GetString("Z0091_TEXT_ORIENTATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0092_HIERARCHY_TEXT_FORMAT() As String
            Get
                Return ResourceManager.GetString("Z0092_HIERARCHY_TEXT_FORMAT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0092_HIERARCHY_TEXT_FORMAT_REMOVE_ALL_HIERARCHIES_FORMAT() As String
            Get
                Return ResourceManager.GetString("Z0092_HIERARCHY_TEXT_FORMAT_REMOVE_ALL_HIERARCHIES_FORMAT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0092_HIERARCHY_TEXT_FORMAT_REMOVE_THIS_HIERARCHY_FORMAT() As String
            Get
                Return ResourceManager.GetString("Z0092_HIERARCHY_TEXT_FORMAT_REMOVE_THIS_HIERARCHY_FORMAT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0092_HIERARCHY_TEXT_FORMAT_SET() As String
            Get
                Return ResourceManager.GetString("Z0092_HIERARCHY_TEXT_FORMAT_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0093_EXCLUDE() As String
            Get
                Return ResourceManager.GetString("Z0093_EXCLUDE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0093_EXCLUDE_ONE_SERIE() As String
            Get
                Return ResourceManager.GetString("Z0093_EXCLUDE_ONE_SERIE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0093_EXCLUDE_RESET() As String
            Get
                Return ResourceManager.GetString("Z0093_EXCLUDE_RESET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0094_MG_ROWS_COLUMN_TO_MERGE() As String
            Get
                Return ResourceManager.GetString("Z0094_MG_ROWS_COLUMN_TO_MERGE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0094_MG_SET_COLUMN_TO_MERGE_ROWS() As String
            Get
                Return ResourceManager.GetString("Z0094_MG_SET_COLUMN_TO_MERGE_ROWS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0094_MG_SET_COLUMN_TO_MERGE_ROWS_DEFAULT() As String
            Get
                Return ResourceManager.GetString("Z0094_MG_SET_COLUMN_TO_MERGE_ROWS_DEFAULT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0095_SHOW_DETAILS() As String
            Get
                Return ResourceManager.GetString("Z0095_SHOW_DETAILS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0096_CLEAR_AVERAGE_AND_SUM() As String
            Get
                Return ResourceManager.GetString("Z0096_CLEAR_AVERAGE_AND_SUM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0097_ROW_COL_COLORS_FIRST() As String
            Get
                Return ResourceManager.GetString("Z0097_ROW_COL_COLORS_FIRST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z0097_ROW_COL_COLORS_LAST() As String
            Get
                Return ResourceManager.GetString("Z0097_ROW_COL_COLORS_LAST", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
