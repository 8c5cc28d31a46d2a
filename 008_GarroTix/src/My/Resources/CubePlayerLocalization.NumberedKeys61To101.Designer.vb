Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    Partial Friend Class CubePlayerLocalization

        Friend Shared ReadOnly Property Z00061_SUBTOTALS() As String
            Get
                Return ResourceManager.GetString("Z00061_SUBTOTALS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00062_CAN_NOT() As String
            Get
                Return ResourceManager.GetString("Z00062_CAN_NOT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00062_CAN_NOT_CLOSE_TAB() As String
            Get
                Return ResourceManager.GetString("Z00062_CAN_NOT_CLOSE_TAB", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00063_CAN_NOT_EXCLUDE_DEFAULT() As String
            Get
                Return ResourceManager.GetString("Z00063_CAN_NOT_EXCLUDE_DEFAULT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00063_CONNECTING_TO() As String
            Get
                Return ResourceManager.GetString("Z00063_CONNECTING_TO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00063_EXCEL_BORDERS() As String
            Get
                Return ResourceManager.GetString("Z00063_EXCEL_BORDERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00063_FILE_NOT_FOUND() As String
            Get
                Return ResourceManager.GetString("Z00063_FILE_NOT_FOUND", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00063_INVALID_LOCATION() As String
            Get
                Return ResourceManager.GetString("Z00063_INVALID_LOCATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00063_INVALLID_NAME() As String
            Get
                Return ResourceManager.GetString("Z00063_INVALLID_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00063_INVALLID_NAME_1() As String
            Get
                Return ResourceManager.GetString("Z00063_INVALLID_NAME_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00063_NON_EMPTY_COLUMNS() As String
            Get
                Return ResourceManager.GetString("Z00063_NON_EMPTY_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00063_REGISTRATION_FAILED() As String
            Get
                Return ResourceManager.GetString("Z00063_REGISTRATION_FAILED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00063_SAVE_FAILED() As String
            Get
                Return ResourceManager.GetString("Z00063_SAVE_FAILED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00063_SELECT_CHAR_BRACKET() As String
            Get
                Return ResourceManager.GetString("Z00063_SELECT_CHAR_BRACKET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00063_SELECT_CHAR_FUNCTION() As String
            Get
                Return ResourceManager.GetString("Z00063_SELECT_CHAR_FUNCTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00063_SELECT_LOCATION() As String
            Get
                Return ResourceManager.GetString("Z00063_SELECT_LOCATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00064_MEASURES_IN_COLUMNS() As String
            Get
                Return ResourceManager.GetString("Z00064_MEASURES_IN_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00064_MEASURES_IN_ROWS() As String
            Get
                Return ResourceManager.GetString("Z00064_MEASURES_IN_ROWS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00065_DO_NOT_SPAN_COLUMNS() As String
            Get
                Return ResourceManager.GetString("Z00065_DO_NOT_SPAN_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00065_DO_NOT_SPAN_ROWS() As String
            Get
                Return ResourceManager.GetString("Z00065_DO_NOT_SPAN_ROWS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00066_DISSIPATION() As String
            Get
                Return ResourceManager.GetString("Z00066_DISSIPATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00067_SHORT_NAMES() As String
            Get
                Return ResourceManager.GetString("Z00067_SHORT_NAMES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00067_USE_CELL_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("Z00067_USE_CELL_PROPERTIES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00068_ERRORS() As String
            Get
                Return ResourceManager.GetString("Z00068_ERRORS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00068_ERRORS_NO() As String
            Get
                Return ResourceManager.GetString("Z00068_ERRORS_NO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00068_ERRORS_STOPPED() As String
            Get
                Return ResourceManager.GetString("Z00068_ERRORS_STOPPED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00068_TYPE() As String
            Get
                Return ResourceManager.GetString("Z00068_TYPE", resourceCulture)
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

        Friend Shared ReadOnly Property Z00073_CLICK_TO_CONNECT_0() As String
            Get
                Return ResourceManager.GetString("Z00073_CLICK_TO_CONNECT_0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00073_CLICK_TO_CONNECT_1() As String
            Get
                Return ResourceManager.GetString("Z00073_CLICK_TO_CONNECT_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00073_CLICK_TO_CONNECT_2() As String
            Get
                Return ResourceManager.GetString("Z00073_CLICK_TO_CONNECT_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00073_OBJECT_NOT_Exist_0() As String
            Get
                Return ResourceManager.GetString("Z00073_OBJECT_NOT_Exist_0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00073_OBJECT_NOT_Exist_1() As String
            Get
                Return ResourceManager.GetString("Z00073_OBJECT_NOT_Exist_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00073_OBJECT_NOT_Exist_2() As String
            Get
                Return ResourceManager.GetString("Z00073_OBJECT_NOT_Exist_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00074_CONNECTING_RS() As String
            Get
                Return ResourceManager.GetString("Z00074_CONNECTING_RS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00074_DELETE_QUESTION() As String
            Get
                Return ResourceManager.GetString("Z00074_DELETE_QUESTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00074_DELETE_QUESTION_WORKSPACE() As String
            Get
                Return ResourceManager.GetString("Z00074_DELETE_QUESTION_WORKSPACE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00075_ABC() As String
            Get
                Return ResourceManager.GetString("Z00075_ABC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00075_DBSave() As String
            Get
                Return ResourceManager.GetString("Z00075_DBSave", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00075_HowMany() As String
            Get
                Return ResourceManager.GetString("Z00075_HowMany", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00075_MC() As String
            Get
                Return ResourceManager.GetString("Z00075_MC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00075_NOT_AVAILABLE() As String
            Get
                Return ResourceManager.GetString("Z00075_NOT_AVAILABLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00075_RemoveFilter() As String
            Get
                Return ResourceManager.GetString("Z00075_RemoveFilter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00075_ReplaceFilter() As String
            Get
                Return ResourceManager.GetString("Z00075_ReplaceFilter", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00075_ROCopy() As String
            Get
                Return ResourceManager.GetString("Z00075_ROCopy", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00075_RODelete() As String
            Get
                Return ResourceManager.GetString("Z00075_RODelete", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00075_RONewFolder() As String
            Get
                Return ResourceManager.GetString("Z00075_RONewFolder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00075_ROPaste() As String
            Get
                Return ResourceManager.GetString("Z00075_ROPaste", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00075_ShowMe() As String
            Get
                Return ResourceManager.GetString("Z00075_ShowMe", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00075_WSSave() As String
            Get
                Return ResourceManager.GetString("Z00075_WSSave", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00076_ADD_COLOR() As String
            Get
                Return ResourceManager.GetString("Z00076_ADD_COLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00076_DIALOG_EXTENDED_SETTINGS() As String
            Get
                Return ResourceManager.GetString("Z00076_DIALOG_EXTENDED_SETTINGS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00076_NORMAL_PLUS_SUBTOTAL() As String
            Get
                Return ResourceManager.GetString("Z00076_NORMAL_PLUS_SUBTOTAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00076_OVERRIDE_CP_SETTINGS() As String
            Get
                Return ResourceManager.GetString("Z00076_OVERRIDE_CP_SETTINGS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00076_ROWCOL_SETTINGS() As String
            Get
                Return ResourceManager.GetString("Z00076_ROWCOL_SETTINGS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00076_TABLE_SETTINGS() As String
            Get
                Return ResourceManager.GetString("Z00076_TABLE_SETTINGS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00076_Text_USE() As String
            Get
                Return ResourceManager.GetString("Z00076_Text_USE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00076_Text_USE_NOT() As String
            Get
                Return ResourceManager.GetString("Z00076_Text_USE_NOT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00076_USE_NON_FORMATED() As String
            Get
                Return ResourceManager.GetString("Z00076_USE_NON_FORMATED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00076_USE_SHORT_FORMAT() As String
            Get
                Return ResourceManager.GetString("Z00076_USE_SHORT_FORMAT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00076_USE_SHORT_FORMAT_NON_ZERO() As String
            Get
                Return ResourceManager.GetString("Z00076_USE_SHORT_FORMAT_NON_ZERO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00077_ROW_COLORS() As String
            Get
                Return ResourceManager.GetString("Z00077_ROW_COLORS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00078_NOT_IN_2_0() As String
            Get
                Return ResourceManager.GetString("Z00078_NOT_IN_2_0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00079_CLEAR_RA_DATA() As String
            Get
                Return ResourceManager.GetString("Z00079_CLEAR_RA_DATA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00079_DO_YOU_WANT() As String
            Get
                Return ResourceManager.GetString("Z00079_DO_YOU_WANT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00079_RANGE_DATA_CLEARED() As String
            Get
                Return ResourceManager.GetString("Z00079_RANGE_DATA_CLEARED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00079_TAB_ANALYSIS() As String
            Get
                Return ResourceManager.GetString("Z00079_TAB_ANALYSIS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00079_TAB_PERMISSION() As String
            Get
                Return ResourceManager.GetString("Z00079_TAB_PERMISSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00080_INSERT_MDX() As String
            Get
                Return ResourceManager.GetString("Z00080_INSERT_MDX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00080_INSERT_MDX_1() As String
            Get
                Return ResourceManager.GetString("Z00080_INSERT_MDX_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00081_CAN_NOT_CONTINUE() As String
            Get
                Return ResourceManager.GetString("Z00081_CAN_NOT_CONTINUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00082_MDX_EMPTY() As String
            Get
                Return ResourceManager.GetString("Z00082_MDX_EMPTY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00082_SUPPLAY_PROPER_MDX() As String
            Get
                Return ResourceManager.GetString("Z00082_SUPPLAY_PROPER_MDX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00083_CANCEL_QUERY_QUESTION() As String
            Get
                Return ResourceManager.GetString("Z00083_CANCEL_QUERY_QUESTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00083_CANCEL_QUERY_STATUS() As String
            Get
                Return ResourceManager.GetString("Z00083_CANCEL_QUERY_STATUS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00084_LOCAL_CUBES() As String
            Get
                Return ResourceManager.GetString("Z00084_LOCAL_CUBES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00085_CREATE_ERROR_1() As String
            Get
                Return ResourceManager.GetString("Z00085_CREATE_ERROR_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00085_CREATE_ERROR_2() As String
            Get
                Return ResourceManager.GetString("Z00085_CREATE_ERROR_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00085_CREATE_ERROR_3() As String
            Get
                Return ResourceManager.GetString("Z00085_CREATE_ERROR_3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00085_CREATE_ERROR_4() As String
            Get
                Return ResourceManager.GetString("Z00085_CREATE_ERROR_4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00085_CREATE_ERROR_5() As String
            Get
                Return ResourceManager.GetString("Z00085_CREATE_ERROR_5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00086_LOCAL_CUBE() As String
            Get
                Return ResourceManager.GetString("Z00086_LOCAL_CUBE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00086_LOCAL_CUBE_CREATED() As String
            Get
                Return ResourceManager.GetString("Z00086_LOCAL_CUBE_CREATED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00087_PREVIOUS_1() As String
            Get
                Return ResourceManager.GetString("Z00087_PREVIOUS_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00087_PREVIOUS_2() As String
            Get
                Return ResourceManager.GetString("Z00087_PREVIOUS_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00088_PROTECTION_LONGER_THEN() As String
            Get
                Return ResourceManager.GetString("Z00088_PROTECTION_LONGER_THEN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00088_PROTECTION_NEW_AND_CONFIRM() As String
            Get
                Return ResourceManager.GetString("Z00088_PROTECTION_NEW_AND_CONFIRM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00088_PROTECTION_UNPROTECTED() As String
            Get
                Return ResourceManager.GetString("Z00088_PROTECTION_UNPROTECTED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00088_PROTECTION_WRONG_PASSWD() As String
            Get
                Return ResourceManager.GetString("Z00088_PROTECTION_WRONG_PASSWD", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00089_EMPTY_CELLSET() As String
            Get
                Return ResourceManager.GetString("Z00089_EMPTY_CELLSET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00090_REPORT_PROTECTED() As String
            Get
                Return ResourceManager.GetString("Z00090_REPORT_PROTECTED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00090_REPORT_PROTECTED_1() As String
            Get
                Return ResourceManager.GetString("Z00090_REPORT_PROTECTED_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00091_TAB_COLUMN_COLORS() As String
            Get
                Return ResourceManager.GetString("Z00091_TAB_COLUMN_COLORS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_PROTECT_ALLOWED() As String
            Get
                Return ResourceManager.GetString("Z00092_PROTECT_ALLOWED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_PROTECT_PASSWD() As String
            Get
                Return ResourceManager.GetString("Z00092_PROTECT_PASSWD", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_PROTECT_PASSWD_CONFIRM() As String
            Get
                Return ResourceManager.GetString("Z00092_PROTECT_PASSWD_CONFIRM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_PROTECT_PASSWD_NEW() As String
            Get
                Return ResourceManager.GetString("Z00092_PROTECT_PASSWD_NEW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_PROTECT_PROTECT() As String
            Get
                Return ResourceManager.GetString("Z00092_PROTECT_PROTECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_PROTECT_UNPROTECT() As String
            Get
                Return ResourceManager.GetString("Z00092_PROTECT_UNPROTECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_ADD() As String
            Get
                Return ResourceManager.GetString("Z00092_R_ADD", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_ADD_DIMENSION() As String
            Get
                Return ResourceManager.GetString("Z00092_R_ADD_DIMENSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_CREATE_MEASURE() As String
            Get
                Return ResourceManager.GetString("Z00092_R_CREATE_MEASURE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_DRILL_DOWN() As String
            Get
                Return ResourceManager.GetString("Z00092_R_DRILL_DOWN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_DRILL_DOWN_THROUGH() As String
            Get
                Return ResourceManager.GetString("Z00092_R_DRILL_DOWN_THROUGH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_DRILL_UP() As String
            Get
                Return ResourceManager.GetString("Z00092_R_DRILL_UP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_FILTER_OPERATIONS() As String
            Get
                Return ResourceManager.GetString("Z00092_R_FILTER_OPERATIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_HOW_MANY() As String
            Get
                Return ResourceManager.GetString("Z00092_R_HOW_MANY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_ISOLATE() As String
            Get
                Return ResourceManager.GetString("Z00092_R_ISOLATE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_MDX_FUNCTIONS() As String
            Get
                Return ResourceManager.GetString("Z00092_R_MDX_FUNCTIONS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_MOVE() As String
            Get
                Return ResourceManager.GetString("Z00092_R_MOVE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_ORGANIZE() As String
            Get
                Return ResourceManager.GetString("Z00092_R_ORGANIZE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_PUSH() As String
            Get
                Return ResourceManager.GetString("Z00092_R_PUSH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_PUSH_AND_REPLACE() As String
            Get
                Return ResourceManager.GetString("Z00092_R_PUSH_AND_REPLACE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_REMOVE() As String
            Get
                Return ResourceManager.GetString("Z00092_R_REMOVE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_REMOVE_DIMENSION() As String
            Get
                Return ResourceManager.GetString("Z00092_R_REMOVE_DIMENSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_REPLACE() As String
            Get
                Return ResourceManager.GetString("Z00092_R_REPLACE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00092_R_SHOW_ME() As String
            Get
                Return ResourceManager.GetString("Z00092_R_SHOW_ME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00093_SET_TABLE_BACK_COLOR() As String
            Get
                Return ResourceManager.GetString("Z00093_SET_TABLE_BACK_COLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00093_SET_TABLE_COLUMN_WIDTH() As String
            Get
                Return ResourceManager.GetString("Z00093_SET_TABLE_COLUMN_WIDTH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00093_SET_TABLE_CONDITION() As String
            Get
                Return ResourceManager.GetString("Z00093_SET_TABLE_CONDITION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00093_SET_TABLE_CONDITION_CONTAINS() As String
            Get
                Return ResourceManager.GetString("Z00093_SET_TABLE_CONDITION_CONTAINS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00093_SET_TABLE_CONDITION_ENDS() As String
            Get
                Return ResourceManager.GetString("Z00093_SET_TABLE_CONDITION_ENDS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00093_SET_TABLE_CONDITION_LEVEL() As String
            Get
                Return ResourceManager.GetString("Z00093_SET_TABLE_CONDITION_LEVEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00093_SET_TABLE_CONDITION_NONE() As String
            Get
                Return ResourceManager.GetString("Z00093_SET_TABLE_CONDITION_NONE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00093_SET_TABLE_CONDITION_STARTS() As String
            Get
                Return ResourceManager.GetString("Z00093_SET_TABLE_CONDITION_STARTS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00093_SET_TABLE_CONDITION_STRING() As String
            Get
                Return ResourceManager.GetString("Z00093_SET_TABLE_CONDITION_STRING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00093_SET_TABLE_FORE_COLOR() As String
            Get
                Return ResourceManager.GetString("Z00093_SET_TABLE_FORE_COLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00093_SET_TABLE_HIERARCHY() As String
            Get
                Return ResourceManager.GetString("Z00093_SET_TABLE_HIERARCHY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00093_SET_TABLE_HIERARCHY_UN() As String
            Get
                Return ResourceManager.GetString("Z00093_SET_TABLE_HIERARCHY_UN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00093_SET_TABLE_Member() As String
            Get
                Return ResourceManager.GetString("Z00093_SET_TABLE_Member", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00093_SET_TABLE_ROW_SET() As String
            Get
                Return ResourceManager.GetString("Z00093_SET_TABLE_ROW_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00094_EXCEL_VERSION() As String
            Get
                Return ResourceManager.GetString("Z00094_EXCEL_VERSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00094_HIDE() As String
            Get
                Return ResourceManager.GetString("Z00094_HIDE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00094_SHOW() As String
            Get
                Return ResourceManager.GetString("Z00094_SHOW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00095_CAPTION_HIERARCHY() As String
            Get
                Return ResourceManager.GetString("Z00095_CAPTION_HIERARCHY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00095_DOUBLE_BLANK() As String
            Get
                Return ResourceManager.GetString("Z00095_DOUBLE_BLANK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00095_OVERRIDE_BLANKS() As String
            Get
                Return ResourceManager.GetString("Z00095_OVERRIDE_BLANKS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00095_OVERRIDE_HIERARCHYNAME() As String
            Get
                Return ResourceManager.GetString("Z00095_OVERRIDE_HIERARCHYNAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00095_USE_REPLACE() As String
            Get
                Return ResourceManager.GetString("Z00095_USE_REPLACE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00095_USER_DEFINED_STRING() As String
            Get
                Return ResourceManager.GetString("Z00095_USER_DEFINED_STRING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00096_BLANKS_COLUMNS() As String
            Get
                Return ResourceManager.GetString("Z00096_BLANKS_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00096_BLANKS_ROWS() As String
            Get
                Return ResourceManager.GetString("Z00096_BLANKS_ROWS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00097_Executing_DT() As String
            Get
                Return ResourceManager.GetString("Z00097_Executing_DT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00098_INSERT_NEW() As String
            Get
                Return ResourceManager.GetString("Z00098_INSERT_NEW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00098_INSERT_NEW_LINE() As String
            Get
                Return ResourceManager.GetString("Z00098_INSERT_NEW_LINE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00098_NEW_LINE() As String
            Get
                Return ResourceManager.GetString("Z00098_NEW_LINE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00099_NEWSTRING_TOSPLIT() As String
            Get
                Return ResourceManager.GetString("Z00099_NEWSTRING_TOSPLIT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00100_USE_MP_IN_TOOLTIP() As String
            Get
                Return ResourceManager.GetString("Z00100_USE_MP_IN_TOOLTIP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00101_ERROR_MC_CONNECT() As String
            Get
                Return ResourceManager.GetString("Z00101_ERROR_MC_CONNECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00101_FORECAST_NONE() As String
            Get
                Return ResourceManager.GetString("Z00101_FORECAST_NONE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00101_FORECAST_PERIOD() As String
            Get
                Return ResourceManager.GetString("Z00101_FORECAST_PERIOD", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
