' Sets up a header panel that exposes its caption and its header, menu and tooltip flags as
' properties, and fills a 16-pixel icon list from embedded resources. The IconIndex values are
' positions in ImageList16, set by the order in which PrepareIcons adds the icons, so the enum and
' the load order must change together. Toggling ShowHeaders is the only property change that
' triggers a Recalculate. The menu and tooltip flags are only stored, and Caption reads and writes
' the SHTitle control's text. PreparePopupMenu and InitialiseControlState are empty overridable
' hooks.
Imports GarroTix.Common.Tooltips
Namespace Controls.MSOlap80.AdomdControlBase
Public Class MultiDocumentTemplateSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderPanel

    ''' <summary>
    ''' Each value is the index its icon gets in PrepareIcons: FolderClosed is added first and lands
    ''' at 0, and Matrix3x1 is added twelfth and lands at 11.
    ''' </summary>
    Protected Enum IconIndex
        FolderClosed = 0
        Group = 1
        Panel = 2
        Matrix1Hx2V = 3
        Matrix1x1H = 4
        Matrix1x1V = 5
        Matrix1x2V = 6
        Matrix1x3 = 7
        Matrix2Hx1V = 8
        Matrix2Vx1 = 9
        Matrix2x2 = 10
        Matrix3x1 = 11
    End Enum


#Region " Constructor/Initialization code "
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
#End Region

#Region " Properties "
    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return mvarShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            ' Recalculate runs only on a real change, so setting True and then True again
            ' recalculates once.
            If Not (mvarShowHeaders = Value) Then
                mvarShowHeaders = Value
                Recalculate()
            End If
        End Set
    End Property

    Public Overridable Property ShowMenu() As Boolean
        Get
            Return mvarShowMenu
        End Get
        Set(ByVal Value As Boolean)
            ' Only stored; nothing is rebuilt or redrawn when this flag changes.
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

    ''' <summary>
    ''' There is no backing field here: the caption lives only in SHTitle, so reading it returns
    ''' whatever that control currently shows.
    ''' </summary>
    Public Overridable Property Caption() As String
        Get
            Return SHTitle.Text
        End Get
        Set(ByVal Value As String)
            SHTitle.Text = Value
        End Set
    End Property
#End Region

#Region " Protected Overridable Procedures "
    Protected Overridable Sub PrepareIcons()
        ' Clearing first means a repeated call rebuilds the list at twelve entries instead of
        ' growing it past the range IconIndex covers.
        ImageList16.Images.Clear()
        ImageList16.ColorDepth = ColorDepth.Depth32Bit
        ImageList16.ImageSize = New Size(16, 16)

        Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim str As System.IO.Stream
        Dim Icon As System.Drawing.Icon

        ' A name that is not embedded in this assembly makes GetManifestResourceStream return
        ' Nothing, and the Icon constructor then throws, so every resource name here must match
        ' exactly.
        str = asm.GetManifestResourceStream("File.FolderClosed.ico")
        Icon = New System.Drawing.Icon(str)
        GarroTix.Common.AlphaImagelist.AddFromImage(Icon, ImageList16)
        Icon.Dispose()

        str = asm.GetManifestResourceStream("MultiDocument.Group.ico")
        Icon = New System.Drawing.Icon(str)
        GarroTix.Common.AlphaImagelist.AddFromImage(Icon, ImageList16)
        Icon.Dispose()

        str = asm.GetManifestResourceStream("MultiDocument.Panel.ico")
        Icon = New System.Drawing.Icon(str)
        GarroTix.Common.AlphaImagelist.AddFromImage(Icon, ImageList16)
        Icon.Dispose()

        str = asm.GetManifestResourceStream("MultiDocument.Matrix1Hx2V.ico")
        Icon = New System.Drawing.Icon(str)
        GarroTix.Common.AlphaImagelist.AddFromImage(Icon, ImageList16)
        Icon.Dispose()

        str = asm.GetManifestResourceStream("MultiDocument.Matrix1x1H.ico")
        Icon = New System.Drawing.Icon(str)
        GarroTix.Common.AlphaImagelist.AddFromImage(Icon, ImageList16)
        Icon.Dispose()

        str = asm.GetManifestResourceStream("MultiDocument.Matrix1x1V.ico")
        Icon = New System.Drawing.Icon(str)
        GarroTix.Common.AlphaImagelist.AddFromImage(Icon, ImageList16)
        Icon.Dispose()

        str = asm.GetManifestResourceStream("MultiDocument.Matrix1x2V.ico")
        Icon = New System.Drawing.Icon(str)
        GarroTix.Common.AlphaImagelist.AddFromImage(Icon, ImageList16)
        Icon.Dispose()

        str = asm.GetManifestResourceStream("MultiDocument.Matrix1x3.ico")
        Icon = New System.Drawing.Icon(str)
        GarroTix.Common.AlphaImagelist.AddFromImage(Icon, ImageList16)
        Icon.Dispose()

        str = asm.GetManifestResourceStream("MultiDocument.Matrix2Hx1V.ico")
        Icon = New System.Drawing.Icon(str)
        GarroTix.Common.AlphaImagelist.AddFromImage(Icon, ImageList16)
        Icon.Dispose()

        str = asm.GetManifestResourceStream("MultiDocument.Matrix2Vx1.ico")
        Icon = New System.Drawing.Icon(str)
        GarroTix.Common.AlphaImagelist.AddFromImage(Icon, ImageList16)
        Icon.Dispose()

        str = asm.GetManifestResourceStream("MultiDocument.Matrix2x2.ico")
        Icon = New System.Drawing.Icon(str)
        GarroTix.Common.AlphaImagelist.AddFromImage(Icon, ImageList16)
        Icon.Dispose()

        str = asm.GetManifestResourceStream("MultiDocument.Matrix3x1.ico")
        Icon = New System.Drawing.Icon(str)
        GarroTix.Common.AlphaImagelist.AddFromImage(Icon, ImageList16)
        Icon.Dispose()

    End Sub

    ''' <summary>
    ''' Empty hook for derived classes; this version builds no menu.
    ''' </summary>
    Protected Overridable Sub PreparePopupMenu()
    End Sub

    Protected Overridable Sub InitialiseControlState()

    End Sub
#End Region

End Class
End Namespace
