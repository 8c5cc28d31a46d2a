Option Strict On
Option Explicit On

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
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
        
        Friend Shared ReadOnly Property DIALOG_CONNECTION_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_CONNECTION_CAPTION", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DIALOG_CONNECTION_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_CONNECTION_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DIALOG_CUBE_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_CUBE_CAPTION", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DIALOG_CUBE_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_CUBE_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DIALOG_INSTANCES_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_INSTANCES_CAPTION", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DIALOG_INSTANCES_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_INSTANCES_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DIALOG_SERVER_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_SERVER_CAPTION", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property DIALOG_SERVER_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_SERVER_TITLE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_ACCEPT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ACCEPT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_BROWSE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_BROWSE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_CANCEL() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CANCEL", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_CONNECT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CONNECT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_CONNECTED() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CONNECTED", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_CONNECTION_STATUS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CONNECTION_STATUS", resourceCulture)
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
        
        Friend Shared ReadOnly Property ELEMENT_HELP() As String
            Get
                Return ResourceManager.GetString("ELEMENT_HELP", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_INSTANCE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_INSTANCE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_NAME", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_NOT_CONNECTED() As String
            Get
                Return ResourceManager.GetString("ELEMENT_NOT_CONNECTED", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_PASSWORD() As String
            Get
                Return ResourceManager.GetString("ELEMENT_PASSWORD", resourceCulture)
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
        
        Friend Shared ReadOnly Property ELEMENT_SERVER_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_SERVER_NAME", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_STOP() As String
            Get
                Return ResourceManager.GetString("ELEMENT_STOP", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_USE_INTEGRATED_SECURITY() As String
            Get
                Return ResourceManager.GetString("ELEMENT_USE_INTEGRATED_SECURITY", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ELEMENT_USER_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_USER_NAME", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property GROUP_BOX_CONNECTION() As String
            Get
                Return ResourceManager.GetString("GROUP_BOX_CONNECTION", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property GROUP_BOX_CONNECTION_STATUS() As String
            Get
                Return ResourceManager.GetString("GROUP_BOX_CONNECTION_STATUS", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property GROUP_BOX_CUBE() As String
            Get
                Return ResourceManager.GetString("GROUP_BOX_CUBE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property GROUP_BOX_SERVER() As String
            Get
                Return ResourceManager.GetString("GROUP_BOX_SERVER", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z0001_BROWSE() As String
            Get
                Return ResourceManager.GetString("Z0001_BROWSE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z0001_BROWSE_MODE() As String
            Get
                Return ResourceManager.GetString("Z0001_BROWSE_MODE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z0001_MANUAL_MODE() As String
            Get
                Return ResourceManager.GetString("Z0001_MANUAL_MODE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z0001_MANUALY() As String
            Get
                Return ResourceManager.GetString("Z0001_MANUALY", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z0002_DB_AND_CUBE_SELECT() As String
            Get
                Return ResourceManager.GetString("Z0002_DB_AND_CUBE_SELECT", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z0002_SELECT_BUTTON_OK() As String
            Get
                Return ResourceManager.GetString("Z0002_SELECT_BUTTON_OK", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z0002_SELECT_CUBE() As String
            Get
                Return ResourceManager.GetString("Z0002_SELECT_CUBE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z0002_SELECT_DATABASE() As String
            Get
                Return ResourceManager.GetString("Z0002_SELECT_DATABASE", resourceCulture)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Z0003_NO_CUBES() As String
            Get
                Return ResourceManager.GetString("Z0003_NO_CUBES", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
