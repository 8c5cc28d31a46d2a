' Fills a list-view control with a fixed set of matrix layout icons and keeps its single visible
' column as wide as the list. The constructor builds the designer components first and then calls
' PrepareIcons, which loads nine embedded icons into ImageList16 and attaches it as the list's
' small image list. Recalculate re-applies the header setting and column width; the ShowHeaders
' setter calls it when the flag changes. The menu and tooltip flags are only stored, and Caption
' reads and writes the SHTitle text.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows.Forms.TreeView
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Imports GarroTix.Common.AlphaImageList


Namespace Controls.MSOlap80.AdomdControlBase
#Region "DocumentTemplateSource Class"

    Public Class DocumentTemplateSource
        Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderListView

        ''' <summary>
        ''' Each value is the position of its icon in ImageList16, so it holds only while
        ''' PrepareIcons adds the icons in this same order, e.g. Matrix2x2 = 7 is the eighth icon
        ''' added.
        ''' </summary>
        Protected Enum IconIndex
            Matrix1Hx2V = 0
            Matrix1x1H = 1
            Matrix1x1V = 2
            Matrix1x2V = 3
            Matrix1x3 = 4
            Matrix2Hx1V = 5
            Matrix2Vx1 = 6
            Matrix2x2 = 7
            Matrix3x1 = 8
        End Enum

        Sub New()
            MyBase.New()
            'Initialise all components
            InitializeComponent()
            'Prepare Icons
            Me.PrepareIcons()
        End Sub


        ''' <summary>
        ''' The base call gets the stored mvarShowHeaders value, not the MyShowHeaders argument, so
        ''' the ShowHeaders property decides whether headers are shown.
        ''' </summary>
        Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
            MyBase.Recalculate(mvarShowHeaders)
            ' With no columns, Item(0) would throw, so the width is only set once a column exists.
            ' After that the first column spans the full list width, e.g. 300 pixels for a list
            ' 300 pixels wide.
            If Me.ListViewControl IsNot Nothing AndAlso Me.ListViewControl.Columns.Count > 0 Then
                Me.ListViewControl.Columns.Item(0).Width = Me.ListViewControl.Width
            End If
        End Sub

#Region "Sub routines"
        Protected Overridable Sub PrepareIcons()
            ' Clearing first means a second call rebuilds the list instead of appending nine more
            ' images, which would shift every IconIndex position.
            Me.ImageList16.Images.Clear()
            ' A 32-bit depth is set before any image is added, so the icons keep their alpha
            ' channel at 16 by 16 pixels.
            Me.ImageList16.ColorDepth = ColorDepth.Depth32Bit
            Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)
            Dim sourceIcon As Icon
            Dim iconStream As IO.Stream
            Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            ' Each block follows one pattern: open the resource stream, build an Icon, add it,
            ' then dispose both. A missing resource name returns Nothing from
            ' GetManifestResourceStream, and the Icon constructor then throws, which stops the
            ' whole method.
            iconStream = assembly.GetManifestResourceStream("MultiDocument.Matrix1Hx2V.ico")
            sourceIcon = New Icon(iconStream)
            GarroTix.Common.AlphaImagelist.AddFromImage(sourceIcon, Me.ImageList16)
            sourceIcon.Dispose()
            iconStream.Dispose()
            iconStream = assembly.GetManifestResourceStream("MultiDocument.Matrix1x1H.ico")
            sourceIcon = New Icon(iconStream)
            GarroTix.Common.AlphaImagelist.AddFromImage(sourceIcon, Me.ImageList16)
            sourceIcon.Dispose()
            iconStream.Dispose()
            iconStream = assembly.GetManifestResourceStream("MultiDocument.Matrix1x1V.ico")
            sourceIcon = New Icon(iconStream)
            GarroTix.Common.AlphaImagelist.AddFromImage(sourceIcon, Me.ImageList16)
            sourceIcon.Dispose()
            iconStream.Dispose()
            iconStream = assembly.GetManifestResourceStream("MultiDocument.Matrix1x2V.ico")
            sourceIcon = New Icon(iconStream)
            GarroTix.Common.AlphaImagelist.AddFromImage(sourceIcon, Me.ImageList16)
            sourceIcon.Dispose()
            iconStream.Dispose()
            iconStream = assembly.GetManifestResourceStream("MultiDocument.Matrix1x3.ico")
            sourceIcon = New Icon(iconStream)
            GarroTix.Common.AlphaImagelist.AddFromImage(sourceIcon, Me.ImageList16)
            sourceIcon.Dispose()
            iconStream.Dispose()
            iconStream = assembly.GetManifestResourceStream("MultiDocument.Matrix2Hx1V.ico")
            sourceIcon = New Icon(iconStream)
            GarroTix.Common.AlphaImagelist.AddFromImage(sourceIcon, Me.ImageList16)
            sourceIcon.Dispose()
            iconStream.Dispose()
            iconStream = assembly.GetManifestResourceStream("MultiDocument.Matrix2Vx1.ico")
            sourceIcon = New Icon(iconStream)
            GarroTix.Common.AlphaImagelist.AddFromImage(sourceIcon, Me.ImageList16)
            sourceIcon.Dispose()
            iconStream.Dispose()
            iconStream = assembly.GetManifestResourceStream("MultiDocument.Matrix2x2.ico")
            sourceIcon = New Icon(iconStream)
            GarroTix.Common.AlphaImagelist.AddFromImage(sourceIcon, Me.ImageList16)
            sourceIcon.Dispose()
            iconStream.Dispose()
            iconStream = assembly.GetManifestResourceStream("MultiDocument.Matrix3x1.ico")
            sourceIcon = New Icon(iconStream)
            GarroTix.Common.AlphaImagelist.AddFromImage(sourceIcon, Me.ImageList16)
            sourceIcon.Dispose()
            iconStream.Dispose()

            ' The list uses the image list only after all nine icons are in place, so any item
            ' given an IconIndex value shows its matching image.
            Me.ListViewControl.SmallImageList = Me.ImageList16
        End Sub

        Protected Overridable Sub PreparePopupMenu()
        End Sub

        ''' <summary>Initialises the overall <see cref="System.Windows.Forms.Control"/> state</summary>
        Protected Overridable Sub InitialiseControlState()

        End Sub

#End Region

#Region "Properties"
        Public Overridable Property ShowHeaders() As Boolean
            ''' <summary>Indicates whether to show column headers in the <see cref="ListView"/> container</summary>
            Get
                Return Me.mvarShowHeaders
            End Get
            Set(ByVal Value As Boolean)
                ' Recalculate runs only when the value actually changes, so setting the same value
                ' again does not redo the layout.
                If Me.mvarShowHeaders <> Value Then
                    Me.mvarShowHeaders = Value
                    Me.Recalculate()
                End If
            End Set
        End Property


        Public Overridable Property ShowMenu() As Boolean
            ''' <summary>Show Context Menu</summary>
            Get
                Return Me.mvarShowMenu
            End Get
            Set(ByVal Value As Boolean)
                Me.mvarShowMenu = Value
            End Set
        End Property

        Public Overridable Property ShowToolTip() As Boolean
            ''' <summary>Show Tool Tip</summary>
            Get
                Return Me.mvarShowTooltip
            End Get
            Set(ByVal Value As Boolean)
                Me.mvarShowTooltip = Value
            End Set
        End Property

        ''' <summary>
        ''' The caption is not kept in a field. It lives only in SHTitle's text, so it always
        ''' matches what the title shows.
        ''' </summary>
        Public Overridable Property Caption() As String
            ''' <summary>The caption associated with the DockableForm</summary>
            Get
                Return Me.SHTitle.Text
            End Get
            Set(ByVal Value As String)
                Me.SHTitle.Text = Value
            End Set
        End Property

#End Region

    End Class

#End Region

End Namespace
