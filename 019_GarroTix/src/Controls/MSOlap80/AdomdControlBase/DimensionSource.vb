Namespace Controls.MSOlap80.AdomdControlBase

''' <summary>
''' A tree panel topped by three stacked headers for the server, the database and the cube. The
''' tree-building routines below do nothing in this class; a derived control gives them behaviour by
''' overriding them.
''' </summary>
Public Class DimensionSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseHeaderTreeView

    '''<summary>The dummy node's caption</summary>
    Protected Const DUMMY_NODE_CAPTION As String = "_Dummy_node_"
    '''<summary>Private variable to hold the <see cref="DisplayMode" /> property</summary>
    Protected mvarDisplayMode As DisplayModeEnum
    '''<summary>Private variable to hold the <see cref="DisplayDepth" /> property</summary>
    Protected mvarDisplayDepth As DisplayDepthEnum
    '''<summary>Private variable to hold the <see cref="IncludeHierarchyCache" /> property</summary>
    Protected mvarIncludeHierarchyCache As Boolean
    '''<summary>Indicates whether to include Hierarchy member definitions (for CalculatedMember object)</summary>
    '''<remarks>When TRUE, associates a Hierarchy's member definition as a tooltip</remarks>
    Protected mvarIncludeHierarchyMemberDefinitions As Boolean
    '''<summary>Indicates whether to include Hierarchy set definitions (for Named Sets)</summary>
    '''<remarks>When TRUE, associates a Hierarchy's set definition as a tooltip</remarks>
    Protected mvarIncludeHierarchySetDefinitions As Boolean

    '''<summary>Constructor</summary>
    Public Sub New()
        ' InitializeComponent must follow MyBase.New, because it positions the inherited
        ' TreeViewControl and fills the inherited SuperHeaders collection. It adds the headers in
        ' the order server, database, cube, at y = 0, 22 and 44, each 21 high, so the tree starts
        ' at y = 66. Indents of 3, 20 and 40 step each header in under the one above.
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.mvarIncludeHierarchyCache = True
        ' Member and set definitions start off, so hierarchy tooltips carry no definitions until a
        ' caller turns them on. mvarDisplayMode and mvarDisplayDepth are never set here and keep
        ' their zero defaults, All and Dimensions.
        Me.mvarIncludeHierarchyMemberDefinitions = False
        Me.mvarIncludeHierarchySetDefinitions = False
    End Sub

    ''' <summary>
    ''' Explicit values rise with depth, so a deeper setting always has a larger number.
    ''' </summary>
    Public Enum DisplayDepthEnum
        Dimensions = 0
        Levels = 1
        Members = 2
        ' The other names the callers use for the same depths.
        StandardDepth = Dimensions
        Level = Levels
        All = Members
        MemberTree = Members
    End Enum

    ''' <summary>
    ''' All is 0, so an unset display mode means All.
    ''' </summary>
    Public Enum DisplayModeEnum
        All = 0
        Standard = 1
        Time = 2
        Measures = 3
        NamedSets = 4
        KPIs = 5
        ' The mode in which the ABC analysis browser's double-click adds the item.
        OlapDatasource = 6
        ' The other names the callers use for the same modes.
        StandardDimension = Standard
        Dimension = Standard
        TimeDimension = Time
        DisplayTimeDimension = Time
        MeasureDimension = Measures
        DimensionDisplayMode_Measures = Measures
        NamedSetDimension = NamedSets
        NamedSet = NamedSets
        DimensionDisplayMode_NamedSets = NamedSets
        KpiDimension = KPIs
        DimensionDisplayMode_KPIs = KPIs
        ' The cube view browses the whole object model.
        ObjectModel = All
        ' The query designer's names for the modes of its tabs. Where its tests name two
        ' modes together, they are its standard and time tabs, which both show hierarchies with
        ' their member and set definitions; the measure items are the measures tab's.
        MeasureSelector = Measures
        MeasuresAndCalculatedMembers = Measures
        MeasuresOnly = Standard
        CalculatedMembersOnly = Time
        Metadata = NamedSets
        ComboDimension = Measures
        ComboKPI = KPIs
        ComboUDM = Time
        Dimension_Master = Standard
        Dimension_Viewer = Time
        NamedSet_Viewer = NamedSets
        Measure_Viewer = Measures
        Kpi_Viewer = KPIs
        DimensionDisplayMode_AutoLayout = Standard
        DimensionDisplayMode_ExtendedView = Time
        ' The member picker's tree of the standard dimensions.
        DisplayMemberTree = Standard
        ' Modes of the query designer's selectors with no meaning above.
        Ordinal = 23
    End Enum

#Region "Sub routines"
 
    ''' <summary>Prepares the <see cref="System.Windows.Forms.ContextMenu"/> values</summary>
    Public Overridable Sub PreparePopupMenu()

    End Sub

    ''' <summary>Initialises the overall <see cref="System.Windows.Forms.Control"/> state</summary>
    Public Overridable Sub InitialiseControlState()

    End Sub

    ''' <summary>Adds all available <see cref="AdomdObjects.Dimension"/> objects associated with the specified <see cref="AdomdObjects.Cube"/> object as child Nodes of the specified Node</summary>
    ''' <param name="CubeNode">Indicates the Cube Node for which to find the available Dimensions</param>
    Protected Overridable Sub AddDimensions( ByVal CubeNode As VisibilitySupportedNode )

    End Sub

    ''' <summary>Adds all available <see cref="AdomdObjects.Hierarchy" /> objects associated with the specified <see cref="AdomdObjects.Dimension"/> object supplied as as a child Node of the specified Dimension Node</summary>
    ''' <param name="DimensionNode">Indicates the Dimension Node that should house all Hierarchy Nodes encountered during this enumeration</param>
    Protected Overridable Sub AddHierarchyGroups( ByVal DimensionNode As System.Windows.Forms.TreeNode )

    End Sub

    ''' <summary>Adds all available <see cref="AdomdObjects.Hierarchy" /> objects associated with the specified <see cref="AdomdObjects.Dimension"/> object supplied as as a child Node of the specified Dimension Node</summary>
    ''' <param name="DimensionNode">Indicates the Dimension Node that should house all Hierarchy Nodes encountered during this enumeration</param>
    Protected Overridable Sub AddHierarchies( ByVal DimensionNode As System.Windows.Forms.TreeNode )

    End Sub

    ''' <summary>Adds all available <see cref="AdomdObjects.Level" /> objects associated with the specified <see cref="AdomdObjects.Dimension"/> or <see cref="AdomdObjects.Hierarchy"/> object supplied as as a child Node of the specified Dimension Node</summary>
    ''' <param name="ParentNode">Indicates the Parent (Dimension or Hierarchy) Node that should house all Level Nodes encountered during this enumeration</param>
    Protected Overridable Sub AddLevels( ByVal ParentNode As System.Windows.Forms.TreeNode )

    End Sub

    ''' <summary>Adds all available <see cref="AdomdObjects.Member" /> objects associated with the specified <see cref="AdomdObjects.Level"/> object supplied as as a child Node of the specified ParentNode object (Dimension, Hierarchy or Level)</summary>
    ''' <param name="ParentNode">Indicates the Parent (Dimension, Hierarchy or Level) Node that should house all encountered Member Nodes</param>
    Protected Overridable Sub AddMembers( ByVal ParentNode As System.Windows.Forms.TreeNode )

    End Sub

    ''' <summary>Adds all cache-enabled <see cref="AdomdObjects.Member" /> objects associated with the specified <see cref="AdomdObjects.Level"/> object supplied as as a child Node of the specified ParentNode object (Dimension, Hierarchy or Level)</summary>
    ''' <param name="ParentNode">Indicates the Parent (Dimension, Hierarchy or Level) Node that should house all encountered Member Nodes</param>
    Protected Overridable Sub AddCachedMembers( ByVal ParentNode As System.Windows.Forms.TreeNode )

    End Sub

    ''' <summary>Adds all locally-defined <see cref="AdomdObjects.Member" /> objects associated with the specified <see cref="AdomdObjects.Hierarchy"/> object supplied as as a child Node of the specified ParentNode object (Dimension or Hierarchy)</summary>
    ''' <param name="ParentNode">Indicates the Parent (Dimension or Hierarchy) Node that should house all encountered Member Nodes</param>
    Protected Overridable Sub AddLocalCalculatedMembers( ByVal ParentNode As System.Windows.Forms.TreeNode )

    End Sub


    ''' <summary>Adds all available <see cref="AdomdObjects.Member" /> objects associated with the specified <see cref="AdomdObjects.Level"/> object supplied as as a child Node of the specified ParentNode object (Dimension, Hierarchy or Level)</summary>
    ''' <param name="ParentNode">Indicates the Parent (Dimension, Hierarchy or Level) Node that should house all a Measure's child Member Nodes</param>
    Protected Overridable Sub AddLocalCalculatedMemberGroups( ByVal ParentNode As System.Windows.Forms.TreeNode )

    End Sub

    ''' <summary>Adds all available <see cref="AdomdObjects.Member" /> objects associated with the specified <see cref="AdomdObjects.Level"/> object supplied as as a child Node of the specified ParentNode object (Dimension, Hierarchy or Level)</summary>
    ''' <param name="ParentNode">Indicates the Parent (Dimension, Hierarchy or Level) Node that should house all a Measure's child Member Nodes</param>
    Protected Overridable Sub AddLocalCalculatedSets( ByVal ParentNode As System.Windows.Forms.TreeNode )

    End Sub

    ''' <summary>Adds all available <see cref="AdomdObjects.Member" /> objects associated with the specified <see cref="AdomdObjects.Level"/> object supplied as as a child Node of the specified ParentNode object (Dimension, Hierarchy or Level)</summary>
    ''' <param name="ParentNode">Indicates the Parent (Dimension, Hierarchy or Level) Node that should house all a Measure's child Member Nodes</param>
    Protected Overridable Sub AddLocalCalculatedSetGroups( ByVal ParentNode As System.Windows.Forms.TreeNode )

    End Sub

    ''' <summary>Adds all available <see cref="AdomdObjects.Member" /> objects associated with the specified <see cref="AdomdObjects.Level"/> object supplied as as a child Node of the specified ParentNode object (Dimension, Hierarchy or Level)</summary>
    ''' <param name="ParentNode">Indicates the Parent (Dimension, Hierarchy or Level) Node that should house all a Measure's child Member Nodes</param>
    Protected Overridable Sub AddNamedSetGroups( ByVal ParentNode As System.Windows.Forms.TreeNode )

    End Sub

    ''' <summary>Adds all available <see cref="AdomdObjects.Member" /> objects associated with the specified <see cref="AdomdObjects.Level"/> object supplied as as a child Node of the specified ParentNode object (Dimension, Hierarchy or Level)</summary>
    ''' <param name="ParentNode">Indicates the Parent (Dimension, Hierarchy or Level) Node that should house all a Measure's child Member Nodes</param>
    Protected Overridable Sub AddNamedSets( ByVal ParentNode As System.Windows.Forms.TreeNode )

    End Sub

    ''' <summary>Adds all available <see cref="AdomdObjects.MeasureGroup" /> objects associated with the specified <see cref="AdomdObjects.Cube"/> object supplied as as a child Node of the specified Node</summary>
    ''' <param name="ParentNode">Indicates the Cube Node for which to find the available MeasureGroups</param>
    Protected Overridable Sub AddMeasureGroups( ByVal ParentNode As VisibilitySupportedNode )

    End Sub

    ''' <summary>Adds all available <see cref="AdomdObjects.Measure" /> objects associated with the specified <see cref="AdomdObjects.Cube"/> object supplied as as a child Node of the specified Node</summary>
    ''' <param name="ParentNode">Indicates the Node for which to find the available measures</param>
    Protected Overridable Sub AddMeasures( ByVal ParentNode As VisibilitySupportedNode )

    End Sub


    ''' <summary>Adds all available <see cref="AdomdObjects.Property" /> objects associated with the specified <see cref="AdomdObjects.Level"/> object supplied as as a child Node of the specified ParentNode object (Dimension, Hierarchy or Level)</summary>
    ''' <param name="ParentNode">Indicates the Parent (Dimension, Hierarchy or Level) Node that should house all encountered Property Nodes</param>
    Protected Overridable Sub AddLevelProperties( ByVal ParentNode As System.Windows.Forms.TreeNode )

    End Sub

    ''' <summary>Adds all available <see cref="AdomdObjects.Property" /> objects associated with the specified <see cref="AdomdObjects.Member"/> object supplied as as a child Node of the specified ParentNode object (Dimension, Hierarchy or Level)</summary>
    ''' <param name="ParentNode">Indicates the Parent (Dimension, Hierarchy or Level) Node that should house all encountered Property Nodes</param>
    Protected Overridable Sub AddMemberProperties( ByVal ParentNode As System.Windows.Forms.TreeNode )

    End Sub

    ''' <summary>Finds all child Members of the specified Node and adds them as a child member of the same Node</summary>
    ''' <param name="ParentNode">The Node for which to find the available members and add them to</param>
    Protected Overridable Sub FindMembers(ByVal ParentNode As System.Windows.Forms.TreeNode)

    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' mvarShowHeaders belongs to the base class. Recalculate runs only on a real change, so
    ''' assigning the current value does no layout work.
    ''' </summary>
    Public Overridable Property ShowHeaders() As Boolean
        ''' <summary>Indicates whether to show column headers in the <see cref="ListView"/> container</summary>
        Get
            Return Me.mvarShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            If Me.mvarShowHeaders <> Value Then
                Me.mvarShowHeaders = Value
                Me.Recalculate()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Only stores the flag; nothing in this class reacts to it.
    ''' </summary>
    Public Overridable Property ShowMenu() As Boolean
        ''' <summary>Show Context Menu</summary>
        Get
            Return Me.mvarShowMenu
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarShowMenu = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter may overwrite the stored value, so a read can return something other than what
    ''' was last set.
    ''' </summary>
    Public Overridable Property ShowToolTip() As Boolean
        ''' <summary>Show Tool Tip</summary>
        Get
            ' With no top-level control yet, such as before the panel is placed on a form, the
            ' stored value is returned as set.
            If Not Me.TopLevelControl Is Nothing Then
                ' The match is on the form's direct base type only. A form derived from a subclass
                ' of MainFormBase, or MainFormBase itself, does not match and keeps the local
                ' value.
                If Me.TopLevelControl.GetType().BaseType Is GetType(GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase) Then
                    ' The main form's setting replaces the local value, so while hosted in such a
                    ' form a value set here is lost on the next read.
                    Me.mvarShowTooltip = CType(Me.TopLevelControl, GarroTix.Forms.MSOlap80.AdomdControlBase.MainFormBase).ShowToolTip
                End If
            End If
            Return Me.mvarShowTooltip
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarShowTooltip = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True from the constructor. The setter only stores the flag and does not rebuild
    ''' the tree.
    ''' </summary>
    Public Overridable Property IncludeHierarchyCache() As Boolean
        ''' <summary>Show Hierarchy caches</summary>
        Get
            Return Me.mvarIncludeHierarchyCache
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarIncludeHierarchyCache = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False. Only stores the flag; no tooltip is updated here.
    ''' </summary>
    Public Overridable Property IncludeHierarchySetDefinitions() As Boolean
        ''' <summary>Show Hierarchy Set Definitions</summary>
        Get
            Return Me.mvarIncludeHierarchySetDefinitions
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarIncludeHierarchySetDefinitions = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False. Only stores the flag; no tooltip is updated here.
    ''' </summary>
    Public Overridable Property IncludeHierarchyMemberDefinitions() As Boolean
        ''' <summary>Show Hierarchy Member Definitions</summary>
        Get
            Return Me.mvarIncludeHierarchyMemberDefinitions
        End Get
        Set(ByVal Value As Boolean)
            Me.mvarIncludeHierarchyMemberDefinitions = Value
        End Set
    End Property


#End Region

End Class

End Namespace
