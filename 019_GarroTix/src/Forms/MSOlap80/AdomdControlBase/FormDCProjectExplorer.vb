' Base form for a project explorer. The constructor loads four embedded icons into ImageList16 at
' 16 by 16 and 32-bit depth, adding them in IconIndex order so each enum value is its image's
' index.
Imports GarroTix.Common.AlphaImagelist

Namespace Forms.MSOlap80.AdomdControlBase
Public Class FormDCProjectExplorer

#Region " Enums And Variables "

    'Icons Index
    Protected Enum IconIndex
        ''' <summary>
        ''' Positions 0 to 3 in ImageList16; the order must match the loads in PrepareIcons.
        ''' </summary>
        icoDocumentRun
        icoDocumentDesign
        icoRefresh
        icoProperties
    End Enum

#End Region

#Region " Form Creation/Destruction "

    Public Sub New()
        InitializeComponent()
        PrepareIcons()
    End Sub

    Protected Overridable Sub PrepareIcons()

        ImageList16.Images.Clear()
        ImageList16.ColorDepth = ColorDepth.Depth32Bit
        ImageList16.ImageSize = New Size(16, 16)

        Dim CurAssembly As System.Reflection.Assembly

        Dim ico As Icon
        Dim StrmManifestIcon As IO.Stream

        ''Load Assembly
        CurAssembly = System.Reflection.Assembly.GetExecutingAssembly()
        StrmManifestIcon = CurAssembly.GetManifestResourceStream("Documents.Run.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()

        ' icoDocumentDesign (1) is drawn with the Documents.Window resource.
        StrmManifestIcon = CurAssembly.GetManifestResourceStream("Documents.Window.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()

        ' Refresh (2) and Properties (3) use the same resource names as the other explorer forms.
        StrmManifestIcon = CurAssembly.GetManifestResourceStream("Edit.Refresh.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()

        StrmManifestIcon = CurAssembly.GetManifestResourceStream("Edit.Properties.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()

    End Sub


#End Region

End Class
End Namespace
