' Reads the program's embedded images and explorer texts by name through two ResourceManager
' instances, one per resource base name, each searched in the assembly holding its owner type.
' Each image property asks its manager for an object by key and casts it, so a key absent from the
' file gives Nothing, while an object of another type makes the cast throw. The later namespaces
' add no resources: their classes inherit from the ones declared first and their module forwards
' to the first module, so every lookup ends in the same two managers.
Namespace My.Resources

    ''' <summary>
    ''' The program's images read by name (Resources.resx).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        ''' <summary>
        ''' Shared by every property of the module; built by ResourceManager on the first read and
        ''' kept for all later ones.
        ''' </summary>
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    ' The base name carries no namespace prefix, so the embedded file must be
                    ' named exactly "Resources" in this module's assembly for any image to be
                    ' found.
                    resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Horizontalno() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Horizontalno"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Vertikalno() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Vertikalno"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CopyReplaceArrow() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CopyReplaceArrow"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Disconnect() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Disconnect"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property KontrolniPanelPlavi() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("KontrolniPanelPlavi"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property KontrolniPanelCrveni() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("KontrolniPanelCrveni"), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property KontrolniPanelZeleni() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("KontrolniPanelZeleni"), Global.System.Drawing.Icon)
            End Get
        End Property

    End Module

    ''' <summary>
    ''' Texts of the explorer controls (ControlStrings.resx).
    ''' </summary>
    Friend Class ControlStrings

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    ' Same lazy pattern as the module's manager, but under the base name
                    ' "ControlStrings", kept apart from the images.
                    resourceMan = New Global.System.Resources.ResourceManager("ControlStrings", GetType(ControlStrings).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared ReadOnly Property STR_WORKSPACE_EXPLORER_REGISTERED_SERVERS() As String
            Get
                ' Passing the culture held by CubePlayerLocalization keeps these texts in that
                ' class's language; when that culture is Nothing the thread's current UI culture
                ' decides.
                Return ResourceManager.GetString("STR_WORKSPACE_EXPLORER_REGISTERED_SERVERS", CubePlayerLocalization.Culture)
            End Get
        End Property

    End Class

End Namespace

' Code inside the namespaces GarroTix and GarroTix.Dialogs.MSOlap80.InteropAdomd that writes
' My.Resources finds first the My namespaces of the other parts built under those root namespaces,
' whose classes are Friend to their own assemblies. These names lead it to this program's own
' resources above.
Namespace GarroTix.My.Resources

    ''' <summary>
    ''' Inheriting makes the base's shared members reachable under this name, so code in these
    ''' namespaces keeps writing My.Resources.CubePlayerLocalization.
    ''' </summary>
    Friend Class CubePlayerLocalization
        Inherits Global.My.Resources.CubePlayerLocalization
    End Class

    Friend Class ControlStrings
        Inherits Global.My.Resources.ControlStrings
    End Class

    ''' <summary>
    ''' Only five images are forwarded here; any other image read through this module fails to
    ''' compile until a forwarding property is added.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        ''' <summary>
        ''' Each property returns what the first module returns, so both names yield the image read
        ''' by the same shared manager.
        ''' </summary>
        Friend ReadOnly Property CopyReplaceArrow() As Global.System.Drawing.Bitmap
            Get
                Return Global.My.Resources.Resources.CopyReplaceArrow
            End Get
        End Property

        Friend ReadOnly Property Disconnect() As Global.System.Drawing.Icon
            Get
                Return Global.My.Resources.Resources.Disconnect
            End Get
        End Property

        Friend ReadOnly Property KontrolniPanelPlavi() As Global.System.Drawing.Icon
            Get
                Return Global.My.Resources.Resources.KontrolniPanelPlavi
            End Get
        End Property

        Friend ReadOnly Property KontrolniPanelCrveni() As Global.System.Drawing.Icon
            Get
                Return Global.My.Resources.Resources.KontrolniPanelCrveni
            End Get
        End Property

        Friend ReadOnly Property KontrolniPanelZeleni() As Global.System.Drawing.Icon
            Get
                Return Global.My.Resources.Resources.KontrolniPanelZeleni
            End Get
        End Property

    End Module

End Namespace

Namespace GarroTix.Dialogs.MSOlap80.InteropAdomd.My.Resources

    ''' <summary>
    ''' Gives the dialogs' namespace the same localization class, by the same inheritance, as the
    ''' program's own code.
    ''' </summary>
    Friend Class CubePlayerLocalization
        Inherits Global.My.Resources.CubePlayerLocalization
    End Class

End Namespace
