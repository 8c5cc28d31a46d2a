Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    Partial Friend Class CubePlayerLocalization
        
        '''<summary>
        '''  Looks up a localized string similar to Skins.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_SKINS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SKINS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Split/Unsplit.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_SPLIT_UNSPLIT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SPLIT_UNSPLIT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Static.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_STATIC() As String
            Get
                Return ResourceManager.GetString("ELEMENT_STATIC", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to User.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_USER() As String
            Get
                Return ResourceManager.GetString("ELEMENT_USER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to User defined.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_USER_DEFINED() As String
            Get
                Return ResourceManager.GetString("ELEMENT_USER_DEFINED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to User defined objects.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_USER_DEFINED_OBJECTS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_USER_DEFINED_OBJECTS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Vertical.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_VERTICAL() As String
            Get
                Return ResourceManager.GetString("ELEMENT_VERTICAL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Welcome to.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_WELCOME_TO() As String
            Get
                Return ResourceManager.GetString("ELEMENT_WELCOME_TO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Window.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_WINDOW() As String
            Get
                Return ResourceManager.GetString("ELEMENT_WINDOW", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Workspace created.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_WORKSPACE_CREATED() As String
            Get
                Return ResourceManager.GetString("ELEMENT_WORKSPACE_CREATED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to  On both. 
        '''</summary>
        Friend Shared ReadOnly Property ELEMTN_ON_BOTH() As String
            Get
                Return ResourceManager.GetString("ELEMTN_ON_BOTH", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Clear all.
        '''</summary>
        Friend Shared ReadOnly Property LABEL_CLEAR_ALL() As String
            Get
                Return ResourceManager.GetString("LABEL_CLEAR_ALL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Clear workspace.
        '''</summary>
        Friend Shared ReadOnly Property LABEL_CLEAR_WORKSPACE() As String
            Get
                Return ResourceManager.GetString("LABEL_CLEAR_WORKSPACE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Existing repository.
        '''</summary>
        Friend Shared ReadOnly Property LABEL_EXISTING_REPOSITORY() As String
            Get
                Return ResourceManager.GetString("LABEL_EXISTING_REPOSITORY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Save as.
        '''</summary>
        Friend Shared ReadOnly Property LABEL_SAVE_AS() As String
            Get
                Return ResourceManager.GetString("LABEL_SAVE_AS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Save dashboard.
        '''</summary>
        Friend Shared ReadOnly Property LABEL_SAVE_DASHBOARD() As String
            Get
                Return ResourceManager.GetString("LABEL_SAVE_DASHBOARD", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Save dynamic document.
        '''</summary>
        Friend Shared ReadOnly Property LABEL_SAVE_DYNAMIC_DOCUMENT() As String
            Get
                Return ResourceManager.GetString("LABEL_SAVE_DYNAMIC_DOCUMENT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Save static report.
        '''</summary>
        Friend Shared ReadOnly Property LABEL_SAVE_STATIC_REPORT() As String
            Get
                Return ResourceManager.GetString("LABEL_SAVE_STATIC_REPORT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Save workspace as.
        '''</summary>
        Friend Shared ReadOnly Property LABEL_SAVE_WORKSPACE_AS() As String
            Get
                Return ResourceManager.GetString("LABEL_SAVE_WORKSPACE_AS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Add document to DOCUMENT GENERATOR.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_DOCUMENT_ADD_DOCUMENT_TO_DOCUMENT_GENERATOR() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_DOCUMENT_ADD_DOCUMENT_TO_DOCUMENT_GENERATOR", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Add document to STATIC REPORT GENERATOR.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_DOCUMENT_ADD_DOCUMENT_TO_STATIC_GENERATOR() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_DOCUMENT_ADD_DOCUMENT_TO_STATIC_GENERATOR", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Add group.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_DOCUMENT_ADD_GROUP() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_DOCUMENT_ADD_GROUP", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Add panel.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_DOCUMENT_ADD_PANEL() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_DOCUMENT_ADD_PANEL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Add to document generator.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_DOCUMENT_ADD_TO_DOCUMENT_GENERATOR() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_DOCUMENT_ADD_TO_DOCUMENT_GENERATOR", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Add to static report generator.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_DOCUMENT_ADD_TO_STATIC_GENERATOR() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_DOCUMENT_ADD_TO_STATIC_GENERATOR", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Remove all from document.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_DOCUMENT_REMOVE_GROUP() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_DOCUMENT_REMOVE_GROUP", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Remove panel.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_DOCUMENT_REMOVE_PANEL() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_DOCUMENT_REMOVE_PANEL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Copy.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_EDIT_COPY() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_EDIT_COPY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cut.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_EDIT_CUT() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_EDIT_CUT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Delete.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_EDIT_DELETE() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_EDIT_DELETE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Find.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_EDIT_FIND() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_EDIT_FIND", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Paste.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_EDIT_PASTE() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_EDIT_PASTE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Redo.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_EDIT_REDO() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_EDIT_REDO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Refresh.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_EDIT_REFRESH() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_EDIT_REFRESH", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Rename.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_EDIT_RENAME() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_EDIT_RENAME", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Replace.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_EDIT_REPLACE() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_EDIT_REPLACE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Select all.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_EDIT_SELECT_ALL() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_EDIT_SELECT_ALL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Undo.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_EDIT_UNDO() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_EDIT_UNDO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Close.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_CLOSE() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_CLOSE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Exit.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_EXIT() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_EXIT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_EXPORT() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_EXPORT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export to EXCEL.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_EXPORT_TO_EXCEL() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_EXPORT_TO_EXCEL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to New.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_NEW() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_NEW", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to ABC analysis.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_NEW_ABC_ANALYSIS() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_NEW_ABC_ANALYSIS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Connection.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_NEW_CONNECTION() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_NEW_CONNECTION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Dashboard.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_NEW_DASHBOARD() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_NEW_DASHBOARD", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to New designer item.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_NEW_DESIGNER_ITEM() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_NEW_DESIGNER_ITEM", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to New editor item.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_NEW_EDITOR_ITEM() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_NEW_EDITOR_ITEM", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to New group.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_NEW_REPORT_GROUP() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_NEW_REPORT_GROUP", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_OPEN() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_OPEN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open dashboard.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_OPEN_DASHBOARD() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_OPEN_DASHBOARD", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open dynamic document.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_OPEN_DYNAMIC_DOCUMENT() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_OPEN_DYNAMIC_DOCUMENT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open item.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_OPEN_ITEM() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_OPEN_ITEM", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open project.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_OPEN_PROJECT() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_OPEN_PROJECT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open repository.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_OPEN_REPOSITORY() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_OPEN_REPOSITORY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Open static report.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_OPEN_STATIC_REPORT() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_OPEN_STATIC_REPORT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Page set-up.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_PAGE_SET_UP() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_PAGE_SET_UP", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Print.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_PRINT() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_PRINT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Print document.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_PRINT_DOCUMENT() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_PRINT_DOCUMENT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Print set-up.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_PRINT_SET_UP() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_PRINT_SET_UP", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Properties.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_PROPERTIES", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Run.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_RUN() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_RUN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Save all query.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_SAVE_ALL_QUERY() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_SAVE_ALL_QUERY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Save query.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_FILE_SAVE_QUERY() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_FILE_SAVE_QUERY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to About us.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_HELP_ABOUT_US() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_HELP_ABOUT_US", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Contents.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_HELP_CONTENTS() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_HELP_CONTENTS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Index.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_HELP_INDEX() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_HELP_INDEX", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Search.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_HELP_SEARCH() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_HELP_SEARCH", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up the localized caption of the company web site link.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_HELP_GARROTIX_ON_WEB() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_HELP_GARROTIX_ON_WEB", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Options.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_TOOLS_CONFIGURATION() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_TOOLS_CONFIGURATION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Graph schema.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_TOOLS_CONFIGURATION_GRAPH_SCHEMA() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_TOOLS_CONFIGURATION_GRAPH_SCHEMA", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Local repository.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_TOOLS_CONFIGURATION_LOCAL_REPOSITORY() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_TOOLS_CONFIGURATION_LOCAL_REPOSITORY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Analysis.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_TOP_ANALYSIS() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_TOP_ANALYSIS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Document.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_TOP_DOCUMENT() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_TOP_DOCUMENT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Edit.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_TOP_EDIT() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_TOP_EDIT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to File.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_TOP_FILE() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_TOP_FILE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Graph.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_TOP_GRAPH() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_TOP_GRAPH", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Help.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_TOP_HELP() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_TOP_HELP", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Localization.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_TOP_LOCALIZATION() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_TOP_LOCALIZATION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Table.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_TOP_TABLE() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_TOP_TABLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Tools.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_TOP_TOOLS() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_TOP_TOOLS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to View.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_TOP_VIEW() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_TOP_VIEW", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Window.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_TOP_WINDOWS() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_TOP_WINDOWS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Auto hide.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_WINDOW_AUTO_HIDE() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_WINDOW_AUTO_HIDE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Auto hide all.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_WINDOW_AUTO_HIDE_ALL() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_WINDOW_AUTO_HIDE_ALL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Close all documents.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_WINDOW_CLOSE_ALL_DOCUMENTS() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_WINDOW_CLOSE_ALL_DOCUMENTS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Dockable.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_WINDOW_DOCKABLE() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_WINDOW_DOCKABLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Floating.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_WINDOW_FLOATING() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_WINDOW_FLOATING", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Hide.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_WINDOW_HIDE() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_WINDOW_HIDE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Reset.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_WINDOW_RESET() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_WINDOW_RESET", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Save.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_WINDOW_SAVE() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_WINDOW_SAVE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Save on exit.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_WINDOW_SAVE_ON_EXIT() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_WINDOW_SAVE_ON_EXIT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Window.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_WINDOW_WINDOWS() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_WINDOW_WINDOWS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to New window.
        '''</summary>
        Friend Shared ReadOnly Property MAIN_MENU_WINDOWS_NEW_WINDOW() As String
            Get
                Return ResourceManager.GetString("MAIN_MENU_WINDOWS_NEW_WINDOW", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Add.
        '''</summary>
        Friend Shared ReadOnly Property MENU_ADD() As String
            Get
                Return ResourceManager.GetString("MENU_ADD", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Add all panels.
        '''</summary>
        Friend Shared ReadOnly Property MENU_ADD_ALL_PANELS() As String
            Get
                Return ResourceManager.GetString("MENU_ADD_ALL_PANELS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to as CubePlayer object.
        '''</summary>
        Friend Shared ReadOnly Property MENU_AS_CUBEPLAYER_OBJECT() As String
            Get
                Return ResourceManager.GetString("MENU_AS_CUBEPLAYER_OBJECT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to as Excel file.
        '''</summary>
        Friend Shared ReadOnly Property MENU_AS_EXCEL_FILE() As String
            Get
                Return ResourceManager.GetString("MENU_AS_EXCEL_FILE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to as report file.
        '''</summary>
        Friend Shared ReadOnly Property MENU_AS_REPORT_FILE() As String
            Get
                Return ResourceManager.GetString("MENU_AS_REPORT_FILE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Change schema.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CHANGE_SCHEMA() As String
            Get
                Return ResourceManager.GetString("MENU_CHANGE_SCHEMA", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Clear all parameters.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CLEAR_ALL_PARAMETERS() As String
            Get
                Return ResourceManager.GetString("MENU_CLEAR_ALL_PARAMETERS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Clear control panel.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CLEAR_CONTROL_PANEL() As String
            Get
                Return ResourceManager.GetString("MENU_CLEAR_CONTROL_PANEL", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Clear history.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CLEAR_HISTORY() As String
            Get
                Return ResourceManager.GetString("MENU_CLEAR_HISTORY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Connect.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CONNECT() As String
            Get
                Return ResourceManager.GetString("MENU_CONNECT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Connect to workspace.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CONNECT_TO_WORKSPACE() As String
            Get
                Return ResourceManager.GetString("MENU_CONNECT_TO_WORKSPACE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Control panel style.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CONTROL_PANEL_STYLE() As String
            Get
                Return ResourceManager.GetString("MENU_CONTROL_PANEL_STYLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Black formatted.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CONTROL_PANEL_STYLE_BLACK() As String
            Get
                Return ResourceManager.GetString("MENU_CONTROL_PANEL_STYLE_BLACK", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Blue formatted.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CONTROL_PANEL_STYLE_BLUE() As String
            Get
                Return ResourceManager.GetString("MENU_CONTROL_PANEL_STYLE_BLUE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Brown formatted.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CONTROL_PANEL_STYLE_BROWN() As String
            Get
                Return ResourceManager.GetString("MENU_CONTROL_PANEL_STYLE_BROWN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Green formatted.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CONTROL_PANEL_STYLE_GREEN() As String
            Get
                Return ResourceManager.GetString("MENU_CONTROL_PANEL_STYLE_GREEN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Grey formatted.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CONTROL_PANEL_STYLE_GREY() As String
            Get
                Return ResourceManager.GetString("MENU_CONTROL_PANEL_STYLE_GREY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to More &gt;&gt;.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CONTROL_PANEL_STYLE_MORE() As String
            Get
                Return ResourceManager.GetString("MENU_CONTROL_PANEL_STYLE_MORE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Olive green formatted.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CONTROL_PANEL_STYLE_OLIVE_GREEN() As String
            Get
                Return ResourceManager.GetString("MENU_CONTROL_PANEL_STYLE_OLIVE_GREEN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Red formatted.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CONTROL_PANEL_STYLE_RED() As String
            Get
                Return ResourceManager.GetString("MENU_CONTROL_PANEL_STYLE_RED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Silver formatted.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CONTROL_PANEL_STYLE_SILVER() As String
            Get
                Return ResourceManager.GetString("MENU_CONTROL_PANEL_STYLE_SILVER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Violet formatted.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CONTROL_PANEL_STYLE_VIOLET() As String
            Get
                Return ResourceManager.GetString("MENU_CONTROL_PANEL_STYLE_VIOLET", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to White formatted.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CONTROL_PANEL_STYLE_WHITE() As String
            Get
                Return ResourceManager.GetString("MENU_CONTROL_PANEL_STYLE_WHITE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Yellow formatted.
        '''</summary>
        Friend Shared ReadOnly Property MENU_CONTROL_PANEL_STYLE_YELLOW() As String
            Get
                Return ResourceManager.GetString("MENU_CONTROL_PANEL_STYLE_YELLOW", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Copy to clipboard as &apos;Graph&apos;.
        '''</summary>
        Friend Shared ReadOnly Property MENU_COPY_CLIPBOARD_GRAPH() As String
            Get
                Return ResourceManager.GetString("MENU_COPY_CLIPBOARD_GRAPH", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Copy to clipboard as &apos;Table&apos;.
        '''</summary>
        Friend Shared ReadOnly Property MENU_COPY_CLIPBOARD_TABLE() As String
            Get
                Return ResourceManager.GetString("MENU_COPY_CLIPBOARD_TABLE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Define parameter mapping.
        '''</summary>
        Friend Shared ReadOnly Property MENU_DEFINE_LINKED_PARAMETERS() As String
            Get
                Return ResourceManager.GetString("MENU_DEFINE_LINKED_PARAMETERS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Disconnect.
        '''</summary>
        Friend Shared ReadOnly Property MENU_DISCONNECT() As String
            Get
                Return ResourceManager.GetString("MENU_DISCONNECT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Edit.
        '''</summary>
        Friend Shared ReadOnly Property MENU_EDIT() As String
            Get
                Return ResourceManager.GetString("MENU_EDIT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Edit with....
        '''</summary>
        Friend Shared ReadOnly Property MENU_EDIT_WITH() As String
            Get
                Return ResourceManager.GetString("MENU_EDIT_WITH", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to On both axis.
        '''</summary>
        Friend Shared ReadOnly Property MENU_ENUMERATE_BOTH_AXIS() As String
            Get
                Return ResourceManager.GetString("MENU_ENUMERATE_BOTH_AXIS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to On column axis.
        '''</summary>
        Friend Shared ReadOnly Property MENU_ENUMERATE_COLUMN_AXIS() As String
            Get
                Return ResourceManager.GetString("MENU_ENUMERATE_COLUMN_AXIS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to On row axis.
        '''</summary>
        Friend Shared ReadOnly Property MENU_ENUMERATE_ROW_AXIS() As String
            Get
                Return ResourceManager.GetString("MENU_ENUMERATE_ROW_AXIS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Excel file path.
        '''</summary>
        Friend Shared ReadOnly Property MENU_EXCEL_FILE_PATH() As String
            Get
                Return ResourceManager.GetString("MENU_EXCEL_FILE_PATH", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Existing item.
        '''</summary>
        Friend Shared ReadOnly Property MENU_EXISTING_ITEM() As String
            Get
                Return ResourceManager.GetString("MENU_EXISTING_ITEM", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export to my catalog.
        '''</summary>
        Friend Shared ReadOnly Property MENU_EXPORT_TO_CATALOG() As String
            Get
                Return ResourceManager.GetString("MENU_EXPORT_TO_CATALOG", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export to master catalog.
        '''</summary>
        Friend Shared ReadOnly Property MENU_EXPORT_TO_MASTER_CATALOG() As String
            Get
                Return ResourceManager.GetString("MENU_EXPORT_TO_MASTER_CATALOG", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Export to report server.
        '''</summary>
        Friend Shared ReadOnly Property MENU_EXPORT_TO_REPORT_SEREVER() As String
            Get
                Return ResourceManager.GetString("MENU_EXPORT_TO_REPORT_SEREVER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Filter.
        '''</summary>
        Friend Shared ReadOnly Property MENU_FILTER() As String
            Get
                Return ResourceManager.GetString("MENU_FILTER", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Go to.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GOTO() As String
            Get
                Return ResourceManager.GetString("MENU_GOTO", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Graph 2D/3D.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_2D_3D() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_2D_3D", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Axis X.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_2D_AXIS_X() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_2D_AXIS_X", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Reversed Axis X.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_2D_AXIS_X_REVERSED() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_2D_AXIS_X_REVERSED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Axis Y.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_2D_AXIS_Y() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_2D_AXIS_Y", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Reverse axis Y.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_2D_AXIS_Y_REVERSED() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_2D_AXIS_Y_REVERSED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Display grid lines X.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_2D_GRID_LINES_X() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_2D_GRID_LINES_X", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Display grid lines Y.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_2D_GRID_LINES_Y() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_2D_GRID_LINES_Y", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Inverted.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_2D_INVERTED() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_2D_INVERTED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Legends.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_2D_LEGENDS() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_2D_LEGENDS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Powered outline.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_2D_OUTLINE() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_2D_OUTLINE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Display point labels.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_2D_POINT_LABELS() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_2D_POINT_LABELS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Settings.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_2D_SETTINGS() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_2D_SETTINGS", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Stacked.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_2D_STACKED() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_2D_STACKED", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Type.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_2D_TYPE() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_2D_TYPE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Display 2D.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_DISPLAY_2D() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_DISPLAY_2D", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Bar.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_TYPE_BAR() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_TYPE_BAR", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Line.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_TYPE_LINE() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_TYPE_LINE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Pie.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_TYPE_PIE() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_TYPE_PIE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Polar.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_TYPE_POLAR() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_TYPE_POLAR", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Radar.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_TYPE_RADAR() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_TYPE_RADAR", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Stacked bar.
        '''</summary>
        Friend Shared ReadOnly Property MENU_GRAPH_TYPE_STACKED_BAR() As String
            Get
                Return ResourceManager.GetString("MENU_GRAPH_TYPE_STACKED_BAR", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import from master catalog.
        '''</summary>
        Friend Shared ReadOnly Property MENU_IMPORT_FROM_MASTER_CATALOG() As String
            Get
                Return ResourceManager.GetString("MENU_IMPORT_FROM_MASTER_CATALOG", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Import from my catalog.
        '''</summary>
        Friend Shared ReadOnly Property MENU_IMPORT_FROM_MY_CATALOG() As String
            Get
                Return ResourceManager.GetString("MENU_IMPORT_FROM_MY_CATALOG", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Load in workspace.
        '''</summary>
        Friend Shared ReadOnly Property MENU_LOAD_IN_WORKSPACE() As String
            Get
                Return ResourceManager.GetString("MENU_LOAD_IN_WORKSPACE", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Master catalog location.
        '''</summary>
        Friend Shared ReadOnly Property MENU_MASTER_CATALOG_LOCATION() As String
            Get
                Return ResourceManager.GetString("MENU_MASTER_CATALOG_LOCATION", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Move down.
        '''</summary>
        Friend Shared ReadOnly Property MENU_MOVE_DOWN() As String
            Get
                Return ResourceManager.GetString("MENU_MOVE_DOWN", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Move left.
        '''</summary>
        Friend Shared ReadOnly Property MENU_MOVE_LEFT() As String
            Get
                Return ResourceManager.GetString("MENU_MOVE_LEFT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Move right.
        '''</summary>
        Friend Shared ReadOnly Property MENU_MOVE_RIGHT() As String
            Get
                Return ResourceManager.GetString("MENU_MOVE_RIGHT", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Move to local repository.
        '''</summary>
        Friend Shared ReadOnly Property MENU_MOVE_TO_LOCAL_REPOSITORY() As String
            Get
                Return ResourceManager.GetString("MENU_MOVE_TO_LOCAL_REPOSITORY", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Move up.
        '''</summary>
        Friend Shared ReadOnly Property MENU_MOVE_UP() As String
            Get
                Return ResourceManager.GetString("MENU_MOVE_UP", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
