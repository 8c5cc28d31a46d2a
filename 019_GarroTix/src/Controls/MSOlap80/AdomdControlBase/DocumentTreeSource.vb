' Backs a document tree control with a 16-pixel icon list and simple display flags. The
' constructor builds the designer components and then loads two embedded icons into ImageList16,
' which it then attaches to TreeViewControl. ShowHeaders triggers a Recalculate only when its
' value changes. The menu and tooltip flags are just stored in base-class fields, and the caption
' lives in the SHTitle text.
Imports GarroTix.Controls.ControlBase
Imports System.Reflection
Imports GarroTix.Common
Namespace Controls.MSOlap80.AdomdControlBase

    Partial Public Class DocumentTreeSource

        Public Sub New()
            MyBase.New()

            InitializeComponent()
            ' PrepareIcons uses ImageList16 and TreeViewControl, so it has to run after
            ' InitializeComponent.
            PrepareIcons()
        End Sub

        Protected Overridable Sub PrepareIcons()
            ' Clearing first keeps repeated calls from stacking duplicate icons, and the folder
            ' icon is always added before the window icon.
            Me.ImageList16.Images.Clear()

            Me.ImageList16.ColorDepth = ColorDepth.Depth32Bit
            Me.ImageList16.ImageSize = New System.Drawing.Size(16, 16)

            Dim aAssembly As Assembly = Assembly.GetExecutingAssembly
            Dim iIcon As Icon

            Dim aStream As System.IO.Stream

            ' The name must match an embedded resource exactly, otherwise
            ' GetManifestResourceStream returns Nothing.
            aStream = aAssembly.GetManifestResourceStream("File.FolderClosed.ico")
            iIcon = New Icon(aStream)

            AlphaImagelist.AddFromImage(iIcon, Me.ImageList16)
            iIcon.Dispose()
            aStream.Dispose()

            aStream = aAssembly.GetManifestResourceStream("Documents.Window.ico")
            iIcon = New Icon(aStream)

            AlphaImagelist.AddFromImage(iIcon, Me.ImageList16)
            iIcon.Dispose()
            aStream.Dispose()

            Me.TreeViewControl.ImageList = Me.ImageList16
        End Sub

        Protected Overridable Sub PreparePopupMenu()

        End Sub
        Protected Overridable Sub InitialiseControlState()

        End Sub

        Public Overridable Property ShowHeaders() As Boolean
            Get
                Return MyBase.mvarShowHeaders
            End Get
            Set(ByVal Value As Boolean)
                ' Only a real change triggers Recalculate, so setting the same value twice causes
                ' no extra relayout.
                If MyBase.mvarShowHeaders <> Value Then
                    MyBase.mvarShowHeaders = Value
                    Me.Recalculate()
                End If
            End Set
        End Property

        Public Overridable Property ShowMenu() As Boolean
            Get
                Return MyBase.mvarShowMenu
            End Get
            Set(ByVal Value As Boolean)
                ' The flag is only stored, and nothing is refreshed when it changes.
                MyBase.mvarShowMenu = Value
            End Set
        End Property


        Public Overridable Property ShowToolTip() As Boolean
            Get
                Return MyBase.mvarShowTooltip
            End Get
            Set(ByVal Value As Boolean)
                MyBase.mvarShowTooltip = Value
            End Set
        End Property


        Public Overridable Property Caption() As String
            Get
                Return Me.SHTitle.Text
            End Get
            Set(ByVal Value As String)
                Me.SHTitle.Text = Value
            End Set
        End Property

    End Class
End Namespace
