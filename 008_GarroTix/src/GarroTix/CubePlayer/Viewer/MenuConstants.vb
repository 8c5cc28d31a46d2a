' Holds the main menu captions as string constants, each named by a prefix for its menu (TOP,
' FILE, EDIT, TOOLS, WINDOW, HELP) and then the item. An ampersand marks the letter after it as
' the item's keyboard access key in Windows menus and is not shown. A literal ampersand would have
' to be written twice.
Namespace GarroTix.CubePlayer.Viewer
''' <summary>
''' The class is Friend, so its Public members can be reached only from within the same assembly.
''' </summary>
Friend Class MenuConstants
    Public Const MAIN_MENU_TOP_FILE As String = "&File"
    Public Const MAIN_MENU_TOP_EDIT As String = "&Edit"
    Public Const MAIN_MENU_TOP_VIEW As String = "&View"
    Public Const MAIN_MENU_TOP_PROJECT As String = "&Project"
    ''' <summary>
    ''' Ta&amp;ble takes b as its key, leaving T to &amp;Tools; the twelve top-level keys F, E, V,
    ''' P, B, G, D, T, W, H, A and L are all distinct.
    ''' </summary>
    Public Const MAIN_MENU_TOP_TABLE As String = "Ta&ble"
    Public Const MAIN_MENU_TOP_GRAPH As String = "&Graph"
    Public Const MAIN_MENU_TOP_DOCUMENT As String = "&Document"
    Public Const MAIN_MENU_TOP_TOOLS As String = "&Tools"
    Public Const MAIN_MENU_TOP_WINDOWS As String = "&Windows"
    Public Const MAIN_MENU_TOP_HELP As String = "&Help"
    Public Const MAIN_MENU_TOP_ANALYSIS As String = "&Analysis"
    Public Const MAIN_MENU_TOP_LOCALIZATION As String = "&Localization"
    Public Const MAIN_MENU_FILE_NEW As String = "&New..."
    Public Const MAIN_MENU_FILE_OPEN As String = "&Open..."
    Public Const MAIN_MENU_FILE_CLOSE As String = "&Close"
    Public Const MAIN_MENU_FILE_SAVE_QUERY As String = "&Save..."
    Public Const MAIN_MENU_FILE_SAVE_ALL_QUERY As String = "Save &All"
    ''' <summary>
    ''' The name says print set up but the caption reads Print Preview..., and like Properties and
    ''' Run it has no access key.
    ''' </summary>
    Public Const MAIN_MENU_FILE_PRINT_SET_UP As String = "Print Preview..."
    Public Const MAIN_MENU_FILE_PAGE_SET_UP As String = "Page Set&up..."
    Public Const MAIN_MENU_FILE_PRINT As String = "&Print..."
    Public Const MAIN_MENU_FILE_EXPORT As String = "E&xport"
    Public Const MAIN_MENU_FILE_PROPERTIES As String = "Properties..."
    Public Const MAIN_MENU_FILE_RUN As String = "Run..."
    Public Const MAIN_MENU_FILE_EXIT As String = "&Exit..."
    ''' <summary>
    ''' The items for the New submenu carry no access keys, unlike the Open and Export items that
    ''' follow.
    ''' </summary>
    Public Const MAIN_MENU_FILE_NEW_CONNECTION As String = "Connection..."
    Public Const MAIN_MENU_FILE_NEW_DASHBOARD As String = "Dashboard"
    Public Const MAIN_MENU_FILE_NEW_DESIGNER_ITEM As String = "Designer"
    Public Const MAIN_MENU_FILE_NEW_EDITOR_ITEM As String = "Editor Item"
    Public Const MAIN_MENU_FILE_NEW_DOCUMENT_ITEM As String = "Document Item"
    Public Const MAIN_MENU_FILE_NEW_REPORT_GROUP As String = "Report Group"
    Public Const MAIN_MENU_FILE_NEW_ABC_ANALYSIS As String = "ABC+ Analysis"
    ''' <summary>
    ''' OPEN_PROJECT is captioned Existing Workspace..., so project and workspace name the same item
    ''' here.
    ''' </summary>
    Public Const MAIN_MENU_FILE_OPEN_PROJECT As String = "Existing &Workspace..."
    Public Const MAIN_MENU_FILE_OPEN_REPOSITORY As String = "Existing &Repository..."
    Public Const MAIN_MENU_FILE_OPEN_DYNAMIC_DOCUMENT As String = "Existing &Dynamic document..."
    Public Const MAIN_MENU_FILE_OPEN_STATIC_REPORT As String = "Existing &Static report..."
    Public Const MAIN_MENU_FILE_OPEN_DASHBOARD As String = "Existing Dash&board..."
    Public Const MAIN_MENU_FILE_OPEN_ITEM As String = "Existing &Item..."
    Public Const MAIN_MENU_FILE_EXPORT_TO_EXCEL As String = "Export to &Excel..."
    Public Const MAIN_MENU_FILE_EXPORT_TO_ACROBAT As String = "Export to &Acrobat..."
    Public Const MAIN_MENU_FILE_EXPORT_TO_HTML As String = "Export to &Html..."
    ''' <summary>
    ''' Within the edit items each access key differs (U, R, T, C, P, D, A, F, E, N), and Refresh
    ''' has none.
    ''' </summary>
    Public Const MAIN_MENU_EDIT_UNDO As String = "&Undo"
    Public Const MAIN_MENU_EDIT_REDO As String = "&Redo"
    Public Const MAIN_MENU_EDIT_CUT As String = "Cu&t"
    Public Const MAIN_MENU_EDIT_COPY As String = "&Copy"
    Public Const MAIN_MENU_EDIT_PASTE As String = "&Paste"
    Public Const MAIN_MENU_EDIT_DELETE As String = "&Delete"
    Public Const MAIN_MENU_EDIT_SELECT_ALL As String = "Select &all"
    Public Const MAIN_MENU_EDIT_REFRESH As String = "Refresh"
    Public Const MAIN_MENU_EDIT_FIND As String = "&Find"
    Public Const MAIN_MENU_EDIT_REPLACE As String = "R&eplace"
    Public Const MAIN_MENU_EDIT_RENAME As String = "Re&name"
    Public Const MAIN_MENU_TOOLS_CONFIGURATION As String = "Configuration"
    ''' <summary>
    ''' None of the window items have access keys, and WINDOW_NEW_COPY is captioned New Document.
    ''' </summary>
    Public Const MAIN_MENU_WINDOW_NEW_COPY As String = "New Document"
    Public Const MAIN_MENU_WINDOW_SPLIT As String = "Split"
    Public Const MAIN_MENU_WINDOW_SPLIT_HORIZONTALLY As String = "Horizontally"
    Public Const MAIN_MENU_WINDOW_SPLIT_VERTICALLY As String = "Vertically"
    Public Const MAIN_MENU_WINDOW_DOCKABLE As String = "Dockable"
    Public Const MAIN_MENU_WINDOW_HIDE As String = "Hide"
    Public Const MAIN_MENU_WINDOW_FLOATING As String = "Floating"
    Public Const MAIN_MENU_WINDOW_AUTO_HIDE As String = "Auto Hide"
    Public Const MAIN_MENU_WINDOW_AUTO_HIDE_ALL As String = "Auto Hide All"
    Public Const MAIN_MENU_WINDOW_CLOSE_ALL_DOCUMENTS As String = "Close All Documents"
    Public Const MAIN_MENU_WINDOW_WINDOWS As String = "Opened Documents..."
    Public Const MAIN_MENU_HELP_CONTENTS As String = "&Contents..."
    Public Const MAIN_MENU_HELP_INDEX As String = "&Index..."
    Public Const MAIN_MENU_HELP_SEARCH As String = "&Search..."
    ''' <summary>
    ''' The caption spells cubePLAYER, unlike the CubePlayer text of
    ''' ApplicationConstants.APPLICATION_NAME.
    ''' </summary>
    Public Const MAIN_MENU_HELP_ABOUT_US As String = "About cubePLAYER..."
    Public Const MAIN_MENU_HELP_GARROTIX_ON_WEB As String = "GarroTix on the &Web..."
End Class
End Namespace
