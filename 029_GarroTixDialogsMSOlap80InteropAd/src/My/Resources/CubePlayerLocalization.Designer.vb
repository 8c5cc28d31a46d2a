Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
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
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property DIALOG_QUERY_PARAMETER_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_QUERY_PARAMETER_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_QUERY_PARAMETER_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_QUERY_PARAMETER_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_SELECT_LINKED_PARAMETERS_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_LINKED_PARAMETERS_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_SELECT_LINKED_PARAMETERS_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_LINKED_PARAMETERS_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_SELECT_QUERY_PARAMETER_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_QUERY_PARAMETER_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_SELECT_QUERY_PARAMETER_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_QUERY_PARAMETER_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_SELECT_QUERY_PARAMETER_VALUE_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_QUERY_PARAMETER_VALUE_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_SELECT_QUERY_PARAMETER_VALUE_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_QUERY_PARAMETER_VALUE_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_SELECT_QUERY_PARAMETERS_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_QUERY_PARAMETERS_CAPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DIALOG_SELECT_QUERY_PARAMETERS_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_QUERY_PARAMETERS_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ACCEPT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ACCEPT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ADD() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ADD", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ALLOW_EXTENDED() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ALLOW_EXTENDED", resourceCulture)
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

        Friend Shared ReadOnly Property ELEMENT_CREATE_GUID() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CREATE_GUID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CUBE_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CUBE_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_CURRENT_VALUE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CURRENT_VALUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DATABASE_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DATABASE_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DATATYPE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DATATYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DEFAULT_VALUE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DEFAULT_VALUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DELETE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DELETE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DESCRIPTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_DISPLAY_TYPE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DISPLAY_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_HELP() As String
            Get
                Return ResourceManager.GetString("ELEMENT_HELP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_INDEX_POSITION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_INDEX_POSITION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ITEM_TYPE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEM_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ITEM_TYPE_1() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEM_TYPE_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ITEM_TYPE_10() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEM_TYPE_10", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ITEM_TYPE_11() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEM_TYPE_11", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ITEM_TYPE_12() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEM_TYPE_12", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ITEM_TYPE_13() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEM_TYPE_13", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ITEM_TYPE_14() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEM_TYPE_14", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ITEM_TYPE_2() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEM_TYPE_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ITEM_TYPE_3() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEM_TYPE_3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ITEM_TYPE_4() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEM_TYPE_4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ITEM_TYPE_5() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEM_TYPE_5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ITEM_TYPE_6() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEM_TYPE_6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ITEM_TYPE_7() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEM_TYPE_7", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ITEM_TYPE_8() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEM_TYPE_8", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ITEM_TYPE_9() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEM_TYPE_9", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_MDX_COMMAND() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MDX_COMMAND", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_MEASURE_SELECTED() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MEASURE_SELECTED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_MORE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MORE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_MP_INFO() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MP_INFO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_MP_LEVEL_UNIQUE_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MP_LEVEL_UNIQUE_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_MP_UNIQUE_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MP_UNIQUE_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_NEW_VALUE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_NEW_VALUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_OLD_VALUE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_OLD_VALUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_ORIGINAL_MDX() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ORIGINAL_MDX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PARAMETER_DATA_TYPE_1() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PARAMETER_DATA_TYPE_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PARAMETER_DATA_TYPE_2() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PARAMETER_DATA_TYPE_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PARAMETER_DATA_TYPE_3() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PARAMETER_DATA_TYPE_3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PARAMETER_DATA_TYPE_4() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PARAMETER_DATA_TYPE_4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PARAMETER_DATA_TYPE_5() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PARAMETER_DATA_TYPE_5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PARAMETER_DATA_TYPE_6() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PARAMETER_DATA_TYPE_6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PARAMETER_DATA_TYPE_7() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PARAMETER_DATA_TYPE_7", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PARAMETER_DATA_TYPE_8() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PARAMETER_DATA_TYPE_8", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PARAMETER_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PARAMETER_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_PARAMETER_SELECTED() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PARAMETER_SELECTED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_REPLACE_TYPE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_REPLACE_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_RESET() As String
            Get
                Return ResourceManager.GetString("ELEMENT_RESET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SELECT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SELECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SELECT_CUBE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SELECT_CUBE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SELECTED_PARAMETER() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SELECTED_PARAMETER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SERVER_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SERVER_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION_DISPLAY_1() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION_DISPLAY_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION_DISPLAY_10() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION_DISPLAY_10", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION_DISPLAY_11() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION_DISPLAY_11", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION_DISPLAY_12() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION_DISPLAY_12", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION_DISPLAY_13() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION_DISPLAY_13", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION_DISPLAY_2() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION_DISPLAY_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION_DISPLAY_3() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION_DISPLAY_3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION_DISPLAY_4() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION_DISPLAY_4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION_DISPLAY_5() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION_DISPLAY_5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION_DISPLAY_6() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION_DISPLAY_6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION_DISPLAY_7() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION_DISPLAY_7", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION_DISPLAY_8() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION_DISPLAY_8", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION_DISPLAY_9() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION_DISPLAY_9", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION_MODE_1() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION_MODE_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION_MODE_2() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION_MODE_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION_MODE_3() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION_MODE_3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUBSTITUTION_MODE_4() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUBSTITUTION_MODE_4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_SUGGESTED_ITEMS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SUGGESTED_ITEMS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_TARGET() As String
            Get
                Return ResourceManager.GetString("ELEMENT_TARGET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_TEST() As String
            Get
                Return ResourceManager.GetString("ELEMENT_TEST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMENT_USER_SUBSTITUTION_LIST() As String
            Get
                Return ResourceManager.GetString("ELEMENT_USER_SUBSTITUTION_LIST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ELEMETN_CURRENT_SELECTION() As String
            Get
                Return ResourceManager.GetString("ELEMETN_CURRENT_SELECTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TAB_CURRENT() As String
            Get
                Return ResourceManager.GetString("TAB_CURRENT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TAB_DEFAULT() As String
            Get
                Return ResourceManager.GetString("TAB_DEFAULT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TAB_GENERAL() As String
            Get
                Return ResourceManager.GetString("TAB_GENERAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TAB_MDX_COMMAND() As String
            Get
                Return ResourceManager.GetString("TAB_MDX_COMMAND", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property TAB_PARAMETERS() As String
            Get
                Return ResourceManager.GetString("TAB_PARAMETERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ADDITIONAL_INFO_REQUIRED() As String
            Get
                Return ResourceManager.GetString("Z00001_ADDITIONAL_INFO_REQUIRED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_Brows() As String
            Get
                Return ResourceManager.GetString("Z00001_Brows", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_DISPLAY_NAME() As String
            Get
                Return ResourceManager.GetString("Z00001_DISPLAY_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_1() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_2() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_3() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_4() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_DATA() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_DATA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_FORMAT() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_FORMAT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_FUNCTION() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_FUNCTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_GENERAL() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_GENERAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_INVALID() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_INVALID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_INVALID_BOOL_TYPE() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_INVALID_BOOL_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_INVALID_DIM_TYPE() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_INVALID_DIM_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_INVALID_HIE_TYPE() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_INVALID_HIE_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_INVALID_LEVEL_TYPE() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_INVALID_LEVEL_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_INVALID_LOG_TYPE() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_INVALID_LOG_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_INVALID_MEASURE_TYPE() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_INVALID_MEASURE_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_INVALID_MEM_TYPE() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_INVALID_MEM_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_INVALID_MP_TYPE() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_INVALID_MP_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_INVALID_NUM_TYPE() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_INVALID_NUM_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_INVALID_STR_TYPE() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_INVALID_STR_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_MORE_THEN_TWO_AXIS() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_MORE_THEN_TWO_AXIS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_NO_DATA() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_NO_DATA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_NO_DATA1() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_NO_DATA1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_PLEASE_REVIEW() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_PLEASE_REVIEW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_ERROR_UNEXPECTED() As String
            Get
                Return ResourceManager.GetString("Z00001_ERROR_UNEXPECTED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_MP() As String
            Get
                Return ResourceManager.GetString("Z00001_MP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_MP1() As String
            Get
                Return ResourceManager.GetString("Z00001_MP1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_MP11() As String
            Get
                Return ResourceManager.GetString("Z00001_MP11", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_MP2() As String
            Get
                Return ResourceManager.GetString("Z00001_MP2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_MP21() As String
            Get
                Return ResourceManager.GetString("Z00001_MP21", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_MP211() As String
            Get
                Return ResourceManager.GetString("Z00001_MP211", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_NAME_EXIST() As String
            Get
                Return ResourceManager.GetString("Z00001_NAME_EXIST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00001_OK() As String
            Get
                Return ResourceManager.GetString("Z00001_OK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_GENERAL() As String
            Get
                Return ResourceManager.GetString("Z00002_GENERAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_HIDDEN() As String
            Get
                Return ResourceManager.GetString("Z00002_HIDDEN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_MDX() As String
            Get
                Return ResourceManager.GetString("Z00002_MDX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_SIMGLE_M() As String
            Get
                Return ResourceManager.GetString("Z00002_SIMGLE_M", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_SUBST_MDX() As String
            Get
                Return ResourceManager.GetString("Z00002_SUBST_MDX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00002_SUBSTITUTION() As String
            Get
                Return ResourceManager.GetString("Z00002_SUBSTITUTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00003_CONNECT() As String
            Get
                Return ResourceManager.GetString("Z00003_CONNECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00045_MULTIPLE_ELEMENT_SELECTION() As String
            Get
                Return ResourceManager.GetString("Z00045_MULTIPLE_ELEMENT_SELECTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00045_SINGLE_ELEMENT_SELECTION() As String
            Get
                Return ResourceManager.GetString("Z00045_SINGLE_ELEMENT_SELECTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00046_BRACKET_TEST() As String
            Get
                Return ResourceManager.GetString("Z00046_BRACKET_TEST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00046_NOT_OK() As String
            Get
                Return ResourceManager.GetString("Z00046_NOT_OK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00046_OK() As String
            Get
                Return ResourceManager.GetString("Z00046_OK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00046_POSSIBLE_PROBLEM() As String
            Get
                Return ResourceManager.GetString("Z00046_POSSIBLE_PROBLEM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_CAPTION_CRITERIA() As String
            Get
                Return ResourceManager.GetString("Z00047_CAPTION_CRITERIA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_CAPTION_RESET() As String
            Get
                Return ResourceManager.GetString("Z00047_CAPTION_RESET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_FUNCTION_ALL() As String
            Get
                Return ResourceManager.GetString("Z00047_FUNCTION_ALL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_FUNCTION_BEGINS() As String
            Get
                Return ResourceManager.GetString("Z00047_FUNCTION_BEGINS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_FUNCTION_CONTAINS() As String
            Get
                Return ResourceManager.GetString("Z00047_FUNCTION_CONTAINS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_FUNCTION_ENDS() As String
            Get
                Return ResourceManager.GetString("Z00047_FUNCTION_ENDS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_FUNCTION_EQUALS() As String
            Get
                Return ResourceManager.GetString("Z00047_FUNCTION_EQUALS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_FUNCTION_FIRST() As String
            Get
                Return ResourceManager.GetString("Z00047_FUNCTION_FIRST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_FUNCTION_GREATER() As String
            Get
                Return ResourceManager.GetString("Z00047_FUNCTION_GREATER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_FUNCTION_LAST() As String
            Get
                Return ResourceManager.GetString("Z00047_FUNCTION_LAST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_FUNCTION_LESS() As String
            Get
                Return ResourceManager.GetString("Z00047_FUNCTION_LESS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_VIEW_FUNCTIONS() As String
            Get
                Return ResourceManager.GetString("Z00047_VIEW_FUNCTIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_VIEW_LEVELS() As String
            Get
                Return ResourceManager.GetString("Z00047_VIEW_LEVELS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_VIEW_MEMBERS() As String
            Get
                Return ResourceManager.GetString("Z00047_VIEW_MEMBERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00048_COULD_NOT_FIND_LEVEL() As String
            Get
                Return ResourceManager.GetString("Z00048_COULD_NOT_FIND_LEVEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00048_PARAMETER_DEFAULT_VALUE() As String
            Get
                Return ResourceManager.GetString("Z00048_PARAMETER_DEFAULT_VALUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00048_PARAMETER_NAME() As String
            Get
                Return ResourceManager.GetString("Z00048_PARAMETER_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00048_YOU_MAY_CONTINUE() As String
            Get
                Return ResourceManager.GetString("Z00048_YOU_MAY_CONTINUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00049_COULD_NOT_FIND_DIMENSION() As String
            Get
                Return ResourceManager.GetString("Z00049_COULD_NOT_FIND_DIMENSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00049_COULD_NOT_FIND_HIERARCHY() As String
            Get
                Return ResourceManager.GetString("Z00049_COULD_NOT_FIND_HIERARCHY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00049_COULD_NOT_FIND_HIERARCHY_FOR_DIMENSION() As String
            Get
                Return ResourceManager.GetString("Z00049_COULD_NOT_FIND_HIERARCHY_FOR_DIMENSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00049_COULD_NOT_FIND_LEVEL() As String
            Get
                Return ResourceManager.GetString("Z00049_COULD_NOT_FIND_LEVEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00049_MORE_ELEMENTS() As String
            Get
                Return ResourceManager.GetString("Z00049_MORE_ELEMENTS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00050_CANNOT_CONNECT() As String
            Get
                Return ResourceManager.GetString("Z00050_CANNOT_CONNECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_AUTO() As String
            Get
                Return ResourceManager.GetString("Z00051_AUTO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_CRITERIA() As String
            Get
                Return ResourceManager.GetString("Z00051_CRITERIA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_FUNCTION() As String
            Get
                Return ResourceManager.GetString("Z00051_FUNCTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_LIMIT() As String
            Get
                Return ResourceManager.GetString("Z00051_LIMIT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_MEMBER_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("Z00051_MEMBER_PROPERTIES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_OPTIONS() As String
            Get
                Return ResourceManager.GetString("Z00051_OPTIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_RUN() As String
            Get
                Return ResourceManager.GetString("Z00051_RUN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_SEARCH() As String
            Get
                Return ResourceManager.GetString("Z00051_SEARCH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_SEARCH1() As String
            Get
                Return ResourceManager.GetString("Z00051_SEARCH1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_SELECT() As String
            Get
                Return ResourceManager.GetString("Z00051_SELECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_TIME_FUNCTION() As String
            Get
                Return ResourceManager.GetString("Z00051_TIME_FUNCTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00052_DATE_FORMAT_MUST() As String
            Get
                Return ResourceManager.GetString("Z00052_DATE_FORMAT_MUST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00053_Day() As String
            Get
                Return ResourceManager.GetString("Z00053_Day", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00053_Month() As String
            Get
                Return ResourceManager.GetString("Z00053_Month", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00053_Year() As String
            Get
                Return ResourceManager.GetString("Z00053_Year", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00054_RAG_AUTOMATIC() As String
            Get
                Return ResourceManager.GetString("Z00054_RAG_AUTOMATIC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00054_RAG_CONTROLED() As String
            Get
                Return ResourceManager.GetString("Z00054_RAG_CONTROLED", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
