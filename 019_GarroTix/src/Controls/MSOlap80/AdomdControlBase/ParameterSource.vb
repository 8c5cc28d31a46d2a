' Sets up a header list view for parameters. The constructor builds the designer components and
' then loads the single parameter icon, which PrepareIcons also attaches to the list view as its
' small image list. ShowHeaders drives the Recalculate override, which always uses the stored flag
' rather than its argument.
Namespace Controls.MSOlap80.AdomdControlBase
Public Class ParameterSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView

    ''' <summary>
    ''' icoParameter is 0 because it is the only icon PrepareIcons adds.
    ''' </summary>
    Public Enum IconIndex
        icoParameter = 0
    End Enum

#Region " Constructor/Initialization code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        PrepareIcons()
    End Sub
#End Region

#Region " Properties "
    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return mvarShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            If Not (mvarShowHeaders = Value) Then
                mvarShowHeaders = Value
                ' Calling with no argument reaches the override below, which passes the
                ' just-stored mvarShowHeaders to the base.
                Recalculate()
            End If
        End Set
    End Property

    Public Overridable Property ShowMenu() As Boolean
        Get
            Return mvarShowMenu
        End Get
        Set(ByVal Value As Boolean)
            mvarShowMenu = Value
        End Set
    End Property


    Public Overridable Property ShowToolTip() As Boolean
        Get
            Return mvarShowTooltip
        End Get
        Set(ByVal Value As Boolean)
            mvarShowTooltip = Value
        End Set
    End Property

    Public Overridable Property Caption() As String
        Get
            Return SHTitle.Text
        End Get
        Set(ByVal Value As String)
            SHTitle.Text = Value
        End Set
    End Property
#End Region

#Region " Overridable Procedures "
    ''' <summary>
    ''' The argument is ignored: a caller passing False still gets the base run with
    ''' mvarShowHeaders, so header visibility follows only the ShowHeaders property.
    ''' </summary>
    Protected Overloads Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        MyBase.Recalculate(mvarShowHeaders)
    End Sub
#End Region

#Region " Protected Overridable Procedures "

    Protected Overridable Sub PrepareIcons()
        ImageList16.Images.Clear()
        ImageList16.ColorDepth = ColorDepth.Depth32Bit
        ImageList16.ImageSize = New Size(16, 16)

        Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim str As System.IO.Stream
        Dim Icon As System.Drawing.Icon

        str = asm.GetManifestResourceStream("Documents.Parameters.ico")
        Icon = New System.Drawing.Icon(str)
        GarroTix.Common.AlphaImagelist.AddFromImage(Icon, ImageList16)
        Icon.Dispose()

        ' Attaching the list here lets list items refer to IconIndex.icoParameter; without it they
        ' show no image.
        ListViewControl.SmallImageList = ImageList16
    End Sub


    Protected Overridable Sub PreparePopupMenu()
    End Sub

    Public Overridable Sub InitialiseControlState()

    End Sub

#End Region

End Class
End Namespace
