' Sets up a form whose 16 pixel image list is filled with embedded icons for dimensions, measures,
' named sets and member properties. The constructor runs the designer setup first and then
' PrepareIcons. PrepareIcons clears the list and adds five icons in the order IconIndex names
' them, so each enum value is the position of its image.
Namespace Forms.MSOlap80.AdomdControlBase
Public Class FormDCResultsSource

#Region " Static Section "

#End Region

#Region " Private Section "

#End Region

#Region " Public Section "

#End Region

#Region " Public Interface "
    Public Sub New()

        ' This call is required by the Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.PrepareIcons()
    End Sub

#End Region

#Region " Protected Enums "

    ''' <summary>
    ''' Values 0 to 4 match the load order in PrepareIcons; for example, NamedSets = 3 selects the
    ''' fourth image added, NamedSet.ico.
    ''' </summary>
    Protected Enum IconIndex
        StandardDimensions
        TimeDimensions
        Measures
        NamedSets
        MemberProperties
    End Enum

#End Region

#Region " Protected Section "

    Protected Overridable Sub PrepareIcons()
        Dim _assembly As System.Reflection.Assembly
        Dim _icon As System.Drawing.Icon
        Dim _stream As System.IO.Stream

        ' Cleared first so that a repeated call rebuilds the list instead of appending to it.
        Me.ImageList16.Images.Clear()
        Me.ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
        _assembly = System.Reflection.Assembly.GetExecutingAssembly()

        ' If this name is not embedded, GetManifestResourceStream returns Nothing and the Icon
        ' constructor fails. Inserting or reordering a block shifts every later image index, so
        ' IconIndex must be changed to match.
        _stream = _assembly.GetManifestResourceStream("Olap.DimensionStandard.ico")
        _icon = New System.Drawing.Icon(_stream)
        GarroTix.Common.AlphaImagelist.AddFromImage(_icon, Me.ImageList16)
        _icon.Dispose()
        _stream.Dispose()

        _stream = _assembly.GetManifestResourceStream("Olap.DimensionTime.ico")
        _icon = New System.Drawing.Icon(_stream)
        GarroTix.Common.AlphaImagelist.AddFromImage(_icon, Me.ImageList16)
        _icon.Dispose()
        _stream.Dispose()

        _stream = _assembly.GetManifestResourceStream("Olap.DimensionMeasures.ico")
        _icon = New System.Drawing.Icon(_stream)
        GarroTix.Common.AlphaImagelist.AddFromImage(_icon, Me.ImageList16)
        _icon.Dispose()
        _stream.Dispose()

        _stream = _assembly.GetManifestResourceStream("Olap.NamedSet.ico")
        _icon = New System.Drawing.Icon(_stream)
        GarroTix.Common.AlphaImagelist.AddFromImage(_icon, Me.ImageList16)
        _icon.Dispose()
        _stream.Dispose()

        _stream = _assembly.GetManifestResourceStream("Edit.Properties.ico")
        _icon = New System.Drawing.Icon(_stream)
        GarroTix.Common.AlphaImagelist.AddFromImage(_icon, Me.ImageList16)
        _icon.Dispose()
        _stream.Dispose()

    End Sub

#End Region

End Class
End Namespace
