Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    Partial Friend Class CubePlayerLocalization

        Friend Shared ReadOnly Property Z00136_INSERT_VBLF() As String
            Get
                Return ResourceManager.GetString("Z00136_INSERT_VBLF", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00137_REMOVE_CRLF() As String
            Get
                Return ResourceManager.GetString("Z00137_REMOVE_CRLF", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_DOCUMENTATION_FILE_PATH() As String
            Get
                Return ResourceManager.GetString("Z00138_DOCUMENTATION_FILE_PATH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_1() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_10() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_10", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_11() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_11", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_12() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_12", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_13() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_13", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_14() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_14", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_15() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_15", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_16() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_16", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_17() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_17", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_18() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_18", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_19() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_19", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_2() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_20() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_20", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_3() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_4() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_5() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_5", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_6() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_6", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_7() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_7", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_8() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_8", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00138_FLASH_9() As String
            Get
                Return ResourceManager.GetString("Z00138_FLASH_9", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00139_LOCAL_REPOSITORY() As String
            Get
                Return ResourceManager.GetString("Z00139_LOCAL_REPOSITORY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00139_LOCAL_REPOSITORY_1() As String
            Get
                Return ResourceManager.GetString("Z00139_LOCAL_REPOSITORY_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00139_LOCAL_REPOSITORY_2() As String
            Get
                Return ResourceManager.GetString("Z00139_LOCAL_REPOSITORY_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00139_LOCAL_REPOSITORY_CREATE_ERROR() As String
            Get
                Return ResourceManager.GetString("Z00139_LOCAL_REPOSITORY_CREATE_ERROR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00140_CONTRO_PANEL_DEFAULT() As String
            Get
                Return ResourceManager.GetString("Z00140_CONTRO_PANEL_DEFAULT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00140_CP_CONFIGURATION() As String
            Get
                Return ResourceManager.GetString("Z00140_CP_CONFIGURATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00140_DEFAULT() As String
            Get
                Return ResourceManager.GetString("Z00140_DEFAULT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00140_DESIGNER_CONFIGURATION() As String
            Get
                Return ResourceManager.GetString("Z00140_DESIGNER_CONFIGURATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00140_DOCKING_WINDOWS() As String
            Get
                Return ResourceManager.GetString("Z00140_DOCKING_WINDOWS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00140_DOCUMENTATION_FILE_PATH() As String
            Get
                Return ResourceManager.GetString("Z00140_DOCUMENTATION_FILE_PATH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00140_EXCEL_FILE_PATH() As String
            Get
                Return ResourceManager.GetString("Z00140_EXCEL_FILE_PATH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00140_GRAPH_SCHEMA_DEFAULT() As String
            Get
                Return ResourceManager.GetString("Z00140_GRAPH_SCHEMA_DEFAULT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00140_LOCAL_REPOSITORY_DEFAULT() As String
            Get
                Return ResourceManager.GetString("Z00140_LOCAL_REPOSITORY_DEFAULT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00140_QAT_BELOW_RIBBON() As String
            Get
                Return ResourceManager.GetString("Z00140_QAT_BELOW_RIBBON", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00140_RIBBON_MINIMIZED() As String
            Get
                Return ResourceManager.GetString("Z00140_RIBBON_MINIMIZED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00140_SHOW_TOOLTIPS() As String
            Get
                Return ResourceManager.GetString("Z00140_SHOW_TOOLTIPS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00140_VISUAL_STYLE() As String
            Get
                Return ResourceManager.GetString("Z00140_VISUAL_STYLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00141_CONFIG_ELEMENT() As String
            Get
                Return ResourceManager.GetString("Z00141_CONFIG_ELEMENT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00141_IMPORT_CONGIG() As String
            Get
                Return ResourceManager.GetString("Z00141_IMPORT_CONGIG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00142_HEADER_BACK_COLOR() As String
            Get
                Return ResourceManager.GetString("Z00142_HEADER_BACK_COLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00142_HEADER_FORE_COLOR() As String
            Get
                Return ResourceManager.GetString("Z00142_HEADER_FORE_COLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00143_WINDOWS_1() As String
            Get
                Return ResourceManager.GetString("Z00143_WINDOWS_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00143_WINDOWS_2() As String
            Get
                Return ResourceManager.GetString("Z00143_WINDOWS_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00144_MINGRAPH_ALLWAYS() As String
            Get
                Return ResourceManager.GetString("Z00144_MINGRAPH_ALLWAYS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00144_MINGRAPH_ALLWAYS_OFF() As String
            Get
                Return ResourceManager.GetString("Z00144_MINGRAPH_ALLWAYS_OFF", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00145_EXCEL_1() As String
            Get
                Return ResourceManager.GetString("Z00145_EXCEL_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00145_EXCEL_2() As String
            Get
                Return ResourceManager.GetString("Z00145_EXCEL_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00145_EXCEL_3() As String
            Get
                Return ResourceManager.GetString("Z00145_EXCEL_3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00145_EXCEL_4() As String
            Get
                Return ResourceManager.GetString("Z00145_EXCEL_4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00146_BAR_LINE() As String
            Get
                Return ResourceManager.GetString("Z00146_BAR_LINE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00146_SCATTER() As String
            Get
                Return ResourceManager.GetString("Z00146_SCATTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00147_FROZEN_COLUMNS() As String
            Get
                Return ResourceManager.GetString("Z00147_FROZEN_COLUMNS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00147_FROZEN_COLUMNS_TITLE() As String
            Get
                Return ResourceManager.GetString("Z00147_FROZEN_COLUMNS_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00148_PARETO() As String
            Get
                Return ResourceManager.GetString("Z00148_PARETO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00148_STDEV() As String
            Get
                Return ResourceManager.GetString("Z00148_STDEV", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00149_BECAUSE() As String
            Get
                Return ResourceManager.GetString("Z00149_BECAUSE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00149_CONTINUE() As String
            Get
                Return ResourceManager.GetString("Z00149_CONTINUE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00149_CP_IS_NOT_VALID() As String
            Get
                Return ResourceManager.GetString("Z00149_CP_IS_NOT_VALID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00149_THIS_OPERATION() As String
            Get
                Return ResourceManager.GetString("Z00149_THIS_OPERATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00149_WILL_LOAD() As String
            Get
                Return ResourceManager.GetString("Z00149_WILL_LOAD", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00150_MG_CONF() As String
            Get
                Return ResourceManager.GetString("Z00150_MG_CONF", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00150_MG_CONF_1() As String
            Get
                Return ResourceManager.GetString("Z00150_MG_CONF_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00151_CLEAR_ADD_CONFIG_MG() As String
            Get
                Return ResourceManager.GetString("Z00151_CLEAR_ADD_CONFIG_MG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00151_CLEAR_ADD_CONFIG_MG_1() As String
            Get
                Return ResourceManager.GetString("Z00151_CLEAR_ADD_CONFIG_MG_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00152() As String
            Get
                Return ResourceManager.GetString("Z00152", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00152_MP_SEPARATE_POINTS() As String
            Get
                Return ResourceManager.GetString("Z00152_MP_SEPARATE_POINTS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00153_LIC_MOD() As String
            Get
                Return ResourceManager.GetString("Z00153_LIC_MOD", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00153_LIC_MOD_EE() As String
            Get
                Return ResourceManager.GetString("Z00153_LIC_MOD_EE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00153_LIC_MOD_PE() As String
            Get
                Return ResourceManager.GetString("Z00153_LIC_MOD_PE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00153_LIC_MOD_SE() As String
            Get
                Return ResourceManager.GetString("Z00153_LIC_MOD_SE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00154_IL_0() As String
            Get
                Return ResourceManager.GetString("Z00154_IL_0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00154_IL_1() As String
            Get
                Return ResourceManager.GetString("Z00154_IL_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00154_IL_2() As String
            Get
                Return ResourceManager.GetString("Z00154_IL_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00154_IL_3() As String
            Get
                Return ResourceManager.GetString("Z00154_IL_3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00154_IL4() As String
            Get
                Return ResourceManager.GetString("Z00154_IL4", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00155_LIC_0() As String
            Get
                Return ResourceManager.GetString("Z00155_LIC_0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00155_LIC_1() As String
            Get
                Return ResourceManager.GetString("Z00155_LIC_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00155_LIC_2() As String
            Get
                Return ResourceManager.GetString("Z00155_LIC_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00156_NOTVALID_LIC_0() As String
            Get
                Return ResourceManager.GetString("Z00156_NOTVALID_LIC_0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00156_NOTVALID_LIC_1() As String
            Get
                Return ResourceManager.GetString("Z00156_NOTVALID_LIC_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00157_HELP_PATH() As String
            Get
                Return ResourceManager.GetString("Z00157_HELP_PATH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00158_MDX_COMMAND_0() As String
            Get
                Return ResourceManager.GetString("Z00158_MDX_COMMAND_0", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00158_MDX_COMMAND_1() As String
            Get
                Return ResourceManager.GetString("Z00158_MDX_COMMAND_1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00158_MDX_COMMAND_2() As String
            Get
                Return ResourceManager.GetString("Z00158_MDX_COMMAND_2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00158_MDX_COMMAND_3() As String
            Get
                Return ResourceManager.GetString("Z00158_MDX_COMMAND_3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00159_DATA_BAR() As String
            Get
                Return ResourceManager.GetString("Z00159_DATA_BAR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00159_NUMERIC() As String
            Get
                Return ResourceManager.GetString("Z00159_NUMERIC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00159_NUMERIC_FIRST() As String
            Get
                Return ResourceManager.GetString("Z00159_NUMERIC_FIRST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00159_NUMERIC_LAST() As String
            Get
                Return ResourceManager.GetString("Z00159_NUMERIC_LAST", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00159_NUMERIC_SUM() As String
            Get
                Return ResourceManager.GetString("Z00159_NUMERIC_SUM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Z00159_PIN() As String
            Get
                Return ResourceManager.GetString("Z00159_PIN", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
