' Builds the common base for the context-sensitive viewers. Construction first runs the designer
' layout, then turns headers, tooltips and the menu on, then fills two 16x16, 32-bit image lists
' from icons embedded in the executing assembly. Derived viewers hook in through overridable
' Prepare and Initialise methods, which are empty here; only PrepareHeaderIcons and PrepareIcons
' run during construction, in that order. Three protected flags are the shared state behind
' ShowHeaders, ShowToolTip and ShowMenu, and only a change made through ShowHeaders leads to a
' Recalculate call. Caption stores nothing of its own and goes straight to the SHTitle text.
Imports GarroTix.Common.Tooltips
Imports GarroTix.Common.AlphaImagelist
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.Tree


Namespace Controls.MSOlap80.AdomdControlBase
    ''' <summary>Base class for all Context sensitive source documents viewers.</summary>
    ''' <remarks>Derived classes for Tables, Graphs, D-cubes, Query Expressions</remarks>
    Partial Public Class QueryContextSource

        ''' <summary>
        ''' PrepareHeaderIcons and PrepareIcons are overridable and are called from this
        ''' constructor, so a derived override runs before the derived class's own field
        ''' initialisers and constructor body and must not depend on anything they set up.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

            mvarShowHeaders = True
            ' Like the header flag, these are written to the fields rather than through the
            ' properties, so no Recalculate call happens while the control is still being built;
            ' all three flags start as True.
            mvarShowTooltip = True
            mvarShowMenu = True

            ' Header icons are prepared before the main icons; the base version does nothing, so
            ' headers get icons only when a derived class overrides it.
            PrepareHeaderIcons()
            ' An override that calls MyBase.PrepareIcons first and then adds its own icons keeps
            ' all base icons at the front of the load order, ahead of its additions.
            PrepareIcons()

        End Sub

        ''' <summary>
        ''' Empty hook run from the constructor ahead of PrepareIcons; because it runs during base
        ''' construction, an override sees the derived object before the derived constructor body
        ''' has run.
        ''' </summary>
        Protected Overridable Sub PrepareHeaderIcons()
            ' implementation in derived classes
        End Sub

        ''' <summary>
        ''' Loads icons one by one, by exact manifest resource name, from the assembly this code
        ''' runs in, and hands each to AddFromImage with its target list. ImageList16 receives 36
        ''' toolbar icons: table, OLAP command, graph and drill icons. ImageListTreeView receives 44
        ''' tree icons. Load order is fixed, so inserting or moving an entry shifts the load
        ''' position of every icon after it in that list.
        ''' </summary>
        Protected Overridable Sub PrepareIcons()
            ' Clearing first means running this method again, for example from an override that
            ' calls the base, rebuilds the list instead of appending a second copy of every icon.
            ImageList16.Images.Clear()
            ' Both lists are set to 16x16 pixels and 32-bit colour before any icon is handed over,
            ' so every icon added below is held at that size and depth.
            ImageList16.ColorDepth = ColorDepth.Depth32Bit
            ImageList16.ImageSize = New System.Drawing.Size(16, 16)
            ' The tree list gets the same clear-and-configure treatment, so both lists share one
            ' icon size and colour depth.
            ImageListTreeView.Images.Clear()
            ImageListTreeView.ColorDepth = ColorDepth.Depth32Bit
            ImageListTreeView.ImageSize = New System.Drawing.Size(16, 16)
            '
            Dim thisAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            ' One stream variable and one Icon variable are reused for every resource in turn;
            ' each Icon is replaced by the next New Icon after being disposed.
            Dim imageStream As System.IO.Stream
            Dim thisIcon As Icon

            'TABLE icons for PerspectiveToolbar
            imageStream = thisAssembly.GetManifestResourceStream("Table.Average.ico")
            ' GetManifestResourceStream returns Nothing when no resource carries exactly that
            ' name, and the Icon constructor then fails, so a renamed or absent .ico file stops
            ' the control's construction.
            thisIcon = New Icon(imageStream)
            ' In load order the eleven Table icons take positions 0 to 10 of ImageList16, from
            ' Average first to Sums last.
            AddFromImage(thisIcon, ImageList16)
            ' The Icon is disposed as soon as AddFromImage returns, so nothing after that call may
            ' keep using this Icon object.
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Table.Difference.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Table.Full.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Table.MaxMin.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Table.Normal.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Table.Partial.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Table.PercentInSeries.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Table.PercentInSet.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Table.Rank.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Table.Simple.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Table.Sums.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()

            ' Olap.Exceptions comes twelfth, at position 11. The three OLAP command icons follow
            ' at 12 to 14, and Data.SwapAxes at 15.
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Exceptions.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()

            imageStream = thisAssembly.GetManifestResourceStream("Olap.AddCubeDimension.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.AddRemoveObjects.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Filter.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()

            imageStream = thisAssembly.GetManifestResourceStream("Data.SwapAxes.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()

            'graph icons for PerspectiveToolbar
            imageStream = thisAssembly.GetManifestResourceStream("Olap.GraphType.ico")
            ' The graph section starts with GraphType at position 16, followed by the eleven chart
            ' icons from Bar to Radar at 17 to 27.
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Graphs.Bar.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Graphs.StackedBar.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Graphs.Pie.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Graphs.Area.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Graphs.Line.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Graphs.Bubble.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Graphs.Candle.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Graphs.HiLo.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Graphs.HiLoOpenClose.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Graphs.Polar.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Graphs.Radar.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()

            imageStream = thisAssembly.GetManifestResourceStream("Olap.MeasureSession.ico")
            ' Olap.MeasureSession lands at position 28 here. It is loaded again later into
            ' ImageListTreeView at position 32, so the same picture sits in both lists at
            ' different positions.
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()

            imageStream = thisAssembly.GetManifestResourceStream("Olap.DrillDownLevel.ico")
            ' The seven drill icons fill positions 29 to 35, which makes DrillSetMember the last
            ' of the 36 icons loaded into ImageList16.
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.DrillDownMember.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.DrillDownSet.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.DrillUpLevel.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.DrillUpMember.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.DrillUpSet.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.DrillSetMember.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageList16)
            thisIcon.Dispose()

            imageStream = thisAssembly.GetManifestResourceStream("File.FolderClosed.ico")
            ' From here on, icons go to ImageListTreeView. Folder closed, folder opened and
            ' Edit.New take positions 0 to 2 in load order.
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("File.FolderOpened.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Edit.New.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()

            imageStream = thisAssembly.GetManifestResourceStream("Network.Server.ico")
            ' Server, database and cube follow at positions 3 to 5. The five dimension kinds come
            ' next at 6 to 10 (standard, parent-child, virtual, time, measures), and Hierarchy at
            ' 11.
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Database.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Cube.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.DimensionStandard.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.DimensionParentChild.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.DimensionVirtual.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.DimensionTime.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.DimensionMeasures.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Hierarchy.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.LevelAll.ico")
            ' LevelAll sits at position 12, and Level1 to Level16 at 13 to 28, so LevelN loads at
            ' position N plus 12; for example, Level5 is at 17. The sequence holds sixteen
            ' numbered level icons.
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Level1.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Level2.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Level3.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Level4.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Level5.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Level6.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Level7.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Level8.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Level9.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Level10.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Level11.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Level12.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Level13.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Level14.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Level15.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Level16.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()

            imageStream = thisAssembly.GetManifestResourceStream("Olap.MeasureGroup.ico")
            ' Measure and member icons fill positions 29 to 37, running from MeasureGroup to KPI,
            ' with MeasureSession at 32 and Member at 33.
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Measure.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.MeasureCalculated.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.MeasureSession.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Member.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.MemberCalculated.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.MemberSession.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.MemberFunction.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.KPI.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            '
            imageStream = thisAssembly.GetManifestResourceStream("Olap.MemberCache.ico")
            ' The member cache and the member and named-set definition icons take positions 38 to
            ' 42, each plural collection icon just before its singular entry icon.
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.MemberDefinitions.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.MemberDefinition.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.NamedSetDefinitions.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            imageStream = thisAssembly.GetManifestResourceStream("Olap.NamedSetDefinition.ico")
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()
            '
            imageStream = thisAssembly.GetManifestResourceStream("Olap.Action.ico")
            ' Olap.Action is loaded last, at position 43, which brings ImageListTreeView to 44
            ' icons.
            thisIcon = New Icon(imageStream)
            AddFromImage(thisIcon, ImageListTreeView)
            thisIcon.Dispose()

        End Sub

        ''' <summary>
        ''' Empty in the base class and not called from the shown constructor, so an override takes
        ''' effect only where some code calls it.
        ''' </summary>
        Protected Overridable Sub PreparePopupMenu()
            ' implementation in derived classes
        End Sub

        ''' <summary>
        ''' Another empty hook that the shown constructor does not call; a derived viewer's override
        ''' runs only when something invokes it after construction.
        ''' </summary>
        Protected Overridable Sub InitialiseControlState()
            ' implementation in derived classes
        End Sub

        ''' <summary>Prepare graph icons. Derived classes should add specific icons.</summary>
        Protected Overridable Sub PrepareGraphIcons()
            ' implementation in derived classes
        End Sub

        '-========================================================
        '-
        '-    I N T E R F A C E
        '-
        '-========================================================

        Public Overridable Property ShowHeaders() As Boolean
            Get
                ' Returns the stored flag, which is True from construction until a caller changes
                ' it.
                Return mvarShowHeaders
            End Get
            Set(ByVal Value As Boolean)
                ' Recalculate runs only on a real change, so assigning the current value again
                ' does nothing; writing mvarShowHeaders directly, as the constructor does, skips
                ' Recalculate altogether.
                If mvarShowHeaders <> Value Then
                    mvarShowHeaders = Value
                    ' The same True argument is passed whether headers are being switched on or
                    ' off.
                    Recalculate(True)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Unlike ShowHeaders, setting this flag calls nothing else; the value is stored, even when
        ''' unchanged, and takes effect only where it is next read.
        ''' </summary>
        Public Overridable Property ShowMenu() As Boolean
            Get
                Return mvarShowMenu
            End Get
            Set(ByVal Value As Boolean)
                mvarShowMenu = Value
            End Set
        End Property

        ''' <summary>
        ''' Same plain-store pattern as ShowMenu: there is no change check and no follow-up call, so
        ''' toggling it causes no immediate refresh from this class.
        ''' </summary>
        Public Overridable Property ShowToolTip() As Boolean
            Get
                Return mvarShowTooltip
            End Get
            Set(ByVal Value As Boolean)
                mvarShowTooltip = Value
            End Set
        End Property

        ''' <summary>
        ''' Caption keeps no field of its own. Reading returns whatever SHTitle currently shows, and
        ''' writing replaces that text, so any code that sets SHTitle.Text directly also changes
        ''' Caption.
        ''' </summary>
        Public Overridable Property Caption() As String
            Get
                Return SHTitle.Text
            End Get
            Set(ByVal Value As String)

                SHTitle.Text = Value

            End Set
        End Property


        '-========================================================
        '-
        '-    F I E L D S
        '-
        '-========================================================

        Protected mvarShowHeaders As Boolean
        ''' <summary>
        ''' The flags are protected so derived viewers can read and set them. Assigning them
        ''' directly bypasses the property setters, which for mvarShowHeaders means no Recalculate
        ''' call.
        ''' </summary>
        Protected mvarShowTooltip As Boolean
        Protected mvarShowMenu As Boolean


    End Class

End Namespace
