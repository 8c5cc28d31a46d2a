' Base form for a function explorer. Its constructor fills ImageList16 with five 16-pixel, 32-bit
' icons from embedded resources, in the same order as IconIndex, so each enum value is its image's
' index. PrepareIcons is overridable, so a derived form can replace the set.
Imports GarroTix.Common.AlphaImagelist

Namespace Forms.MSOlap80.AdomdControlBase
Public Class FormDCFunctionExplorer

#Region " Enums And Variables "

    'Icons Index
    Public Enum IconIndex
        ''' <summary>
        ''' Values 0 to 4 are positions in ImageList16; reordering them without reordering the loads
        ''' in PrepareIcons mismatches the icons.
        ''' </summary>
        icoFolderClosed
        icoFolderOpened
        icoFunction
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
        ' Each load builds an Icon from the resource stream, adds it, then disposes the Icon. A
        ' missing resource name throws.
        StrmManifestIcon = CurAssembly.GetManifestResourceStream("File.FolderClosed.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()

        StrmManifestIcon = CurAssembly.GetManifestResourceStream("File.FolderOpened.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()

        StrmManifestIcon = CurAssembly.GetManifestResourceStream("Data.Function.ico")
        ico = New Icon(StrmManifestIcon)
        AddFromImage(ico, ImageList16)
        ico.Dispose()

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
