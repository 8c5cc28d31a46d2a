Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    Partial Friend Class CubePlayerLocalization
        
        Friend Shared ReadOnly Property MENU_MY_CATALOG_LOCATION() As String
            Get
                Return ResourceManager.GetString("MENU_MY_CATALOG_LOCATION", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_NEW_CONNECTION() As String
            Get
                Return ResourceManager.GetString("MENU_NEW_CONNECTION", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_NEW_DESIGNER_ITEM() As String
            Get
                Return ResourceManager.GetString("MENU_NEW_DESIGNER_ITEM", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_NEW_EDITOR_ITEM() As String
            Get
                Return ResourceManager.GetString("MENU_NEW_EDITOR_ITEM", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_NEW_FOLDER() As String
            Get
                Return ResourceManager.GetString("MENU_NEW_FOLDER", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_NEW_PARAMETER_ITEM() As String
            Get
                Return ResourceManager.GetString("MENU_NEW_PARAMETER_ITEM", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_OBJECT_ABC_ANALYSIS() As String
            Get
                Return ResourceManager.GetString("MENU_OBJECT_ABC_ANALYSIS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_OBJECT_DASHBOARD() As String
            Get
                Return ResourceManager.GetString("MENU_OBJECT_DASHBOARD", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_OBJECT_DESIGNER() As String
            Get
                Return ResourceManager.GetString("MENU_OBJECT_DESIGNER", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_OBJECT_DYNAMIC_DOCUMENT() As String
            Get
                Return ResourceManager.GetString("MENU_OBJECT_DYNAMIC_DOCUMENT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_OBJECT_STATIC_REPORT() As String
            Get
                Return ResourceManager.GetString("MENU_OBJECT_STATIC_REPORT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_OPEN_EXISTING_CONTROL_PANEL() As String
            Get
                Return ResourceManager.GetString("MENU_OPEN_EXISTING_CONTROL_PANEL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_ORGANIZE_MEMBERS() As String
            Get
                Return ResourceManager.GetString("MENU_ORGANIZE_MEMBERS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_REGISTER() As String
            Get
                Return ResourceManager.GetString("MENU_REGISTER", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_REGISTER_NEW_SERVER() As String
            Get
                Return ResourceManager.GetString("MENU_REGISTER_NEW_SERVER", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_REMOVE() As String
            Get
                Return ResourceManager.GetString("MENU_REMOVE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_REPORT_SERVER() As String
            Get
                Return ResourceManager.GetString("MENU_REPORT_SERVER", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_RUN_IN_WORKSPACE() As String
            Get
                Return ResourceManager.GetString("MENU_RUN_IN_WORKSPACE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_RUN_WITH_PARAMETERS() As String
            Get
                Return ResourceManager.GetString("MENU_RUN_WITH_PARAMETERS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_SAVE_AS_STATIC_REPORT() As String
            Get
                Return ResourceManager.GetString("MENU_SAVE_AS_STATIC_REPORT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_SELECTED_MEASURE() As String
            Get
                Return ResourceManager.GetString("MENU_SELECTED_MEASURE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_SEND() As String
            Get
                Return ResourceManager.GetString("MENU_SEND", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_SHOW() As String
            Get
                Return ResourceManager.GetString("MENU_SHOW", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_SHOW_HIDE_TOOLTIPS() As String
            Get
                Return ResourceManager.GetString("MENU_SHOW_HIDE_TOOLTIPS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_STYLES() As String
            Get
                Return ResourceManager.GetString("MENU_STYLES", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_TABLE_ADD_CUBE_DIMENSIONS() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_ADD_CUBE_DIMENSIONS", resourceCulture)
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
        
        Friend Shared ReadOnly Property MENU_TABLE_SUB_TOTALS() As String
            Get
                Return ResourceManager.GetString("MENU_TABLE_SUB_TOTALS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_TGS() As String
            Get
                Return ResourceManager.GetString("MENU_TGS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_TGS_ALLOW_DISTINCT_MEMBERS() As String
            Get
                Return ResourceManager.GetString("MENU_TGS_ALLOW_DISTINCT_MEMBERS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_TGS_AUTO_EXECUTE() As String
            Get
                Return ResourceManager.GetString("MENU_TGS_AUTO_EXECUTE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_TGS_CLEAR() As String
            Get
                Return ResourceManager.GetString("MENU_TGS_CLEAR", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_TGS_CLEAR_ALL() As String
            Get
                Return ResourceManager.GetString("MENU_TGS_CLEAR_ALL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_TGS_CLEAR_COLUMN_DATA() As String
            Get
                Return ResourceManager.GetString("MENU_TGS_CLEAR_COLUMN_DATA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_TGS_CLEAR_FILTER_DATA() As String
            Get
                Return ResourceManager.GetString("MENU_TGS_CLEAR_FILTER_DATA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_TGS_CLEAR_MEASURE_DATA() As String
            Get
                Return ResourceManager.GetString("MENU_TGS_CLEAR_MEASURE_DATA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_TGS_CLEAR_MEMBER_PROPERTY_DATA() As String
            Get
                Return ResourceManager.GetString("MENU_TGS_CLEAR_MEMBER_PROPERTY_DATA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_TGS_CLEAR_ROW_DATA() As String
            Get
                Return ResourceManager.GetString("MENU_TGS_CLEAR_ROW_DATA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_TGS_DISCARD_EMPTY_COLUMNS() As String
            Get
                Return ResourceManager.GetString("MENU_TGS_DISCARD_EMPTY_COLUMNS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_TGS_DISCARD_EMPTY_ROWS() As String
            Get
                Return ResourceManager.GetString("MENU_TGS_DISCARD_EMPTY_ROWS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_TGS_MEASURES_IN_COLUMNS() As String
            Get
                Return ResourceManager.GetString("MENU_TGS_MEASURES_IN_COLUMNS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_TGS_MEASURES_IN_ROWS() As String
            Get
                Return ResourceManager.GetString("MENU_TGS_MEASURES_IN_ROWS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_UNREGISTER_SERVER() As String
            Get
                Return ResourceManager.GetString("MENU_UNREGISTER_SERVER", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_VIEW_DESIGNER() As String
            Get
                Return ResourceManager.GetString("MENU_VIEW_DESIGNER", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_VIEW_EDITOR() As String
            Get
                Return ResourceManager.GetString("MENU_VIEW_EDITOR", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_VIEW_HISTORIES() As String
            Get
                Return ResourceManager.GetString("MENU_VIEW_HISTORIES", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_VIEW_HISTORY() As String
            Get
                Return ResourceManager.GetString("MENU_VIEW_HISTORY", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_VIEW_IN_EDITOR() As String
            Get
                Return ResourceManager.GetString("MENU_VIEW_IN_EDITOR", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MENU_VIEW_REPORT() As String
            Get
                Return ResourceManager.GetString("MENU_VIEW_REPORT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_APPLICATION_CLOSING() As String
            Get
                Return ResourceManager.GetString("MESSAGE_APPLICATION_CLOSING", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_CLEAR_GENERATOR() As String
            Get
                Return ResourceManager.GetString("MESSAGE_CLEAR_GENERATOR", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_CLOSE_ALL_DOCUMENTS() As String
            Get
                Return ResourceManager.GetString("MESSAGE_CLOSE_ALL_DOCUMENTS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_CONTROL_PANEL_CHANGE_SAVE() As String
            Get
                Return ResourceManager.GetString("MESSAGE_CONTROL_PANEL_CHANGE_SAVE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_CUBE_NOT_CONNECTED() As String
            Get
                Return ResourceManager.GetString("MESSAGE_CUBE_NOT_CONNECTED", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_CUBE_PLAYER_STARTS() As String
            Get
                Return ResourceManager.GetString("MESSAGE_CUBE_PLAYER_STARTS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_CURRENT_PANEL_CHANGED() As String
            Get
                Return ResourceManager.GetString("MESSAGE_CURRENT_PANEL_CHANGED", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_DELETE_GROUP() As String
            Get
                Return ResourceManager.GetString("MESSAGE_DELETE_GROUP", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_DELETE_PANEL() As String
            Get
                Return ResourceManager.GetString("MESSAGE_DELETE_PANEL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_DELETE_PERMANENTLY() As String
            Get
                Return ResourceManager.GetString("MESSAGE_DELETE_PERMANENTLY", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_ITEM_ALREADY_EXISTS() As String
            Get
                Return ResourceManager.GetString("MESSAGE_ITEM_ALREADY_EXISTS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_LAYOUT_SAVED() As String
            Get
                Return ResourceManager.GetString("MESSAGE_LAYOUT_SAVED", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_OBJECT_ADDED() As String
            Get
                Return ResourceManager.GetString("MESSAGE_OBJECT_ADDED", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_SAVE_WORKSPACE() As String
            Get
                Return ResourceManager.GetString("MESSAGE_SAVE_WORKSPACE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_SR_CREATED() As String
            Get
                Return ResourceManager.GetString("MESSAGE_SR_CREATED", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_WILL_BE_DELETED() As String
            Get
                Return ResourceManager.GetString("MESSAGE_WILL_BE_DELETED", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_WILL_BE_DELETED_CONTROL_PANEL() As String
            Get
                Return ResourceManager.GetString("MESSAGE_WILL_BE_DELETED_CONTROL_PANEL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property MESSAGE_WILL_BE_REMOVED() As String
            Get
                Return ResourceManager.GetString("MESSAGE_WILL_BE_REMOVED", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_ANALYSING() As String
            Get
                Return ResourceManager.GetString("STATUS_ANALYSING", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_CELLS() As String
            Get
                Return ResourceManager.GetString("STATUS_CELLS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_COLUMNS() As String
            Get
                Return ResourceManager.GetString("STATUS_COLUMNS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_CONNECTION_TO_CUBE() As String
            Get
                Return ResourceManager.GetString("STATUS_CONNECTION_TO_CUBE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_DISPLAYING() As String
            Get
                Return ResourceManager.GetString("STATUS_DISPLAYING", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_DISPLAYING_AVERAGE() As String
            Get
                Return ResourceManager.GetString("STATUS_DISPLAYING_AVERAGE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_DISPLAYING_DIFFERENCE() As String
            Get
                Return ResourceManager.GetString("STATUS_DISPLAYING_DIFFERENCE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_DISPLAYING_MAX_MIN() As String
            Get
                Return ResourceManager.GetString("STATUS_DISPLAYING_MAX_MIN", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_DISPLAYING_NORMAL() As String
            Get
                Return ResourceManager.GetString("STATUS_DISPLAYING_NORMAL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_DISPLAYING_PERCENTINSERIES() As String
            Get
                Return ResourceManager.GetString("STATUS_DISPLAYING_PERCENTINSERIES", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_DISPLAYING_PERCENTSET() As String
            Get
                Return ResourceManager.GetString("STATUS_DISPLAYING_PERCENTSET", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_DISPLAYING_RANK() As String
            Get
                Return ResourceManager.GetString("STATUS_DISPLAYING_RANK", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_DISPLAYING_SUMS() As String
            Get
                Return ResourceManager.GetString("STATUS_DISPLAYING_SUMS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_EXECUTING() As String
            Get
                Return ResourceManager.GetString("STATUS_EXECUTING", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_GENERATING_OBJECT() As String
            Get
                Return ResourceManager.GetString("STATUS_GENERATING_OBJECT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_PREPARING_DATA_ARRAY() As String
            Get
                Return ResourceManager.GetString("STATUS_PREPARING_DATA_ARRAY", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_PREPARING_GRAPH_DATA() As String
            Get
                Return ResourceManager.GetString("STATUS_PREPARING_GRAPH_DATA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_PREPARING_GRID_INFO() As String
            Get
                Return ResourceManager.GetString("STATUS_PREPARING_GRID_INFO", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_ROWS() As String
            Get
                Return ResourceManager.GetString("STATUS_ROWS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property STATUS_SORTING_COLUMN() As String
            Get
                Return ResourceManager.GetString("STATUS_SORTING_COLUMN", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property String1() As String
            Get
                Return ResourceManager.GetString("String1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TAB_PAGE_CONNECTION() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_CONNECTION", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TAB_PAGE_DASH_BAORD_GENERATOR() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_DASH_BAORD_GENERATOR", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TAB_PAGE_DASH_BOARD() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_DASH_BOARD", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TAB_PAGE_DOCUMENT_GENERATOR() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_DOCUMENT_GENERATOR", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TAB_PAGE_DOCUMENTS() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_DOCUMENTS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TAB_PAGE_HISTORY() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_HISTORY", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TAB_PAGE_MEASURE_DIMENSION() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_MEASURE_DIMENSION", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TAB_PAGE_MEMBER_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_MEMBER_PROPERTIES", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TAB_PAGE_NAMED_SET() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_NAMED_SET", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TAB_PAGE_PROJECT() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_PROJECT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TAB_PAGE_REMOTE_FILES() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_REMOTE_FILES", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TAB_PAGE_REPORTS() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_REPORTS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TAB_PAGE_STANDARD_DIMENSION() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_STANDARD_DIMENSION", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TAB_PAGE_STATIC_REPORT_GENERATOR() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_STATIC_REPORT_GENERATOR", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TAB_PAGE_TIME_DIMENSION() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_TIME_DIMENSION", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TAB_PAGE_WORKSPACE() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_WORKSPACE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TITLE_COLUMN_DATA() As String
            Get
                Return ResourceManager.GetString("TITLE_COLUMN_DATA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TITLE_COLUMN_SET_FUNCTIONS() As String
            Get
                Return ResourceManager.GetString("TITLE_COLUMN_SET_FUNCTIONS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TITLE_FILTER_DATA() As String
            Get
                Return ResourceManager.GetString("TITLE_FILTER_DATA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TITLE_MEASURE_DATA() As String
            Get
                Return ResourceManager.GetString("TITLE_MEASURE_DATA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TITLE_ROW_DATA() As String
            Get
                Return ResourceManager.GetString("TITLE_ROW_DATA", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TITLE_ROW_SET_FUNCTIONS() As String
            Get
                Return ResourceManager.GetString("TITLE_ROW_SET_FUNCTIONS", resourceCulture)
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
        
        Friend Shared ReadOnly Property Z000019_DIALOG_ABOUT_CUBE_PLAYER_COURTESY() As String
            Get
                Return ResourceManager.GetString("Z000019_DIALOG_ABOUT_CUBE_PLAYER_COURTESY", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00002_DIALOG_EXTERNAL_HELP() As String
            Get
                Return ResourceManager.GetString("Z00002_DIALOG_EXTERNAL_HELP", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00002_MAIN_MENU_HELP_ONLINE_LOCATION() As String
            Get
                Return ResourceManager.GetString("Z00002_MAIN_MENU_HELP_ONLINE_LOCATION", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00002_MAIN_MENU_HELP_PROJECT() As String
            Get
                Return ResourceManager.GetString("Z00002_MAIN_MENU_HELP_PROJECT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z000020_DIALOG_ABOUT_CUBE_PLAYER_CHANGE_LIC() As String
            Get
                Return ResourceManager.GetString("Z000020_DIALOG_ABOUT_CUBE_PLAYER_CHANGE_LIC", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z000021_DIALOG_ABOUT_CUBE_PLAYER_LIC_INFO() As String
            Get
                Return ResourceManager.GetString("Z000021_DIALOG_ABOUT_CUBE_PLAYER_LIC_INFO", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z000022_DIALOG_ABOUT_CUBE_PLAYER_QUESTION() As String
            Get
                Return ResourceManager.GetString("Z000022_DIALOG_ABOUT_CUBE_PLAYER_QUESTION", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z000023_DIALOG_ABOUT_CUBE_PLAYER_SHUT1() As String
            Get
                Return ResourceManager.GetString("Z000023_DIALOG_ABOUT_CUBE_PLAYER_SHUT1", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z000024_DIALOG_ABOUT_CUBE_PLAYER_SHUT2() As String
            Get
                Return ResourceManager.GetString("Z000024_DIALOG_ABOUT_CUBE_PLAYER_SHUT2", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z000025_DIALOG_ABOUT_CUBE_PLAYER_SHUT3() As String
            Get
                Return ResourceManager.GetString("Z000025_DIALOG_ABOUT_CUBE_PLAYER_SHUT3", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z000027_START_CONNECTIONS() As String
            Get
                Return ResourceManager.GetString("Z000027_START_CONNECTIONS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z000027_START_REPORTS() As String
            Get
                Return ResourceManager.GetString("Z000027_START_REPORTS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z000027_START_WS() As String
            Get
                Return ResourceManager.GetString("Z000027_START_WS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00003_MENU_NEW_DESIGNER() As String
            Get
                Return ResourceManager.GetString("Z00003_MENU_NEW_DESIGNER", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00003_MENU_NEW_EDITOR() As String
            Get
                Return ResourceManager.GetString("Z00003_MENU_NEW_EDITOR", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00004_TREE_VIEW_DESIGNER_NODE() As String
            Get
                Return ResourceManager.GetString("Z00004_TREE_VIEW_DESIGNER_NODE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00005_TREE_VIEW_QUERY_NODE() As String
            Get
                Return ResourceManager.GetString("Z00005_TREE_VIEW_QUERY_NODE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00006_TREE_VIEW_DASHBOARD_NODE() As String
            Get
                Return ResourceManager.GetString("Z00006_TREE_VIEW_DASHBOARD_NODE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00007_TREE_VIEW_H_NODE() As String
            Get
                Return ResourceManager.GetString("Z00007_TREE_VIEW_H_NODE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00008_TREE_VIEW_P_NODE() As String
            Get
                Return ResourceManager.GetString("Z00008_TREE_VIEW_P_NODE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00009_TREE_VIEW_ABC() As String
            Get
                Return ResourceManager.GetString("Z00009_TREE_VIEW_ABC", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00010_TREE_VIEW_CONTROL_PANEL_NODE() As String
            Get
                Return ResourceManager.GetString("Z00010_TREE_VIEW_CONTROL_PANEL_NODE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00011_TREE_VIEW_STATIC_REPORT_NODE() As String
            Get
                Return ResourceManager.GetString("Z00011_TREE_VIEW_STATIC_REPORT_NODE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00012_TREE_VIEW_LOCAL_SETS_NODE() As String
            Get
                Return ResourceManager.GetString("Z00012_TREE_VIEW_LOCAL_SETS_NODE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00013_TREE_VIEW_NAMED_SETS_NODE() As String
            Get
                Return ResourceManager.GetString("Z00013_TREE_VIEW_NAMED_SETS_NODE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00014_TREE_VIEW_MEASURES_NODE() As String
            Get
                Return ResourceManager.GetString("Z00014_TREE_VIEW_MEASURES_NODE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00015_TREE_VIEW_MEMBERS_NODE() As String
            Get
                Return ResourceManager.GetString("Z00015_TREE_VIEW_MEMBERS_NODE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00016_TREE_VIEW_GRAPH_SETTINGS_NODE() As String
            Get
                Return ResourceManager.GetString("Z00016_TREE_VIEW_GRAPH_SETTINGS_NODE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00017_TREE_VIEW_GRAPH_STYLES_NODE() As String
            Get
                Return ResourceManager.GetString("Z00017_TREE_VIEW_GRAPH_STYLES_NODE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00018_TREE_VIEW_TABLE_STYLES_NODE() As String
            Get
                Return ResourceManager.GetString("Z00018_TREE_VIEW_TABLE_STYLES_NODE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00030_TREE_VIEW_MASTER_CATALOG_CALCULATED_OBJECTS() As String
            Get
                Return ResourceManager.GetString("Z00030_TREE_VIEW_MASTER_CATALOG_CALCULATED_OBJECTS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00030_TREE_VIEW_MASTER_CATALOG_CP_OBJECTS() As String
            Get
                Return ResourceManager.GetString("Z00030_TREE_VIEW_MASTER_CATALOG_CP_OBJECTS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00030_TREE_VIEW_MASTER_CATALOG_CP_STYLES() As String
            Get
                Return ResourceManager.GetString("Z00030_TREE_VIEW_MASTER_CATALOG_CP_STYLES", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00031_CLEAR_GENERATOR_DASHBOARD() As String
            Get
                Return ResourceManager.GetString("Z00031_CLEAR_GENERATOR_DASHBOARD", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00031_CLEAR_GENERATOR_DYNAMIC() As String
            Get
                Return ResourceManager.GetString("Z00031_CLEAR_GENERATOR_DYNAMIC", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00031_CLEAR_GENERATOR_HISTORY() As String
            Get
                Return ResourceManager.GetString("Z00031_CLEAR_GENERATOR_HISTORY", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z00031_CLEAR_GENERATOR_STATIC() As String
            Get
                Return ResourceManager.GetString("Z00031_CLEAR_GENERATOR_STATIC", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
