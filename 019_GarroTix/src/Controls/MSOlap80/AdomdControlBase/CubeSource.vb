' A header-and-tree control that, when constructed, loads icons embedded in the executing assembly
' into two image lists. The first list supplies the server, database and cube header images, and
' the second is attached to the tree view. The IconIndex values mirror the order in which
' PrepareIcons adds its icons, so the two must change together. ShowHeaders rebuilds the layout
' through Recalculate. ShowToolTip follows the hosting form when that form derives directly from
' MainFormBase. PropertyHandler gives a callback signature that carries the sender, a Property
' value and a data object by reference.
Option Explicit On
Option Strict On
Option Infer On

Imports GarroTix.Forms.MSOlap80.AdomdControlBase
Imports GarroTix.Common

Namespace Controls.MSOlap80.AdomdControlBase

    Public Class CubeSource
        Inherits BaseHeaderTree

#Region "Code for form"

#Region "Form lifetime tasks"

        ''' <summary>
        ''' PrepareHeaderIcons and PrepareIcons fill ImageListHeader, ImageList16 and the header
        ''' items, so they are called only after InitializeComponent.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call
            ' Icons, images and bitmaps.
            PrepareHeaderIcons()
            PrepareIcons()
        End Sub

#End Region

#Region "Custom Icon Extraction from Resources"
        ''' <summary>
        ''' Clears ImageListHeader and sets 32-bit depth at 16x16 before adding anything, so
        ''' repeated calls start empty. Indexes 0, 1 and 2 then match the Server, Database and Cube
        ''' loads in that order. A subclass overriding this must keep the assignments at the end
        ''' consistent with its own load order.
        ''' </summary>
        Protected Overridable Sub PrepareHeaderIcons()
            Dim MyAssembly As Reflection.Assembly
            Dim MyIcon As Icon
            Dim MyStream As IO.Stream

            ImageListHeader.Images.Clear()
            ImageListHeader.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
            ImageListHeader.ImageSize = New System.Drawing.Size(16, 16)

            ' Retrieve the Current Assembly.
            MyAssembly = Reflection.Assembly.GetExecutingAssembly()

            ' --==-- Put here all Icons --==--

            'Server
            MyStream = MyAssembly.GetManifestResourceStream("Network.Server.ico")
            ' If a resource name is not found, GetManifestResourceStream returns Nothing and the
            ' Icon constructor throws, which aborts construction of the whole control.
            MyIcon = New Icon(MyStream)
            AlphaImagelist.AddFromImage(MyIcon, ImageListHeader)
            MyIcon.Dispose()

            'Database
            MyStream = MyAssembly.GetManifestResourceStream("Olap.Database.ico")
            MyIcon = New Icon(MyStream)
            AlphaImagelist.AddFromImage(MyIcon, ImageListHeader)
            MyIcon.Dispose()

            'Cube
            MyStream = MyAssembly.GetManifestResourceStream("Olap.Cube.ico")
            MyIcon = New Icon(MyStream)
            AlphaImagelist.AddFromImage(MyIcon, ImageListHeader)
            MyIcon.Dispose()

            ' Add to Header
            SHServer.Image = ImageListHeader.Images(0)
            ' Index 1 is the database icon only because it was the second one added above;
            ' reordering the loads swaps these header images.
            SHDatabase.Image = ImageListHeader.Images(1)
            SHCube.Image = ImageListHeader.Images(2)

        End Sub

        ''' <summary>
        ''' Same pattern as the header icons, but for the tree. Eight icons are added in a fixed
        ''' order, and each position is the matching IconIndex value: the cube is the fifth load, so
        ''' icoCube = 4. The list is then assigned to TreeViewControl so nodes can pick images by
        ''' those indexes.
        ''' </summary>
        Protected Overridable Sub PrepareIcons()
            Dim MyAssembly As Reflection.Assembly
            Dim MyIcon As Icon
            Dim MyStream As IO.Stream

            ImageList16.Images.Clear()
            ImageList16.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
            ImageList16.ImageSize = New System.Drawing.Size(16, 16)


            ' Retrieve the Current Assembly.
            MyAssembly = Reflection.Assembly.GetExecutingAssembly()


            ' --==-- Put here all Icons --==--

            'File Folder Closed
            MyStream = MyAssembly.GetManifestResourceStream("File.FolderClosed.ico")
            MyIcon = New Icon(MyStream)
            AlphaImagelist.AddFromImage(MyIcon, ImageList16)
            MyIcon.Dispose()

            'File Folder Opend
            MyStream = MyAssembly.GetManifestResourceStream("File.FolderOpened.ico")
            MyIcon = New Icon(MyStream)
            AlphaImagelist.AddFromImage(MyIcon, ImageList16)
            MyIcon.Dispose()

            'Server
            MyStream = MyAssembly.GetManifestResourceStream("Network.Server.ico")
            MyIcon = New Icon(MyStream)
            AlphaImagelist.AddFromImage(MyIcon, ImageList16)
            MyIcon.Dispose()

            'Database
            MyStream = MyAssembly.GetManifestResourceStream("Olap.Database.ico")
            MyIcon = New Icon(MyStream)
            AlphaImagelist.AddFromImage(MyIcon, ImageList16)
            MyIcon.Dispose()

            'Cube
            MyStream = MyAssembly.GetManifestResourceStream("Olap.Cube.ico")
            MyIcon = New Icon(MyStream)
            AlphaImagelist.AddFromImage(MyIcon, ImageList16)
            MyIcon.Dispose()

            'Properties
            MyStream = MyAssembly.GetManifestResourceStream("Edit.Properties.ico")
            MyIcon = New Icon(MyStream)
            AlphaImagelist.AddFromImage(MyIcon, ImageList16)
            MyIcon.Dispose()

            'Refresh
            MyStream = MyAssembly.GetManifestResourceStream("Edit.Refresh.ico")
            MyIcon = New Icon(MyStream)
            AlphaImagelist.AddFromImage(MyIcon, ImageList16)
            MyIcon.Dispose()

            'Perspective
            MyStream = MyAssembly.GetManifestResourceStream("Olap.Perspective.ico")
            MyIcon = New Icon(MyStream)
            AlphaImagelist.AddFromImage(MyIcon, ImageList16)
            MyIcon.Dispose()

            ' Add to nTree
            TreeViewControl.ImageList = ImageList16

        End Sub

#End Region

#Region "EXPORTED members Interface"


#Region "Properties"
        Public Overridable Property ShowHeaders() As Boolean
            Get
                Return mvarShowHeaders
            End Get
            Set(ByVal Value As Boolean)
                ' Setting the current value returns early, so Recalculate(True) runs only on a
                ' real change.
                If mvarShowHeaders = Value Then Exit Property
                mvarShowHeaders = Value
                Recalculate(True)
            End Set
        End Property


        Public Overridable Property ShowMenu() As Boolean
            Get
                Return mvarShowMenu
            End Get
            Set(ByVal Value As Boolean)
                ' Only stores the flag; nothing in this class reads it.
                mvarShowMenu = Value
            End Set
        End Property

        ''' <summary>
        ''' When the top-level control's immediate base type is exactly MainFormBase, the form's
        ''' ShowToolTip overwrites the stored field on every read, so a value set here does not
        ''' last. A form derived further from MainFormBase, or no top-level control, leaves the
        ''' stored value in effect.
        ''' </summary>
        Public Overridable Property ShowToolTip() As Boolean
            Get
                If Not Me.TopLevelControl Is Nothing Then
                    If Me.TopLevelControl.GetType.BaseType Is GetType(MainFormBase) Then
                        mvarShowTooltip = CType(Me.TopLevelControl, MainFormBase).ShowToolTip
                    End If
                End If
                Return mvarShowTooltip
            End Get
            Set(ByVal Value As Boolean)
                mvarShowTooltip = Value
            End Set
        End Property

#End Region

#End Region
#End Region

        ''' <summary>
        ''' Positions in ImageList16, valid only while PrepareIcons adds its icons in exactly this
        ''' order.
        ''' </summary>
        Public Enum IconIndex As Integer
            icoFolderClosed = 0
            icoFolderOpend = 1
            icoServer = 2
            icoDatabase = 3
            icoCube = 4
            icoProperties = 5
            icoRefresh = 6
            icoPerspective = 7
        End Enum

        ''' <summary>
        ''' NoSelection is 0, so an unassigned variable of this enum reads as NoSelection.
        ''' </summary>
        Public Enum [Property] As Integer
            NoSelection = 0
            ServersSelected = 1
            ServerSelected = 2
            DatabaseSelected = 3
            DatabasesSelected = 4
            CubesSelected = 5
            CubeSelected = 6
        End Enum

        ''' <summary>
        ''' Sender and data are ByRef, so a handler can replace the caller's references, not just
        ''' modify the objects.
        ''' </summary>
        Public Delegate Sub PropertyHandler(ByRef MySender As CubeSource, ByVal MyProperty As [Property], ByRef MyData As Object)

    End Class

End Namespace
