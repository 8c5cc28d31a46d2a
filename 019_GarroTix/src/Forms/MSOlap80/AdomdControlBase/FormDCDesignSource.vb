' Base form for an OLAP design-source window. On construction it fills ImageList16 with twelve
' 16-pixel, 32-bit icons read from resources embedded in the executing assembly. It adds them in
' the order the IconIndex enum numbers them, so anything that looks an image up by IconIndex
' relies on that order. The rest of the class is empty command subs and read-only feature flags
' that default to False, for derived forms to override.
Imports GarroTix.Common.AlphaImagelist

Namespace Forms.MSOlap80.AdomdControlBase
Public Class FormDCDesignSource

#Region " Enums And Variables "

    'Icons Index
    Protected Enum IconIndex
        ''' <summary>
        ''' Values run from 0 (StandardDimensions) to 11 (NewWindow) and double as positions in
        ''' ImageList16. Inserting or reordering a member without changing PrepareIcons the same way
        ''' shifts every icon after it.
        ''' </summary>
        StandardDimensions
        TimeDimensions
        Measures
        NamedSets
        ''' <summary>
        ''' MemberProperties (4) and Properties (10) both load Edit.Properties.ico, so they show the
        ''' same picture at two indexes.
        ''' </summary>
        MemberProperties
        Grid
        Graph
        Copy
        Paste
        Refresh
        Properties
        NewWindow
    End Enum

#End Region

#Region " Form Creation/Destruction "

    ''' <summary>
    ''' PrepareIcons is overridable and called here, so a derived override runs before the derived
    ''' class's own field initializers and constructor body.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        PrepareIcons()
    End Sub

    Protected Overridable Sub PrepareIcons()

        ' Clearing first keeps the list from growing if this runs again. Size and colour depth are
        ' set before any image is added, so every icon goes in at 16 by 16 and 32 bits.
        ImageList16.Images.Clear()
        ImageList16.ColorDepth = ColorDepth.Depth32Bit
        ImageList16.ImageSize = New Size(16, 16)

        Dim CurAssembly As System.Reflection.Assembly

        Dim ico As Icon
        Dim StrmManifestIcon As IO.Stream

        ''Load Assembly
        CurAssembly = System.Reflection.Assembly.GetExecutingAssembly()
        ' Each block opens a named manifest resource, builds an Icon from it, passes it with
        ' ImageList16 to AddFromImage, then disposes both. A resource name that does not match
        ' exactly gives Nothing, and the Icon constructor then throws, aborting form construction.
        StrmManifestIcon = CurAssembly.GetManifestResourceStream("Olap.DimensionStandard.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()
        StrmManifestIcon.Dispose()

        StrmManifestIcon = CurAssembly.GetManifestResourceStream("Olap.DimensionTime.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()
        StrmManifestIcon.Dispose()

        StrmManifestIcon = CurAssembly.GetManifestResourceStream("Olap.DimensionMeasures.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()
        StrmManifestIcon.Dispose()

        StrmManifestIcon = CurAssembly.GetManifestResourceStream("Olap.NamedSet.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()
        StrmManifestIcon.Dispose()

        StrmManifestIcon = CurAssembly.GetManifestResourceStream("Edit.Properties.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()
        StrmManifestIcon.Dispose()

        StrmManifestIcon = CurAssembly.GetManifestResourceStream("Table.Normal.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()
        StrmManifestIcon.Dispose()

        StrmManifestIcon = CurAssembly.GetManifestResourceStream("Olap.GraphDisplay.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()
        StrmManifestIcon.Dispose()

        StrmManifestIcon = CurAssembly.GetManifestResourceStream("Edit.Copy.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()
        StrmManifestIcon.Dispose()

        StrmManifestIcon = CurAssembly.GetManifestResourceStream("Edit.Paste.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()
        StrmManifestIcon.Dispose()

        StrmManifestIcon = CurAssembly.GetManifestResourceStream("Edit.Refresh.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()
        StrmManifestIcon.Dispose()

        ' Position 10 (Properties) reuses the resource already loaded at position 4.
        StrmManifestIcon = CurAssembly.GetManifestResourceStream("Edit.Properties.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()
        StrmManifestIcon.Dispose()

        ' Last add, position 11 (NewWindow): twelve adds in all, one per enum member.
        StrmManifestIcon = CurAssembly.GetManifestResourceStream("Edit.New.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()
        StrmManifestIcon.Dispose()

    End Sub

#End Region

#Region " Overridable "

    ''' <summary>
    ''' Empty by default, like every command sub below; each is a no-op until a derived form
    ''' overrides it.
    ''' </summary>
    Public Overridable Sub Save()

    End Sub


    Public Overridable Sub ShowGraph2D()

    End Sub

    Public Overridable Sub OnRefresh()

    End Sub

    Public Overridable Sub OnDelete()

    End Sub

    Public Overridable Sub OnSelectAll()

    End Sub

    Public Overridable Sub OnShowProperty()

    End Sub

    Public Overridable Sub OnFind()

    End Sub

    Public Overridable Sub OnReplace()

    End Sub

    Public Overridable Sub OnRename()

    End Sub

    Public Overridable Sub OnUndo()

    End Sub

    Public Overridable Sub OnRedo()

    End Sub

    Public Overridable Sub OnPrintSetup()

    End Sub

    Public Overridable Sub OnPageSetup()

    End Sub

    Public Overridable Sub OnCut()

    End Sub

    Public Overridable Sub OnCopy()

    End Sub

    Public Overridable Sub OnPaste()

    End Sub

#End Region

#Region " Override Properties "

    ''' <summary>
    ''' Each flag returns False unless overridden, so a base instance reports every table and graph
    ''' feature as off.
    ''' </summary>
    Public Overridable ReadOnly Property IsTableChangeAxesEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property IsGraph2DEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property IsTableDisplayEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property IsTableShowAsEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property IsTableFilterEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property IsTableExceptionEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

End Class
End Namespace
