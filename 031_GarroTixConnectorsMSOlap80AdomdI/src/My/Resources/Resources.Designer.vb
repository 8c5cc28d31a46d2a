Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up the default settings documents.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  The default table styles document: Root/Users/User/QueryTableStyles/QueryTableStyle.
        '''</summary>
        Friend ReadOnly Property CPTableSettingsDefault() As String
            Get
                Return ResourceManager.GetString("CPTableSettingsDefault", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  The default graph settings document: Root/Users/User/CPGraph2DSettings/CPGraph2DSetting.
        '''</summary>
        Friend ReadOnly Property CPGraph2DSettingsDefault() As String
            Get
                Return ResourceManager.GetString("CPGraph2DSettingsDefault", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
