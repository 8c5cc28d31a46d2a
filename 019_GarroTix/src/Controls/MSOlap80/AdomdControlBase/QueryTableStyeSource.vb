' Defines a user control whose 16-pixel image list is filled from two embedded icon resources,
' with IconIndex naming each image's position.
Namespace Controls.MSOlap80.AdomdControlBase
Public Class QueryTableStyeSource
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub
    Protected Overridable Sub PrepareIcons()
        Dim objImageList As Windows.Forms.ImageList = Me.ImageList16
        ' Clearing first keeps the positions matching IconIndex if the method runs again.
        objImageList.Images.Clear()
        ' Depth and size are set before any image is added, so every icon enters the list in that
        ' format.
        objImageList.ColorDepth = ColorDepth.Depth32Bit
        objImageList.ImageSize = New Size(16, 16)

        Dim objAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim objStream As IO.Stream
        Dim objIcon As Icon

        objStream = objAssembly.GetManifestResourceStream("File.FolderClosed.ico")
        objIcon = New Icon(objStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(objIcon, objImageList)
        objIcon.Dispose()
        objStream.Dispose()

        objStream = objAssembly.GetManifestResourceStream("Edit.Properties.ico")
        objIcon = New Icon(objStream)
        GarroTix.Common.AlphaImagelist.AddFromImage(objIcon, objImageList)
        objIcon.Dispose()
        objStream.Dispose()

    End Sub

    ''' <summary>
    ''' The values follow the order in which PrepareIcons adds the icons, so reordering either one
    ''' breaks the lookup.
    ''' </summary>
    Protected Enum IconIndex
        FolderClosed = 0
        Properties = 1
    End Enum


End Class
End Namespace
