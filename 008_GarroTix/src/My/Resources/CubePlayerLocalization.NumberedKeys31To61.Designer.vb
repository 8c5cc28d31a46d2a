Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    Partial Friend Class CubePlayerLocalization

        Friend Shared ReadOnly Property Z00031_CONNECTION_EXPLORER_DISCONNECT() As String
            Get
                Return ResourceManager.GetString("Z00031_CONNECTION_EXPLORER_DISCONNECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_BRACKET_TEST() As String
            Get
                Return ResourceManager.GetString("Z00032_BRACKET_TEST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_CHANGE_NAME_OR_LOCATION() As String
            Get
                Return ResourceManager.GetString("Z00032_CHANGE_NAME_OR_LOCATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_CHECK_SYNTAX() As String
            Get
                Return ResourceManager.GetString("Z00032_CHECK_SYNTAX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_CONTINUE() As String
            Get
                Return ResourceManager.GetString("Z00032_CONTINUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_FOLDING() As String
            Get
                Return ResourceManager.GetString("Z00032_FOLDING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_FORMAT() As String
            Get
                Return ResourceManager.GetString("Z00032_FORMAT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_INNER_QUERY() As String
            Get
                Return ResourceManager.GetString("Z00032_INNER_QUERY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_ITEM_ALREADY_EXISTS() As String
            Get
                Return ResourceManager.GetString("Z00032_ITEM_ALREADY_EXISTS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_ITEM_ALREADY_EXISTS1() As String
            Get
                Return ResourceManager.GetString("Z00032_ITEM_ALREADY_EXISTS1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z00032_MEMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_NAMED_SET() As String
            Get
                Return ResourceManager.GetString("Z00032_NAMED_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_NOT_OK() As String
            Get
                Return ResourceManager.GetString("Z00032_NOT_OK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_OK() As String
            Get
                Return ResourceManager.GetString("Z00032_OK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_POSSIBLE_PROBLEM() As String
            Get
                Return ResourceManager.GetString("Z00032_POSSIBLE_PROBLEM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_SET() As String
            Get
                Return ResourceManager.GetString("Z00032_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_WANT_TO_REPLACE_OBJECT() As String
            Get
                Return ResourceManager.GetString("Z00032_WANT_TO_REPLACE_OBJECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_WITH_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z00032_WITH_MEMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00032_WITH_SET() As String
            Get
                Return ResourceManager.GetString("Z00032_WITH_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00033_SELECTED_MDX_EMPTY() As String
            Get
                Return ResourceManager.GetString("Z00033_SELECTED_MDX_EMPTY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00033_SELECTED_MDX_EMPTY1() As String
            Get
                Return ResourceManager.GetString("Z00033_SELECTED_MDX_EMPTY1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00033_SERVER_DB_C_DOES_NOT_MATCH() As String
            Get
                Return ResourceManager.GetString("Z00033_SERVER_DB_C_DOES_NOT_MATCH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00033_SERVER_DB_C_DOES_NOT_MATCH_2() As String
            Get
                Return ResourceManager.GetString("Z00033_SERVER_DB_C_DOES_NOT_MATCH_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00033_SERVER_DB_C_DOES_NOT_MATCH_21() As String
            Get
                Return ResourceManager.GetString("Z00033_SERVER_DB_C_DOES_NOT_MATCH_21", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00033_SERVER_DB_C_DOES_NOT_MATCH1() As String
            Get
                Return ResourceManager.GetString("Z00033_SERVER_DB_C_DOES_NOT_MATCH1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00034_ANOTHER_INSTANCE_RUNNING() As String
            Get
                Return ResourceManager.GetString("Z00034_ANOTHER_INSTANCE_RUNNING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00035_CANCEL() As String
            Get
                Return ResourceManager.GetString("Z00035_CANCEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00035_CATALOG_CONFIG() As String
            Get
                Return ResourceManager.GetString("Z00035_CATALOG_CONFIG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00035_CELLSET_MORE_AXIS() As String
            Get
                Return ResourceManager.GetString("Z00035_CELLSET_MORE_AXIS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00035_ERROR_DESIGNER_OBJECT() As String
            Get
                Return ResourceManager.GetString("Z00035_ERROR_DESIGNER_OBJECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00035_MASTER_CATALOG_CONFIG() As String
            Get
                Return ResourceManager.GetString("Z00035_MASTER_CATALOG_CONFIG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00035_NOT_VALID() As String
            Get
                Return ResourceManager.GetString("Z00035_NOT_VALID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00035_STATIC_CAN_NOT() As String
            Get
                Return ResourceManager.GetString("Z00035_STATIC_CAN_NOT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00035_STATIC_CAN_NOT1() As String
            Get
                Return ResourceManager.GetString("Z00035_STATIC_CAN_NOT1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00035_TABLE() As String
            Get
                Return ResourceManager.GetString("Z00035_TABLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00036_ABC_ANALYSIS() As String
            Get
                Return ResourceManager.GetString("Z00036_ABC_ANALYSIS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00036_AUTO_CHECK_SYNTAX() As String
            Get
                Return ResourceManager.GetString("Z00036_AUTO_CHECK_SYNTAX", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00036_DISTRIBUTION_ANALYSIS() As String
            Get
                Return ResourceManager.GetString("Z00036_DISTRIBUTION_ANALYSIS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00036_ENABLE_FOLDING() As String
            Get
                Return ResourceManager.GetString("Z00036_ENABLE_FOLDING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00036_ENABLE_INTELLISENSE() As String
            Get
                Return ResourceManager.GetString("Z00036_ENABLE_INTELLISENSE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00036_RANGE_ANALYSIS() As String
            Get
                Return ResourceManager.GetString("Z00036_RANGE_ANALYSIS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00036_SHOW_DATA_VALUES() As String
            Get
                Return ResourceManager.GetString("Z00036_SHOW_DATA_VALUES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00037_BACKCOLOR() As String
            Get
                Return ResourceManager.GetString("Z00037_BACKCOLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00037_BORDERCOLOR() As String
            Get
                Return ResourceManager.GetString("Z00037_BORDERCOLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00037_BORDERSTYLE() As String
            Get
                Return ResourceManager.GetString("Z00037_BORDERSTYLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00037_BORDERWIDTH() As String
            Get
                Return ResourceManager.GetString("Z00037_BORDERWIDTH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00037_CHART() As String
            Get
                Return ResourceManager.GetString("Z00037_CHART", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00037_CHART_AREA() As String
            Get
                Return ResourceManager.GetString("Z00037_CHART_AREA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00037_DATA_LABELS() As String
            Get
                Return ResourceManager.GetString("Z00037_DATA_LABELS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00037_FONT() As String
            Get
                Return ResourceManager.GetString("Z00037_FONT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00037_FOOTER() As String
            Get
                Return ResourceManager.GetString("Z00037_FOOTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00037_FORECOLOR() As String
            Get
                Return ResourceManager.GetString("Z00037_FORECOLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00037_HEADER() As String
            Get
                Return ResourceManager.GetString("Z00037_HEADER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00037_LEGEND() As String
            Get
                Return ResourceManager.GetString("Z00037_LEGEND", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00037_PLOT_AREA() As String
            Get
                Return ResourceManager.GetString("Z00037_PLOT_AREA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00037_VISUAL_EFFECTS() As String
            Get
                Return ResourceManager.GetString("Z00037_VISUAL_EFFECTS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00037_WIDTH() As String
            Get
                Return ResourceManager.GetString("Z00037_WIDTH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_ACTIVE() As String
            Get
                Return ResourceManager.GetString("Z00038_ACTIVE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_APPLY() As String
            Get
                Return ResourceManager.GetString("Z00038_APPLY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_AREA() As String
            Get
                Return ResourceManager.GetString("Z00038_AREA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_AUTO() As String
            Get
                Return ResourceManager.GetString("Z00038_AUTO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_CALCULATION() As String
            Get
                Return ResourceManager.GetString("Z00038_CALCULATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_END_COLOR() As String
            Get
                Return ResourceManager.GetString("Z00038_END_COLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_FROM() As String
            Get
                Return ResourceManager.GetString("Z00038_FROM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_GRAPH() As String
            Get
                Return ResourceManager.GetString("Z00038_GRAPH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_GRAPH_3D() As String
            Get
                Return ResourceManager.GetString("Z00038_GRAPH_3D", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_HIGH_AREA() As String
            Get
                Return ResourceManager.GetString("Z00038_HIGH_AREA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_LOW_AREA() As String
            Get
                Return ResourceManager.GetString("Z00038_LOW_AREA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_PARAMETER() As String
            Get
                Return ResourceManager.GetString("Z00038_PARAMETER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_PLOT_LINE() As String
            Get
                Return ResourceManager.GetString("Z00038_PLOT_LINE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_RANGE() As String
            Get
                Return ResourceManager.GetString("Z00038_RANGE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_RANGE_DATA() As String
            Get
                Return ResourceManager.GetString("Z00038_RANGE_DATA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_RANGE_GRAPH() As String
            Get
                Return ResourceManager.GetString("Z00038_RANGE_GRAPH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_REFERENCE_POINT() As String
            Get
                Return ResourceManager.GetString("Z00038_REFERENCE_POINT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_SELECTED_RANGE_DATA() As String
            Get
                Return ResourceManager.GetString("Z00038_SELECTED_RANGE_DATA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_SELECTED_RANGE_GRAPH() As String
            Get
                Return ResourceManager.GetString("Z00038_SELECTED_RANGE_GRAPH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_TO() As String
            Get
                Return ResourceManager.GetString("Z00038_TO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00038_UNCHECK_ALL() As String
            Get
                Return ResourceManager.GetString("Z00038_UNCHECK_ALL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00039_ABC_EXPECTED() As String
            Get
                Return ResourceManager.GetString("Z00039_ABC_EXPECTED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00039_ABC_FOUND() As String
            Get
                Return ResourceManager.GetString("Z00039_ABC_FOUND", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00039_ANALYSIS_TYPE() As String
            Get
                Return ResourceManager.GetString("Z00039_ANALYSIS_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00039_CONTRIBUTION() As String
            Get
                Return ResourceManager.GetString("Z00039_CONTRIBUTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00039_SEGMENT_DATA() As String
            Get
                Return ResourceManager.GetString("Z00039_SEGMENT_DATA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00039_SEGMENT_GRAPH() As String
            Get
                Return ResourceManager.GetString("Z00039_SEGMENT_GRAPH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00039_SEGMENT_STYLES() As String
            Get
                Return ResourceManager.GetString("Z00039_SEGMENT_STYLES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00039_SIMULATION_INFO() As String
            Get
                Return ResourceManager.GetString("Z00039_SIMULATION_INFO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00039_SIMULATION_TYPE() As String
            Get
                Return ResourceManager.GetString("Z00039_SIMULATION_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00039_TOTAL() As String
            Get
                Return ResourceManager.GetString("Z00039_TOTAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00040_CODEPROJECT() As String
            Get
                Return ResourceManager.GetString("Z00040_CODEPROJECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00040_COLLEGUES() As String
            Get
                Return ResourceManager.GetString("Z00040_COLLEGUES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00040_CUSTOMERS() As String
            Get
                Return ResourceManager.GetString("Z00040_CUSTOMERS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00040_DESIGNEDBY() As String
            Get
                Return ResourceManager.GetString("Z00040_DESIGNEDBY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00040_LICENCSE_MODE() As String
            Get
                Return ResourceManager.GetString("Z00040_LICENCSE_MODE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00040_LICENSED_TO() As String
            Get
                Return ResourceManager.GetString("Z00040_LICENSED_TO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00040_NAME() As String
            Get
                Return ResourceManager.GetString("Z00040_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00040_SERIAL_NUMBER() As String
            Get
                Return ResourceManager.GetString("Z00040_SERIAL_NUMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00040_THANKYOU() As String
            Get
                Return ResourceManager.GetString("Z00040_THANKYOU", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00040_VERSION() As String
            Get
                Return ResourceManager.GetString("Z00040_VERSION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00040_WARNING() As String
            Get
                Return ResourceManager.GetString("Z00040_WARNING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00040_WARNING_1() As String
            Get
                Return ResourceManager.GetString("Z00040_WARNING_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00040_WE_WOULD_LIKE() As String
            Get
                Return ResourceManager.GetString("Z00040_WE_WOULD_LIKE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00040_WEI() As String
            Get
                Return ResourceManager.GetString("Z00040_WEI", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00041_CREATE() As String
            Get
                Return ResourceManager.GetString("Z00041_CREATE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00043_LOCATION() As String
            Get
                Return ResourceManager.GetString("Z00043_LOCATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00043_MASTER_CATALOG() As String
            Get
                Return ResourceManager.GetString("Z00043_MASTER_CATALOG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00043_MC_CREATED() As String
            Get
                Return ResourceManager.GetString("Z00043_MC_CREATED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00043_MC_ERROR() As String
            Get
                Return ResourceManager.GetString("Z00043_MC_ERROR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00043_MC_ERROR_LOCATION() As String
            Get
                Return ResourceManager.GetString("Z00043_MC_ERROR_LOCATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00043_MC_OK() As String
            Get
                Return ResourceManager.GetString("Z00043_MC_OK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00043_MC_UPDATED() As String
            Get
                Return ResourceManager.GetString("Z00043_MC_UPDATED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00044_ERROR_SCHEMA() As String
            Get
                Return ResourceManager.GetString("Z00044_ERROR_SCHEMA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00044_ERROR_SCHEMA_NAME() As String
            Get
                Return ResourceManager.GetString("Z00044_ERROR_SCHEMA_NAME", resourceCulture)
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

        Friend Shared ReadOnly Property Z00046_CONTROL_PANEL_READ_ONLY() As String
            Get
                Return ResourceManager.GetString("Z00046_CONTROL_PANEL_READ_ONLY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00046_CONTROL_PANEL_READ_ONLY1() As String
            Get
                Return ResourceManager.GetString("Z00046_CONTROL_PANEL_READ_ONLY1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_CP_RO_RO() As String
            Get
                Return ResourceManager.GetString("Z00047_CP_RO_RO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_CP_RO_RO1() As String
            Get
                Return ResourceManager.GetString("Z00047_CP_RO_RO1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_CP_RO_RO2() As String
            Get
                Return ResourceManager.GetString("Z00047_CP_RO_RO2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_CP_RO1() As String
            Get
                Return ResourceManager.GetString("Z00047_CP_RO1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_CP_RO2() As String
            Get
                Return ResourceManager.GetString("Z00047_CP_RO2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_CP_RO3() As String
            Get
                Return ResourceManager.GetString("Z00047_CP_RO3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_CP_RO4() As String
            Get
                Return ResourceManager.GetString("Z00047_CP_RO4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_CP_RO5() As String
            Get
                Return ResourceManager.GetString("Z00047_CP_RO5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00047_CP_RO6() As String
            Get
                Return ResourceManager.GetString("Z00047_CP_RO6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00048_CONTROL_PANEL_CAN_NOT_SAVE() As String
            Get
                Return ResourceManager.GetString("Z00048_CONTROL_PANEL_CAN_NOT_SAVE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00048_CONTROL_PANEL_CLEAR() As String
            Get
                Return ResourceManager.GetString("Z00048_CONTROL_PANEL_CLEAR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00048_CONTROL_PANEL_OBJECT_NOT_VALID() As String
            Get
                Return ResourceManager.GetString("Z00048_CONTROL_PANEL_OBJECT_NOT_VALID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00048_CP_RO_EVEN() As String
            Get
                Return ResourceManager.GetString("Z00048_CP_RO_EVEN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00048_CP_RO_EVEN1() As String
            Get
                Return ResourceManager.GetString("Z00048_CP_RO_EVEN1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00049_CURRENCY() As String
            Get
                Return ResourceManager.GetString("Z00049_CURRENCY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00049_PERCENT() As String
            Get
                Return ResourceManager.GetString("Z00049_PERCENT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00049_SHORT_DATE() As String
            Get
                Return ResourceManager.GetString("Z00049_SHORT_DATE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00049_SHORT_TIME() As String
            Get
                Return ResourceManager.GetString("Z00049_SHORT_TIME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00049_STANDARD() As String
            Get
                Return ResourceManager.GetString("Z00049_STANDARD", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00050_CHECK_CONTROL_PANEL() As String
            Get
                Return ResourceManager.GetString("Z00050_CHECK_CONTROL_PANEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00050_CONNECTION_CHANGED() As String
            Get
                Return ResourceManager.GetString("Z00050_CONNECTION_CHANGED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00050_CONTINUE_YES_NO() As String
            Get
                Return ResourceManager.GetString("Z00050_CONTINUE_YES_NO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00050_IN_REPOSITORIES() As String
            Get
                Return ResourceManager.GetString("Z00050_IN_REPOSITORIES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_CHANGE_WILL_AFFECT_NEW_OBJECT_1() As String
            Get
                Return ResourceManager.GetString("Z00051_CHANGE_WILL_AFFECT_NEW_OBJECT_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_CHANGE_WILL_AFFECT_NEW_OBJECT_2() As String
            Get
                Return ResourceManager.GetString("Z00051_CHANGE_WILL_AFFECT_NEW_OBJECT_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_DESIGNER_CONFIG_BOTH() As String
            Get
                Return ResourceManager.GetString("Z00051_DESIGNER_CONFIG_BOTH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_DESIGNER_CONFIG_BOTTOM() As String
            Get
                Return ResourceManager.GetString("Z00051_DESIGNER_CONFIG_BOTTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_DESIGNER_CONFIG_RIGHT() As String
            Get
                Return ResourceManager.GetString("Z00051_DESIGNER_CONFIG_RIGHT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_ON_SHUT_DOWN_CANCEL_QUERY_1() As String
            Get
                Return ResourceManager.GetString("Z00051_ON_SHUT_DOWN_CANCEL_QUERY_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_ON_SHUT_DOWN_CANCEL_QUERY_2() As String
            Get
                Return ResourceManager.GetString("Z00051_ON_SHUT_DOWN_CANCEL_QUERY_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_TOOLTIPS_1() As String
            Get
                Return ResourceManager.GetString("Z00051_TOOLTIPS_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_TOOLTIPS_2() As String
            Get
                Return ResourceManager.GetString("Z00051_TOOLTIPS_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00051_TOOLTIPS_3() As String
            Get
                Return ResourceManager.GetString("Z00051_TOOLTIPS_3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00052_LOOK_IN() As String
            Get
                Return ResourceManager.GetString("Z00052_LOOK_IN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00052_NOT_VALID_NAME() As String
            Get
                Return ResourceManager.GetString("Z00052_NOT_VALID_NAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00052_RESTART_APPLICATION() As String
            Get
                Return ResourceManager.GetString("Z00052_RESTART_APPLICATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00053_ELEMENT_EXISTS() As String
            Get
                Return ResourceManager.GetString("Z00053_ELEMENT_EXISTS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00054_EXPORT_ERROR() As String
            Get
                Return ResourceManager.GetString("Z00054_EXPORT_ERROR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00054_EXPORTED_AS() As String
            Get
                Return ResourceManager.GetString("Z00054_EXPORTED_AS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00054_NO_SOURCE_OBJECT() As String
            Get
                Return ResourceManager.GetString("Z00054_NO_SOURCE_OBJECT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00054_OBJECTS_EXPORTED() As String
            Get
                Return ResourceManager.GetString("Z00054_OBJECTS_EXPORTED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00054_SUBFOLDER() As String
            Get
                Return ResourceManager.GetString("Z00054_SUBFOLDER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00055_ACTIVE_PANEL() As String
            Get
                Return ResourceManager.GetString("Z00055_ACTIVE_PANEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00055_EXPIRED() As String
            Get
                Return ResourceManager.GetString("Z00055_EXPIRED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00055_EXPIRED_1() As String
            Get
                Return ResourceManager.GetString("Z00055_EXPIRED_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00055_EXPIRED_2() As String
            Get
                Return ResourceManager.GetString("Z00055_EXPIRED_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00055_LIC_TRIAL() As String
            Get
                Return ResourceManager.GetString("Z00055_LIC_TRIAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00055_LIC_UNREG() As String
            Get
                Return ResourceManager.GetString("Z00055_LIC_UNREG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00055_LICENSE() As String
            Get
                Return ResourceManager.GetString("Z00055_LICENSE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00055_LICENSE_INVALID_1() As String
            Get
                Return ResourceManager.GetString("Z00055_LICENSE_INVALID_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00055_LICENSE_INVALID_2() As String
            Get
                Return ResourceManager.GetString("Z00055_LICENSE_INVALID_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00055_LICENSE_SEARCH() As String
            Get
                Return ResourceManager.GetString("Z00055_LICENSE_SEARCH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00055_NOT_VALID_1() As String
            Get
                Return ResourceManager.GetString("Z00055_NOT_VALID_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00055_NOT_VALID_2() As String
            Get
                Return ResourceManager.GetString("Z00055_NOT_VALID_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00056_EX_HIGH() As String
            Get
                Return ResourceManager.GetString("Z00056_EX_HIGH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00056_EX_LOW() As String
            Get
                Return ResourceManager.GetString("Z00056_EX_LOW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00056_EX_MIDDLE() As String
            Get
                Return ResourceManager.GetString("Z00056_EX_MIDDLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00057_SELECT_AT_LEAST_ONE_MC() As String
            Get
                Return ResourceManager.GetString("Z00057_SELECT_AT_LEAST_ONE_MC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00058_EDITION() As String
            Get
                Return ResourceManager.GetString("Z00058_EDITION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00059_DEFAULT_STYLE_SET() As String
            Get
                Return ResourceManager.GetString("Z00059_DEFAULT_STYLE_SET", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00059_GRAPH_STYLE_SAVED_1() As String
            Get
                Return ResourceManager.GetString("Z00059_GRAPH_STYLE_SAVED_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00059_GRAPH_STYLE_SAVED_2() As String
            Get
                Return ResourceManager.GetString("Z00059_GRAPH_STYLE_SAVED_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00059_PLEASE_RESTART() As String
            Get
                Return ResourceManager.GetString("Z00059_PLEASE_RESTART", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00060_LICENCE_RESTRICTION() As String
            Get
                Return ResourceManager.GetString("Z00060_LICENCE_RESTRICTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00060_LICENCE_RESTRICTION_ABC() As String
            Get
                Return ResourceManager.GetString("Z00060_LICENCE_RESTRICTION_ABC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00060_LICENCE_RESTRICTION_DESIGNER() As String
            Get
                Return ResourceManager.GetString("Z00060_LICENCE_RESTRICTION_DESIGNER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00060_LICENCE_RESTRICTION_EDITOR() As String
            Get
                Return ResourceManager.GetString("Z00060_LICENCE_RESTRICTION_EDITOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00061_IS_NOT_VALID() As String
            Get
                Return ResourceManager.GetString("Z00061_IS_NOT_VALID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00061_MC_NOT_CONFIGURED() As String
            Get
                Return ResourceManager.GetString("Z00061_MC_NOT_CONFIGURED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00061_MY_NOT_CONFIGURED() As String
            Get
                Return ResourceManager.GetString("Z00061_MY_NOT_CONFIGURED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00061_OBJECT_EXISTS() As String
            Get
                Return ResourceManager.GetString("Z00061_OBJECT_EXISTS", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
