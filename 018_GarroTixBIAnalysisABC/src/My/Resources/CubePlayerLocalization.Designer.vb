Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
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
        
        Friend Shared ReadOnly Property ELEMENT_A_SEGMENT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_A_SEGMENT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_ABC() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ABC", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_ABC_EXPECTED() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ABC_EXPECTED", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_ABC_FOUND() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ABC_FOUND", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_APPLY() As String
            Get
                Return ResourceManager.GetString("ELEMENT_APPLY", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_B_SEGMENT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_B_SEGMENT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_C_SEGMENT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_C_SEGMENT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_CHILD_MEMBERS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CHILD_MEMBERS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_CONNECT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CONNECT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_CONTRIBUTION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CONTRIBUTION", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_D_SEGMENT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_D_SEGMENT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_DISPLAY_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DISPLAY_NAME", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_E_SEGMENT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_E_SEGMENT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_F_SEGMENT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_F_SEGMENT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_GRAPH() As String
            Get
                Return ResourceManager.GetString("ELEMENT_GRAPH", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_INFO() As String
            Get
                Return ResourceManager.GetString("ELEMENT_INFO", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_MAX_MEMBERS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MAX_MEMBERS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_MEMBERS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MEMBERS", resourceCulture)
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
        
        Friend Shared ReadOnly Property ELEMENT_PARETO() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PARETO", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_PERCENTAGE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PERCENTAGE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_PRINT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PRINT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_REMAINING() As String
            Get
                Return ResourceManager.GetString("ELEMENT_REMAINING", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_SEGMENT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SEGMENT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_SEGMENTS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SEGMENTS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_SETTINGS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SETTINGS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_SIMULATION_TYPE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SIMULATION_TYPE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_TOTAL() As String
            Get
                Return ResourceManager.GetString("ELEMENT_TOTAL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_TOTAL_0() As String
            Get
                Return ResourceManager.GetString("ELEMENT_TOTAL_0", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_TOTAL_A() As String
            Get
                Return ResourceManager.GetString("ELEMENT_TOTAL_A", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_TOTAL_B() As String
            Get
                Return ResourceManager.GetString("ELEMENT_TOTAL_B", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_TOTAL_C() As String
            Get
                Return ResourceManager.GetString("ELEMENT_TOTAL_C", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_TOTAL_D() As String
            Get
                Return ResourceManager.GetString("ELEMENT_TOTAL_D", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_TOTAL_E() As String
            Get
                Return ResourceManager.GetString("ELEMENT_TOTAL_E", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_TOTAL_F() As String
            Get
                Return ResourceManager.GetString("ELEMENT_TOTAL_F", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_VALUE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_VALUE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property POPUP_MENU_ADD_TO_FILTER() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_ADD_TO_FILTER", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property POPUP_MENU_ADD_TO_MEASURE() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_ADD_TO_MEASURE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property POPUP_MENU_ADD_TO_MEMBER() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_ADD_TO_MEMBER", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property POPUP_MENU_CLEAR() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CLEAR", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property POPUP_MENU_CLEAR_FILTER() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CLEAR_FILTER", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property POPUP_MENU_CLEAR_MEASURE() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CLEAR_MEASURE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property POPUP_MENU_CLEAR_MEMBER() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CLEAR_MEMBER", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property POPUP_MENU_DELETE() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_DELETE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property POPUP_MENU_MOVE_DOWN() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MOVE_DOWN", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property POPUP_MENU_MOVE_UP() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MOVE_UP", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property POPUP_MENU_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_PROPERTIES", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property POPUP_MENU_REFRESH() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_REFRESH", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property POPUP_MENU_SEARCH_MEMBERS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_SEARCH_MEMBERS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property POPUP_MENU_SELECT_ALL() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_SELECT_ALL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z0001_ELEMENT_ACCEPT() As String
            Get
                Return ResourceManager.GetString("Z0001_ELEMENT_ACCEPT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z0001_ELEMENT_CANCEL() As String
            Get
                Return ResourceManager.GetString("Z0001_ELEMENT_CANCEL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z0001_ELEMENT_HELP() As String
            Get
                Return ResourceManager.GetString("Z0001_ELEMENT_HELP", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z0001_ELEMENT_OPTIONS() As String
            Get
                Return ResourceManager.GetString("Z0001_ELEMENT_OPTIONS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z0001_ELEMENT_SELECT() As String
            Get
                Return ResourceManager.GetString("Z0001_ELEMENT_SELECT", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
