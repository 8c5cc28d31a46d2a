Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D

Imports GarroTix.OLAP.ADOMD
Imports GarroTix.OLAP.CLASSES
Imports GarroTix.OLAP.COMMON
Imports GarroTix.CUBEPLAYER.ANALYSIS.MEASURES
Imports GarroTix.CUBEPLAYER.ANALYSIS.MEMBERS
Imports GarroTix.Common

Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.ComponentModel.Design.Serialization

Partial Public Class ABCAnalysisControl
    Inherits ABCAnalysisScrollableControl

#Region "N O D E S"
    ''' <summary>
    ''' Pixel height of the control font after DefineNodeSize has made it bold. The text, value and
    ''' percentage drawers subtract half of it to centre one line inside their boxes.
    ''' </summary>
    Protected mvarTextHeight As Integer
    ''' <summary>
    ''' Icon size in pixels, 16 by 16 from the constructor. DefineNodeSize compares the height with
    ''' the text height to decide how much padding the icon row needs.
    ''' </summary>
    Protected mvarImageHeight As Integer
    Protected mvarImageWidth As Integer
    ''' <summary>
    ''' Padding above and below the icon, so the icon row is as tall as a text line. DefineNodeSize
    ''' overwrites both values, and Recalculate adds them into the row height.
    ''' </summary>
    Protected mvarImageGapTopExtra As Integer
    Protected mvarImageGapBottomExtra As Integer
    Protected mvarImageGapLeftExtra As Integer
    Protected mvarImageGapRightExtra As Integer
    ''' <summary>
    ''' Height of one level row. Recalculate derives it from the row height and, when shadows are
    ''' on, adds the shadow depth. Nodes are made 2 pixels shorter than this.
    ''' </summary>
    Protected mvarLevelHeight As Integer
    Protected mvarNodeHeight As Integer
    ''' <summary>
    ''' Box width and the horizontal gap between boxes. Recalculate sets both from the node size.
    ''' RecalculateSuperNodes, DrawSuperNodes and GetRequiredWidth all step across a row with width
    ''' plus gap, so these three must agree.
    ''' </summary>
    Protected mvarNodeWidth As Integer
    Protected mvarNodeHSpace As Integer
    ''' <summary>
    ''' Vertical gap between level rows. DrawSuperLines draws its connector fan from a parent to its
    ''' child inside this gap.
    ''' </summary>
    Protected mvarNodeVSpace As Integer
    ''' <summary>
    ''' Shadow offset. Recalculate adds it to the node width, node height and level height while
    ''' mvarIncludeShadow is set.
    ''' </summary>
    Protected mvarNodeShadowDepth As Integer
    ''' <summary>
    ''' Start and end colours of the container background. The paint handler fills the gradient only
    ''' when mvarGradientMode is not None. BuildString and ParseString persist these values.
    ''' </summary>
    Protected mvarBackColour1 As Color
    Protected mvarBackColour2 As Color
    Protected mvarGradientMode As LinearGradientMode
    ''' <summary>
    ''' Small, Medium or Large. The size picks the box width, the spacing, the shadow depth and how
    ''' many connector lines are drawn to each child.
    ''' </summary>
    Protected mvarABCNodeSize As NodeSizeEnum
#End Region
#Region "S U P E R  L E V E L S"
    ''' <summary>
    ''' Ordered collection of levels; index 0 is the root level. Its Clearing, Cleared, Inserted,
    ''' Removing and Removed events are handled in the constructor, and those handlers keep layout
    ''' and subscriptions in step.
    ''' </summary>
    Protected mvarSuperLevels As ABCAnalysisLevels
#End Region
#Region "R E C A L C U L A T E"
    Protected mvarRecalculate As Boolean
#End Region
#Region "S H A D O W"
    ''' <summary>
    ''' When set, nodes grow by the shadow depth and DrawSuperNode paints two offset dark rectangles
    ''' behind the box.
    ''' </summary>
    Protected mvarIncludeShadow As Boolean
#End Region
#Region "V I S I B L E   L E V E L S"
    ''' <summary>
    ''' Index range of the levels drawn by the last paint. The mouse-move handler walks only this
    ''' range when the view is scrolled; when no level is in view, the start is above the end.
    ''' </summary>
    Protected mvarStartLevel As Integer
    Protected mvarEndLevel As Integer
#End Region
#Region "L I M I T S"
    ''' <summary>
    ''' Fallback limits used only while no parameter is set. Otherwise the MaxNodes and MaxMembers
    ''' properties clamp the parameter's own values.
    ''' </summary>
    Protected mvarMaxNodes As Integer
    Protected mvarMaxMembers As Integer
#End Region
#Region "P A R A M E T E R"
    ''' <summary>
    ''' Parameter of the last successful ExecuteAnalyis. Drill-down MDX, the cube used to run it,
    ''' the node style strings and the filter members are all read from it.
    ''' </summary>
    Protected mvarABCAnalysisParameter As ABCAnalysisParameter
#End Region

#Region "Events"
    ''' <summary>
    ''' Node and level events carry the element, its rectangle and the client mouse point. The
    ''' container mouse-down handler raises SuperNodeMouseDown or SuperLevelMouseDown, and mouse-up
    ''' raises SuperNodeMouseUp.
    ''' </summary>
    Public Event SuperNodeClick(ByVal MySender As Object, ByVal e As SuperNodeClickEventArgs)
    Public Event SuperNodeMouseDown(ByVal MySender As Object, ByVal e As SuperNodeMouseEventArgs)
    Public Event SuperNodeMouseUp(ByVal MySender As Object, ByVal e As SuperNodeMouseEventArgs)
    Public Event SuperNodeMouseMove(ByVal MySender As Object, ByVal e As SuperNodeMouseEventArgs)
    Public Event SuperNodeDragOver(ByVal MySender As Object, ByVal e As SuperNodeDragEventArgs)
    Public Event SuperNodeDragDrop(ByVal MySender As Object, ByVal e As SuperNodeDragEventArgs)
    Public Event SuperLevelClick(ByVal MySender As Object, ByVal e As SuperLevelClickEventArgs)
    Public Event SuperLevelMouseDown(ByVal MySender As Object, ByVal e As SuperLevelMouseEventArgs)
    Public Event SuperLevelMouseUp(ByVal MySender As Object, ByVal e As SuperLevelMouseEventArgs)
    Public Event SuperLevelMouseMove(ByVal MySender As Object, ByVal e As SuperLevelMouseEventArgs)
    Public Event SuperLevelDragOver(ByVal MySender As Object, ByVal e As SuperLevelDragEventArgs)
    Public Event SuperLevelDragDrop(ByVal MySender As Object, ByVal e As SuperLevelDragEventArgs)

    ''' <summary>
    ''' Callback for PropertyChanged. MyData is passed by reference, but every raise in this class
    ''' passes Nothing.
    ''' </summary>
    Public Delegate Sub PropertyChangeHandler(ByVal MySender As ABCAnalysisControl, ByVal MyProperty As ABCAnalysisProperty, ByRef MyData As Object)
    ''' <summary>
    ''' General notification channel to the host. It reports the start, end and errors of the
    ''' preparation and execution steps, and carries the toolbar's requests to switch to another
    ''' view, chart or print.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangeHandler
#End Region

#Region "Support Methods"
    ''' <summary>
    ''' Order matters here. InitializeComponent must run first so the container exists. The image
    ''' sizes must be set before DefineNodeSize compares them with the text height. The level events
    ''' must be hooked before any level is added.
    ''' </summary>
    Sub New()
        InitializeComponent()
        ' Shadows are on by default, so Recalculate widens every box by the shadow depth.
        mvarIncludeShadow = True

        ' Gives the container a reference back to this control, and routes its painting to
        ' OnSuperTreeContainerPaint.
        AbcAnalysisContainerControl.ABCAnalysisControl = Me
        AddHandler AbcAnalysisContainerControl.Paint, AddressOf OnSuperTreeContainerPaint

        ' A 16 by 16 icon; with the default gap values, DefineNodeSize usually keeps zero padding
        ' because the icon is taller than a bold line of the default font.
        mvarImageHeight = 16
        mvarImageWidth = 16
        mvarImageGapTopExtra = 0
        mvarImageGapBottomExtra = 0
        mvarImageGapLeftExtra = 2
        mvarImageGapRightExtra = 2

        ' Defaults of 3 nodes per level and 500 members per query. They apply only until a
        ' parameter is stored.
        mvarMaxNodes = 3
        mvarMaxMembers = 500

        ' Both background colours start as the current BackColor and the gradient is None, so the
        ' paint handler fills no background at first.
        mvarABCNodeSize = NodeSizeEnum.Small
        mvarBackColour1 = BackColor
        mvarBackColour2 = BackColor
        mvarGradientMode = LinearGradientMode.None

        'Levels
        mvarSuperLevels = New ABCAnalysisLevels(Me)
        ' Clearing detaches each level from this control, Inserted subscribes to a new level and
        ' relays out, and Removing unsubscribes. Cleared and Removed relay out and repaint.
        AddHandler mvarSuperLevels.Clearing, AddressOf OnClearingLevels
        AddHandler mvarSuperLevels.Cleared, AddressOf OnClearedLevels
        AddHandler mvarSuperLevels.Inserting, AddressOf OnInsertingLevel
        AddHandler mvarSuperLevels.Inserted, AddressOf OnInsertedLevel
        AddHandler mvarSuperLevels.Removing, AddressOf OnRemovingLevel
        AddHandler mvarSuperLevels.Removed, AddressOf OnRemovedLevel

        'Calculate node sizes
        DefineNodeSize()
        ' Runs after DefineNodeSize. It gives the base control its own BackColor through the
        ' overridable hook.
        DefineBackColor(SystemColors.InactiveCaptionText)

        'Root back color pair.
        mvarRootBackColor1 = Color.Goldenrod
        ' Colour pairs for each node role. The root pair is only exposed through RootBackColor1
        ' and RootBackColor2, and CreateRootNode sets the same colours itself. The data, parent
        ' and summary pairs are read when nodes are created or highlighted during a drill-down.
        mvarRootBackColor2 = Color.Gold

        'Data back color pair.
        mvarDataBackColor1 = Color.LightSteelBlue
        mvarDataBackColor2 = Color.WhiteSmoke

        'Parent back color pair.
        mvarParentBackColor1 = Color.Gold
        mvarParentBackColor2 = Color.Goldenrod

        'Summary back color pair.
        mvarSummaryBackColor1 = Color.DarkSeaGreen
        mvarSummaryBackColor2 = Color.Honeydew

        'Tooltips
        mvarTooltips = New Tooltips(AbcAnalysisContainerControl.Handle.ToInt32, "", True, 1000, True, _
            Color.LightYellow, Color.Black)

        ' Mouse-down is wired here, while mouse-up and mouse-move use Handles clauses. The tooltip
        ' object created just above is bound to the container's window handle, which reading
        ' Handle creates if it does not exist yet.
        AddHandler AbcAnalysisContainerControl.MouseDown, AddressOf OnSuperTreeContainerMouseDown
    End Sub

    ''' <summary>
    ''' Overridable hook that sets the base control's BackColor. The constructor passes
    ''' SystemColors.InactiveCaptionText.
    ''' </summary>
    Protected Overridable Sub DefineBackColor(ByVal MyBackColor As Color)
        MyBase.BackColor = MyBackColor
    End Sub

    ''' <summary>
    ''' Makes the control font bold at the base size plus 0, 2 or 4 points for Small, Medium or
    ''' Large. It stores that font's height, then splits any excess of text height over icon height
    ''' into top and bottom icon padding.
    ''' </summary>
    Protected Overridable Sub DefineNodeSize()
        Dim MyFont As Font = New Font(MyBase.Font.FontFamily, _
            MyBase.Font.Size, _
            FontStyle.Bold, _
            GraphicsUnit.Point)

        ' The Select rebuilds the font for the chosen size; the font created above serves any
        ' other enum value.
        Select Case Me.mvarABCNodeSize
            Case NodeSizeEnum.Small
                MyFont = New Font(MyBase.Font.FontFamily, _
                    MyBase.Font.Size, _
                    FontStyle.Bold, _
                    GraphicsUnit.Point)
            Case NodeSizeEnum.Medium
                MyFont = New Font(MyBase.Font.FontFamily, _
                    MyBase.Font.Size + 2, _
                    FontStyle.Bold, _
                    GraphicsUnit.Point)
            Case NodeSizeEnum.Large
                MyFont = New Font(MyBase.Font.FontFamily, _
                    MyBase.Font.Size + 4, _
                    FontStyle.Bold, _
                    GraphicsUnit.Point)
        End Select

        If Not MyFont Is Nothing Then
            ' Replacing MyBase.Font changes the font that DrawSuperNodeText, DrawSuperNodeValue
            ' and DrawSuperNodePercentage fall back to when a node has none.
            MyBase.Font = MyFont
        Else
            MyFont = MyBase.Font
        End If

        ' Font.Height is the line spacing in pixels. It becomes the text height that every
        ' vertical-centring formula below uses.
        mvarTextHeight = MyFont.Height

        ' An icon at least as tall as the text needs no padding, so both gaps are reset to zero.
        If mvarImageHeight >= mvarTextHeight Then
            mvarImageGapTopExtra = 0
            mvarImageGapBottomExtra = 0
        Else
            ' CInt rounds halves to even, so the top gap takes the rounded half and the bottom
            ' takes the rest. A difference of 3 gives 2 top and 1 bottom; a difference of 5 gives
            ' CInt(2.5) = 2 top and 3 bottom.
            Dim MyDiff As Integer = mvarTextHeight - mvarImageHeight
            mvarImageGapTopExtra = CInt(MyDiff / 2)
            mvarImageGapBottomExtra = MyDiff - mvarImageGapTopExtra
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds all layout state: the row and node heights, the per-size box metrics, each level's
    ''' Bounds, each node's Bounds and the scroll area. Every structural or size change calls it
    ''' before repainting.
    ''' </summary>
    Protected Overridable Sub Recalculate()
        ' Clears the scroll area first, so the early returns below for no levels leave nothing to
        ' scroll.
        Me.CustomScrollArea = New Size(0, 0)

        ' Row height is 1 + top gap + icon + bottom gap + 2. With a 16-pixel icon and no gaps that
        ' is 19. A level is twice (19 + 2) = 42 and a node twice 19 = 38, before the shadow is
        ' added.
        Dim MyTextHeight As Integer = 1
        MyTextHeight += mvarImageGapTopExtra
        MyTextHeight += mvarImageHeight
        MyTextHeight += mvarImageGapBottomExtra
        MyTextHeight += 2

        Dim MyLevelHeight As Integer = 0
        MyLevelHeight += MyTextHeight
        MyLevelHeight += 2
        mvarNodeHeight = MyTextHeight * 2
        mvarLevelHeight = MyLevelHeight * 2

        ' Box width, horizontal gap, vertical gap and shadow depth for each size: Small
        ' 120/6/40/2, Medium 160/8/50/4, Large 200/10/60/6.
        Select Case mvarABCNodeSize
            Case NodeSizeEnum.Small
                mvarNodeWidth = 120
                mvarNodeHSpace = 6
                mvarNodeVSpace = 40
                mvarNodeShadowDepth = 2
            Case NodeSizeEnum.Medium
                mvarNodeWidth = 160
                mvarNodeHSpace = 8
                mvarNodeVSpace = 50
                mvarNodeShadowDepth = 4
            Case NodeSizeEnum.Large
                mvarNodeWidth = 200
                mvarNodeHSpace = 10
                mvarNodeVSpace = 60
                mvarNodeShadowDepth = 6
        End Select

        ' Example for Small: the width becomes 122, the node height 40 and the level height 44, so
        ' the shadow fits inside each node's rectangle.
        If mvarIncludeShadow Then
            mvarNodeWidth = mvarNodeWidth + mvarNodeShadowDepth
            mvarNodeHeight = mvarNodeHeight + mvarNodeShadowDepth
            mvarLevelHeight = mvarLevelHeight + mvarNodeShadowDepth
        End If

        ' With no levels the metrics above are still set, but no rectangles or scroll area are
        ' produced.
        If mvarSuperLevels Is Nothing Then Return
        If mvarSuperLevels.Count <= 0 Then Return

        Dim MyTop, MyWidth As Integer
        MyTop = 0
        ' Every level row gets the same width: the widest row or the control width, whichever is
        ' larger.
        MyWidth = GetRequiredWidth()
        For Each MySuperLevel As ABCAnalysisLevel In mvarSuperLevels
            Dim MyBounds As Rectangle = New Rectangle(0, MyTop, MyWidth, mvarLevelHeight)
            MySuperLevel.Bounds = MyBounds
            ' Any rectangle with negative size contains no point. This value marks the draw
            ' rectangle as stale until the next paint stores a real one.
            MySuperLevel.DrawBounds = New Rectangle(-1, -1, -999, -999)
            RecalculateSuperNodes(MySuperLevel)

            ' Each level starts one level height plus the vertical gap below the previous one. For
            ' Small with shadow the tops are 0, 84 and 168, and the final MyTop of 252 becomes the
            ' scroll height.
            MyTop += mvarLevelHeight + mvarNodeVSpace
        Next

        Me.CustomScrollArea = New Size(MyWidth, MyTop)
    End Sub

    ''' <summary>
    ''' Lays the nodes of one level out from left to right inside the level's Bounds and clears
    ''' their draw rectangles. Recalculate calls it after it has placed the level.
    ''' </summary>
    Protected Sub RecalculateSuperNodes(ByVal MyLevel As ABCAnalysisLevel)
        If MyLevel.ABCAnalysisNodes Is Nothing Then Return
        If MyLevel.ABCAnalysisNodes.Count <= 0 Then Return

        Dim MyBound As Rectangle = MyLevel.Bounds
        Dim MyNodeX, MyNodeY As Integer
        MyNodeX = MyBound.X
        ' Nodes sit one pixel below the level's top and are 2 pixels shorter than the level,
        ' leaving a one-pixel margin above and below.
        MyNodeY = MyBound.Y + 1
        Dim MyCount As Integer
        MyCount = 0

        For Each MyNode As ABCAnalysisNode In MyLevel.ABCAnalysisNodes
            Dim MyNodeBounds As Rectangle
            MyNodeBounds = New Rectangle(MyNodeX, MyNodeY, mvarNodeWidth, MyBound.Height - 2)
            MyNode.Bounds = MyNodeBounds
            MyNode.DrawBounds = New Rectangle(-1, -1, -999, -999)
            ' Steps by width plus gap. For Small with shadow, the nodes start at x = 0, 128 and
            ' 256.
            MyNodeX = MyNodeX + mvarNodeWidth + mvarNodeHSpace
        Next
    End Sub

    ''' <summary>
    ''' Width needed for the widest row, counted as nodes × (width + gap) including the trailing
    ''' gap, but never less than the control's width. Ten Small nodes with shadow need 10 × 128 =
    ''' 1280 pixels.
    ''' </summary>
    Protected Overridable Function GetRequiredWidth() As Integer
        If mvarSuperLevels Is Nothing Then Return MyBase.Width
        If mvarSuperLevels.Count <= 0 Then Return MyBase.Width
        Dim MyWidth As Integer = MyBase.Width

        For Each MyLevel As ABCAnalysisLevel In mvarSuperLevels
            If MyLevel.ABCAnalysisNodes.Count > 0 Then
                If MyWidth < MyLevel.ABCAnalysisNodes.Count * (mvarNodeWidth + mvarNodeHSpace) Then
                    MyWidth = MyLevel.ABCAnalysisNodes.Count * (mvarNodeWidth + mvarNodeHSpace)
                End If
            End If
        Next

        Return MyWidth
    End Function

    ''' <summary>
    ''' Stores the back-reference from a level to its owning control. It is called when the level is
    ''' inserted.
    ''' </summary>
    Protected Overridable Sub AddSuperLevel(ByVal MyLevel As ABCAnalysisLevel)
        If MyLevel Is Nothing Then Exit Sub
        MyLevel.ABCAnalysisControl = Me
    End Sub

    ''' <summary>
    ''' Clears the level's back-reference when it is removed, or for every level before the
    ''' collection is cleared.
    ''' </summary>
    Protected Overridable Sub RemoveSuperLevel(ByVal MyLevel As ABCAnalysisLevel)
        If MyLevel Is Nothing Then Exit Sub
        MyLevel.ABCAnalysisControl = Nothing
    End Sub

    ''' <summary>
    ''' Finds the levels at the top and bottom edges of a rectangle in layout coordinates, using the
    ''' one-coordinate overload of GetLevelAtPoint for each edge. An edge that falls in a gap
    ''' between levels yields -1.
    ''' </summary>
    Protected Overridable Sub GetLevelRangeFromAbsoluteRectangle(ByVal MyAbsoluteRectangle As Rectangle, _
            ByRef MyStartLevel As Integer, _
            ByRef MyEndLevel As Integer)

        If mvarSuperLevels Is Nothing Then MyStartLevel = -1
        If mvarSuperLevels.Count <= 0 Then MyEndLevel = -1

        ' Each edge is resolved on its own, so the paint handler has to fill in a -1 from the
        ' neighbouring levels.
        MyStartLevel = GetLevelAtPoint(MyAbsoluteRectangle.Y)
        MyEndLevel = GetLevelAtPoint(MyAbsoluteRectangle.Bottom)
    End Sub

    ''' <summary>
    ''' Index of the first level whose vertical extent holds the coordinate, or -1. With levels at
    ''' 0–44 and 84–128, y = 60 gives -1 and y = 44 gives 0.
    ''' </summary>
    Protected Overridable Function GetLevelAtPoint(ByVal MyPoint As Integer) As Integer
        If mvarSuperLevels Is Nothing Then Return -1
        If mvarSuperLevels.Count <= 0 Then Return -1

        Dim MyIndex As Integer = -1
        For Each MyLevel As ABCAnalysisLevel In mvarSuperLevels
            ' Both ends are inclusive here, unlike Rectangle.Contains, so a coordinate equal to a
            ' level's Bottom still belongs to that level.
            If Not (MyPoint < MyLevel.Bounds.Y OrElse MyPoint > MyLevel.Bounds.Bottom) Then
                MyIndex = mvarSuperLevels.IndexOf(MyLevel)
                Return MyIndex
            End If
        Next

        Return MyIndex
    End Function

    ''' <summary>
    ''' Index of the first level whose Bounds contain the point, or -1. Rectangle.Contains excludes
    ''' the right and bottom edges, so at y = 44 this overload returns -1 where the integer overload
    ''' returns 0.
    ''' </summary>
    Protected Overridable Function GetLevelAtPoint(ByVal MyPoint As Point) As Integer
        If mvarSuperLevels Is Nothing Then Return -1
        If mvarSuperLevels.Count <= 0 Then Return -1

        Dim MyIndex As Integer = -1
        For Each MyLevel As ABCAnalysisLevel In mvarSuperLevels
            If MyLevel.Bounds.Contains(MyPoint) Then
                MyIndex = mvarSuperLevels.IndexOf(MyLevel)
                Return MyIndex
            End If
        Next

        Return MyIndex
    End Function

#End Region
#Region "Properties"
    ''' <summary>
    ''' Content serialization makes the designer write out the levels inside the collection rather
    ''' than replace the read-only reference.
    ''' </summary>
    <Category("SuperTree"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public ReadOnly Property SuperLevels() As ABCAnalysisLevels
        Get
            Return mvarSuperLevels
        End Get
    End Property

    ''' <summary>
    ''' Changing the size triggers a full relayout with the new box metrics and a repaint of the
    ''' control and its children. Setting the current value does nothing.
    ''' </summary>
    Public Overridable Property ABCNodeSize() As NodeSizeEnum
        Get
            Return mvarABCNodeSize
        End Get
        Set(ByVal Value As NodeSizeEnum)
            If mvarABCNodeSize = Value Then Exit Property
            mvarABCNodeSize = Value
            Recalculate()
            Invalidate(True)
        End Set
    End Property
    ''' <summary>
    ''' Hidden from the property grid. It exposes the inner container that is painted and
    ''' hit-tested.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property ABCAnalysisContainer() As ABCAnalysisContainer
        Get
            Return Me.AbcAnalysisContainerControl
        End Get
    End Property

    ''' <summary>
    ''' Shadows any inherited member of the same name. The value is the first background colour for
    ''' the container's gradient, and BuildString persists it.
    ''' </summary>
    Public Shadows Property BackColor1() As Color
        Get
            Return mvarBackColour1
        End Get
        Set(ByVal Value As Color)
            If mvarBackColour1.Equals(Value) Then Exit Property
            mvarBackColour1 = Value
            Recalculate()
            Invalidate(True)
        End Set
    End Property

    ''' <summary>
    ''' Second background colour, used as the end colour of the container gradient.
    ''' </summary>
    Public Shadows Property BackColor2() As Color
        Get
            Return mvarBackColour2
        End Get
        Set(ByVal Value As Color)
            If mvarBackColour2.Equals(Value) Then Exit Property
            mvarBackColour2 = Value
            Recalculate()
            Invalidate(True)
        End Set
    End Property

    ''' <summary>
    ''' None turns the container background fill off entirely. Any other value draws a
    ''' LinearGradientBrush between the two background colours.
    ''' </summary>
    Public Property GradientMode() As LinearGradientMode
        Get
            Return mvarGradientMode
        End Get
        Set(ByVal Value As LinearGradientMode)
            If mvarGradientMode = Value Then Exit Property
            mvarGradientMode = Value
            Recalculate()
            Invalidate(True)
        End Set
    End Property

    ''' <summary>
    ''' The parameter's node limit clamped to 3..100, or the default of 3 when there is no
    ''' parameter; 150 gives 100 and 0 gives 3. ExecuteSelectedNode shows this many data nodes
    ''' before it adds the summary node.
    ''' </summary>
    Public ReadOnly Property MaxNodes() As Integer
        Get
            If Me.ABCAnalysisParameter Is Nothing Then
                Return mvarMaxNodes
            Else
                If Me.ABCAnalysisParameter.MaxNodes > 100 Then
                    Return 100
                ElseIf Me.ABCAnalysisParameter.MaxNodes < 3 Then
                    Return 3
                Else
                    Return Me.ABCAnalysisParameter.MaxNodes
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' The parameter's member limit clamped to 500..100000, or 500 with no parameter; 200 gives
    ''' 500. GetDrillDownMdx passes it as the TopCount count.
    ''' </summary>
    Public ReadOnly Property MaxMembers() As Integer
        Get
            If Me.ABCAnalysisParameter Is Nothing Then
                Return mvarMaxMembers
            Else
                If Me.ABCAnalysisParameter.MaxMembers > 100000 Then
                    Return 100000
                ElseIf Me.ABCAnalysisParameter.MaxMembers < 500 Then
                    Return 500
                Else
                    Return Me.ABCAnalysisParameter.MaxMembers
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' True only when the first level holds at least one node, that is, after ExecuteAnalyis has
    ''' built a root node.
    ''' </summary>
    Public ReadOnly Property IsPrintEnabled() As Boolean
        Get
            If SuperLevels Is Nothing Then Return False
            If SuperLevels.Count <= 0 Then Return False
            If SuperLevels.Item(0).ABCAnalysisNodes Is Nothing Then Return False
            If SuperLevels.Item(0).ABCAnalysisNodes.Count <= 0 Then Return False
            Return True
        End Get
    End Property

    Public ReadOnly Property RootBackColor1() As Color
        Get
            Return mvarRootBackColor1
        End Get
    End Property
    Public ReadOnly Property RootBackColor2() As Color
        Get
            Return mvarRootBackColor2
        End Get
    End Property
    ''' <summary>
    ''' Backing fields for the four read-only colour pairs above; only the constructor assigns them.
    ''' </summary>
    Protected mvarRootBackColor1, mvarRootBackColor2 As Color

    Public ReadOnly Property DataBackColor1() As Color
        Get
            Return mvarDataBackColor1
        End Get
    End Property
    Public ReadOnly Property DataBackColor2() As Color
        Get
            Return mvarDataBackColor2
        End Get
    End Property
    Protected mvarDataBackColor1, mvarDataBackColor2 As Color

    Public ReadOnly Property ParentBackColor1() As Color
        Get
            Return mvarParentBackColor1
        End Get
    End Property
    Public ReadOnly Property ParentBackColor2() As Color
        Get
            Return mvarParentBackColor2
        End Get
    End Property
    Protected mvarParentBackColor1, mvarParentBackColor2 As Color

    Public ReadOnly Property SummaryBackColor1() As Color
        Get
            Return mvarSummaryBackColor1
        End Get
    End Property
    Public ReadOnly Property SummaryBackColor2() As Color
        Get
            Return mvarSummaryBackColor2
        End Get
    End Property
    Protected mvarSummaryBackColor1, mvarSummaryBackColor2 As Color

    ''' <summary>
    ''' Tooltip bound to the container. The mouse-move handler sets its text to the hovered node's
    ''' short tooltip, or clears it.
    ''' </summary>
    Private mvarTooltips As Tooltips
#End Region

#Region "Handlers"
    ''' <summary>
    ''' Runs before the collection empties and detaches every level so none keeps a reference to
    ''' this control.
    ''' </summary>
    Protected Overridable Sub OnClearingLevels()
        If mvarSuperLevels.Count > 0 Then
            For Each MyLevel As ABCAnalysisLevel In mvarSuperLevels
                RemoveSuperLevel(MyLevel)
            Next
        End If
    End Sub

    ''' <summary>
    ''' After clearing, Recalculate finds no levels and leaves a zero scroll area, and the repaint
    ''' shows an empty chart.
    ''' </summary>
    Protected Overridable Sub OnClearedLevels()
        Recalculate()
        Invalidate(True)
    End Sub

    Protected Overridable Sub OnInsertingLevel(ByVal MyIndex As Integer, ByVal MyLevel As ABCAnalysisLevel)
        If MyLevel Is Nothing Then Exit Sub
    End Sub

    ''' <summary>
    ''' Subscribes to the new level so that nodes added to it later are noticed, then relays out so
    ''' the level gets its Bounds before the next paint.
    ''' </summary>
    Protected Overridable Sub OnInsertedLevel(ByVal MyIndex As Integer, ByVal MyLevel As ABCAnalysisLevel)
        If MyLevel Is Nothing Then Exit Sub
        AddHandler MyLevel.PropertyChanged, AddressOf OnLevelPropertyChanged
        AddSuperLevel(MyLevel)

        Recalculate()
        Invalidate(True)
    End Sub

    ''' <summary>
    ''' Unsubscribes before the level leaves the collection; this pairs with the handler added on
    ''' insert.
    ''' </summary>
    Protected Overridable Sub OnRemovingLevel(ByVal MyIndex As Integer, ByVal MyLevel As ABCAnalysisLevel)
        If MyLevel Is Nothing Then Exit Sub
        RemoveHandler MyLevel.PropertyChanged, AddressOf OnLevelPropertyChanged
        RemoveSuperLevel(MyLevel)
    End Sub

    ''' <summary>
    ''' Relays out after removal so the remaining levels move up and the scroll area shrinks.
    ''' </summary>
    Protected Overridable Sub OnRemovedLevel(ByVal MyIndex As Integer, ByVal MyLevel As ABCAnalysisLevel)
        If MyLevel Is Nothing Then Exit Sub

        Recalculate()
        Invalidate(True)
    End Sub

    ''' <summary>
    ''' Reacts to level notifications; only a node insertion does any work.
    ''' </summary>
    Protected Overridable Sub OnLevelPropertyChanged(ByVal MyLevel As ABCAnalysisLevel, _
            ByVal MyProperty As ABCAnalysisLevel.Property, _
            ByVal MyValue As Object)

        If MyLevel Is Nothing Then Exit Sub

        Select Case MyProperty
            Case ABCAnalysisLevel.Property.Destroyed

            ' A newly inserted ABCAnalysisNode is subscribed to for its own property changes, laid
            ' out, and its level repainted. The type test is exact, so subclasses of
            ' ABCAnalysisNode are ignored.
            Case ABCAnalysisLevel.Property.ItemInserted
                If MyValue Is Nothing Then Exit Sub
                If MyValue.GetType Is GetType(ABCAnalysisNode) Then
                    Dim MySuperNode As ABCAnalysisNode = CType(MyValue, ABCAnalysisNode)
                    AddHandler MySuperNode.PropertyChanged, AddressOf OnNodePropertyChanged
                    Recalculate()
                    ' The level's layout Bounds are invalidated on the container without any
                    ' scroll offset.
                    AbcAnalysisContainerControl.Invalidate(MyLevel.Bounds, True)
                End If
            Case ABCAnalysisLevel.Property.ItemInserting
                If MyValue Is Nothing Then Exit Sub
                If MyValue.GetType IsNot GetType(ABCAnalysisNode) Then Exit Sub
            Case ABCAnalysisLevel.Property.ItemRemoved
                If MyValue Is Nothing Then Exit Sub
                If MyValue.GetType IsNot GetType(ABCAnalysisNode) Then Exit Sub
            Case ABCAnalysisLevel.Property.ItemRemoving
                If MyValue Is Nothing Then Exit Sub
                If MyValue.GetType IsNot GetType(ABCAnalysisNode) Then Exit Sub
            Case ABCAnalysisLevel.Property.LevelType

            Case ABCAnalysisLevel.Property.LevelUseMeasures

        End Select
    End Sub

    ''' <summary>
    ''' Properties that can change a node's size or content layout run Recalculate before the
    ''' repaint; purely visual ones only invalidate the node's Bounds.
    ''' </summary>
    Protected Overridable Sub OnNodePropertyChanged(ByVal MyNode As ABCAnalysisNode, _
            ByVal MyProperty As ABCAnalysisNode.Property, _
            ByVal MyValue As Object)

        Select Case MyProperty
            ' Caption, font, image, image index, image key, node type and sub type all go through
            ' Recalculate, which also resets every DrawBounds until the next paint.
            Case ABCAnalysisNode.Property.Caption
                Recalculate()
                AbcAnalysisContainerControl.Invalidate(MyNode.Bounds, True)
            Case ABCAnalysisNode.Property.Font
                Recalculate()
                AbcAnalysisContainerControl.Invalidate(MyNode.Bounds, True)
            Case ABCAnalysisNode.Property.Image
                Recalculate()
                AbcAnalysisContainerControl.Invalidate(MyNode.Bounds, True)
            Case ABCAnalysisNode.Property.ImageIndex
                Recalculate()
                AbcAnalysisContainerControl.Invalidate(MyNode.Bounds, True)
            Case ABCAnalysisNode.Property.ImageKey
                Recalculate()
                AbcAnalysisContainerControl.Invalidate(MyNode.Bounds, True)
            Case ABCAnalysisNode.Property.BackColor1
                AbcAnalysisContainerControl.Invalidate(MyNode.Bounds, True)
            Case ABCAnalysisNode.Property.BackColor2
                AbcAnalysisContainerControl.Invalidate(MyNode.Bounds, True)
            Case ABCAnalysisNode.Property.ForeColor
                AbcAnalysisContainerControl.Invalidate(MyNode.Bounds, True)
            ' Border colour, horizontal alignment and tooltip changes cause no repaint here.
            Case ABCAnalysisNode.Property.BorderColor
            Case ABCAnalysisNode.Property.GradientMode
                AbcAnalysisContainerControl.Invalidate(MyNode.Bounds, True)
            Case ABCAnalysisNode.Property.BoldSelected
                AbcAnalysisContainerControl.Invalidate(MyNode.Bounds, True)
            Case ABCAnalysisNode.Property.HorizontalTextAlign
            Case ABCAnalysisNode.Property.NodeSubType
                Recalculate()
                AbcAnalysisContainerControl.Invalidate(MyNode.Bounds, True)
            Case ABCAnalysisNode.Property.NodeType
                Recalculate()
                AbcAnalysisContainerControl.Invalidate(MyNode.Bounds, True)
            Case ABCAnalysisNode.Property.Tooltip
            Case ABCAnalysisNode.Property.VerticalTextAlign
                AbcAnalysisContainerControl.Invalidate(MyNode.Bounds, True)
            Case ABCAnalysisNode.Property.Value
                AbcAnalysisContainerControl.Invalidate(MyNode.Bounds, True)
            Case ABCAnalysisNode.Property.ValueFormat
                AbcAnalysisContainerControl.Invalidate(MyNode.Bounds, True)
            Case ABCAnalysisNode.Property.ImagePosition
                AbcAnalysisContainerControl.Invalidate(MyNode.Bounds, True)
        End Select

    End Sub

    ''' <summary>
    ''' Public way to repaint one node. With MyRecalculate set, the whole layout is rebuilt first.
    ''' </summary>
    Public Sub Redraw(ByVal MyNode As ABCAnalysisNode, Optional ByVal MyRecalculate As Boolean = False)
        If MyRecalculate Then Recalculate()
        AbcAnalysisContainerControl.Invalidate(MyNode.Bounds, True)
    End Sub

    ''' <summary>
    ''' The row width depends on the control width through GetRequiredWidth, so every resize relays
    ''' out and repaints.
    ''' </summary>
    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        Recalculate()
        Invalidate(True)
    End Sub
#End Region

#Region "R A I S E   M O U S E   E V E N T S"
    ''' <summary>
    ''' Visible area in layout coordinates from the last paint: the scroll offset negated, with the
    ''' client size.
    ''' </summary>
    Private mvarAbsoluteDrawRect As Rectangle
    ''' <summary>
    ''' Node under the last mouse-down. The mouse-up handler reports it; a press outside any node
    ''' clears it.
    ''' </summary>
    Private mvarSelectedNode As ABCAnalysisNode
    Private mvarLastMousePoint As Point

    ''' <summary>
    ''' Paints the container: the background in BackColor1 and BackColor2, then the nodes of the
    ''' levels in view. The drawing is shifted by CustomScrollPosition, so the DrawBounds set here
    ''' are layout coordinates, which the hit tests use as they are when unscrolled.
    ''' mvarStartLevel to mvarEndLevel are the levels in view (an empty range when none).
    ''' </summary>
    Protected Overridable Sub OnSuperTreeContainerPaint(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim myPosition As Point = Me.CustomScrollPosition
        Dim myClient As Rectangle = AbcAnalysisContainerControl.ClientRectangle
        ' A LinearGradientBrush over an empty rectangle throws, so a collapsed container skips the
        ' background.
        If mvarGradientMode <> LinearGradientMode.None AndAlso myClient.Width > 0 AndAlso myClient.Height > 0 Then
            Using myBrush As New LinearGradientBrush(myClient, mvarBackColour1, mvarBackColour2, CType(mvarGradientMode, System.Drawing.Drawing2D.LinearGradientMode))
                e.Graphics.FillRectangle(myBrush, myClient)
            End Using
        End If
        If mvarSuperLevels Is Nothing OrElse mvarSuperLevels.Count <= 0 Then Exit Sub

        ' CustomScrollPosition is subtracted to get layout coordinates. With a position of (0,
        ' -100) and a client height of 300, the visible layout rectangle spans y = 100 to 400.
        mvarAbsoluteDrawRect = New Rectangle(-myPosition.X, -myPosition.Y, myClient.Width, myClient.Height)
        GetLevelRangeFromAbsoluteRectangle(mvarAbsoluteDrawRect, mvarStartLevel, mvarEndLevel)
        ' An edge in the gap between two levels, or past the last one, gives -1: the range then
        ' starts at the first level below the top edge and ends at the last one above the bottom.
        If mvarStartLevel = -1 Then
            ' Example: levels at 0–44, 84–128 and 168–212 with the view from 60 to 360. Both edges
            ' return -1; the downward scan leaves start at 1, the first level whose bottom is
            ' below 60, and the next loop sets end to 2. If no level qualifies, start stays at
            ' Count and nothing is drawn.
            mvarStartLevel = mvarSuperLevels.Count
            For myIndex As Integer = mvarSuperLevels.Count - 1 To 0 Step -1
                If mvarSuperLevels(myIndex).Bounds.Bottom > mvarAbsoluteDrawRect.Y Then mvarStartLevel = myIndex
            Next
        End If
        If mvarEndLevel = -1 Then
            For myIndex As Integer = 0 To mvarSuperLevels.Count - 1
                If mvarSuperLevels(myIndex).Bounds.Y <= mvarAbsoluteDrawRect.Bottom Then mvarEndLevel = myIndex
            Next
        End If

        ' Saving the state keeps the translation from leaking into other paint work. Translating
        ' by the scroll position lets everything below draw in layout coordinates.
        Dim myState As GraphicsState = e.Graphics.Save()
        e.Graphics.TranslateTransform(myPosition.X, myPosition.Y)
        For myIndex As Integer = mvarStartLevel To mvarEndLevel
            Dim mySuperLevel As ABCAnalysisLevel = mvarSuperLevels(myIndex)
            ' The level's draw rectangle equals its layout Bounds, because the scroll shift is
            ' carried by the transform.
            mySuperLevel.DrawBounds = mySuperLevel.Bounds
            DrawSuperNodes(mySuperLevel, mySuperLevel.Bounds, e)
        Next
        ' Restores the transform saved before the loop.
        e.Graphics.Restore(myState)
    End Sub

    ''' <summary>
    ''' Selects the node under the mouse, the one the mouse-up then reports, and raises
    ''' SuperNodeMouseDown for it, or SuperLevelMouseDown when the press is on a level but no node.
    ''' </summary>
    Protected Overridable Sub OnSuperTreeContainerMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Clearing first means a press on empty space makes the following mouse-up report nothing.
        mvarSelectedNode = Nothing
        If mvarSuperLevels Is Nothing OrElse mvarSuperLevels.Count <= 0 Then Exit Sub

        Dim myPoint As Point = Me.CustomScrollPosition
        ' Converts the client point into layout coordinates, the space in which Bounds were laid
        ' out.
        Dim myContentPoint As New Point(e.X - myPoint.X, e.Y - myPoint.Y)
        For Each mySuperLevel As ABCAnalysisLevel In mvarSuperLevels
            ' Only the first level containing the point is used. Either a node inside it or the
            ' level itself receives the event, and the search ends there.
            If Not mySuperLevel.Bounds.Contains(myContentPoint) Then Continue For
            For Each mySuperNode As ABCAnalysisNode In mySuperLevel.ABCAnalysisNodes
                If mySuperNode.Bounds.Contains(myContentPoint) Then
                    mvarSelectedNode = mySuperNode
                    ' The event gets the node's DrawBounds and the unconverted client point.
                    RaiseEvent SuperNodeMouseDown(Me, New SuperNodeMouseEventArgs(e, mySuperNode, mySuperNode.DrawBounds, New Point(e.X, e.Y)))
                    Exit Sub
                End If
            Next
            RaiseEvent SuperLevelMouseDown(Me, New SuperLevelMouseEventArgs(e, mySuperLevel, mySuperLevel.Bounds, New Point(e.X, e.Y)))
            Exit Sub
        Next
    End Sub

    ''' <summary>
    ''' Reports the node selected at mouse-down, whatever point the button is released over.
    ''' </summary>
    Protected Overridable Sub OnSuperTreeContainerMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles AbcAnalysisContainerControl.MouseUp

        If mvarSelectedNode Is Nothing Then Exit Sub
        ' Separator, None and Summary nodes are not reported; every other node type raises
        ' SuperNodeMouseUp.
        Select Case mvarSelectedNode.NodeType
            Case NodeTypeEnum.Separator
                Exit Sub
            Case NodeTypeEnum.None
                Exit Sub
            Case NodeTypeEnum.Summary
                Exit Sub
        End Select

        RaiseEvent SuperNodeMouseUp(Me, _
            New SuperNodeMouseEventArgs(e, _
                                        mvarSelectedNode, _
                                        mvarSelectedNode.DrawBounds, _
                                        New Point(e.X, e.Y)))
    End Sub

    Protected Overridable Sub OnSuperTreeContainerMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles AbcAnalysisContainerControl.MouseMove
        'Work out what child node is under the current mouse position.

        AbcAnalysisContainerControl.Cursor = Cursors.Default
        ' The cursor is reset on every move, so the hand cursor shows only while a Data or Root
        ' node is under the mouse.
        If mvarSuperLevels Is Nothing Then Exit Sub
        If mvarSuperLevels.Count <= 0 Then Exit Sub

        Dim MyIndex As Integer
        Dim IsNodeFound As Boolean
        Dim MyMatchSuperNode As ABCAnalysisNode = Nothing
        IsNodeFound = False

        ' Without scrolling, client and layout coordinates coincide, so every level is searched
        ' with the raw point against the nodes' DrawBounds.
        If (Me.CustomScrollPosition.X = 0 AndAlso Me.CustomScrollPosition.Y = 0) Then
            ' CUBEPLAYER-558 Absolute position focus / Relative position
            For Each MySuperLevel As ABCAnalysisLevel In mvarSuperLevels
                If MySuperLevel.Bounds.Contains(e.X, e.Y) Then
                    If MySuperLevel.ABCAnalysisNodes Is Nothing = False Then
                        If MySuperLevel.ABCAnalysisNodes.Count > 0 Then
                            For Each mySuperNode As ABCAnalysisNode In MySuperLevel.ABCAnalysisNodes
                                IsNodeFound = False
                                If mySuperNode.DrawBounds.Contains(e.X, e.Y) Then
                                    MyMatchSuperNode = mySuperNode
                                    IsNodeFound = True
                                End If
                                If IsNodeFound Then Exit For
                            Next mySuperNode
                        End If
                    End If
                End If
                If IsNodeFound Then Exit For
            Next MySuperLevel
        Else
            ' CUBEPLAYER-558 Absolute position focus / Absolute position
            Dim MySuperLevel As ABCAnalysisLevel
            Dim MyCustomScrollPosition As Point = CustomScrollPosition
            ' When scrolled, only the visible range from the last paint is searched. The point is
            ' converted to layout coordinates and tested against the nodes' Bounds.
            For MyIndex = Me.mvarStartLevel To Me.mvarEndLevel
                MySuperLevel = mvarSuperLevels.Item(MyIndex)
                If MySuperLevel Is Nothing = False Then
                    If MySuperLevel.Bounds.Contains(e.X - MyCustomScrollPosition.X, e.Y - MyCustomScrollPosition.Y) Then
                        If MySuperLevel.ABCAnalysisNodes Is Nothing = False Then
                            If MySuperLevel.ABCAnalysisNodes.Count > 0 Then
                                For Each mySuperNode As ABCAnalysisNode In MySuperLevel.ABCAnalysisNodes
                                    IsNodeFound = False
                                    If mySuperNode.Bounds.Contains(e.X - MyCustomScrollPosition.X, e.Y - MyCustomScrollPosition.Y) Then
                                        MyMatchSuperNode = mySuperNode
                                        IsNodeFound = True
                                    End If
                                    If IsNodeFound Then Exit For
                                Next mySuperNode
                            End If
                        End If
                    End If
                End If
                If IsNodeFound Then Exit For
            Next
        End If

        ' Over empty space the tooltip text is cleared.
        If MyMatchSuperNode Is Nothing Then
            mvarTooltips.ToolTipText = ""
        Else
            Dim MyTooltipText As String = ""
            ' Separator and None nodes clear the tooltip and end the handler. Summary nodes keep
            ' the default cursor but show their tooltip. Data and Root nodes show the hand cursor
            ' and their tooltip.
            Select Case MyMatchSuperNode.NodeType
                Case NodeTypeEnum.Separator
                    AbcAnalysisContainerControl.Cursor = Cursors.Default
                    mvarTooltips.ToolTipText = ""
                    Exit Sub
                Case NodeTypeEnum.None
                    AbcAnalysisContainerControl.Cursor = Cursors.Default
                    mvarTooltips.ToolTipText = ""
                    Exit Sub
                Case NodeTypeEnum.Summary
                    AbcAnalysisContainerControl.Cursor = Cursors.Default
                    MyTooltipText = MyMatchSuperNode.ShortToolTip
                Case NodeTypeEnum.Data 'HOVER HERE SINCE DRILLDOWN IS AVAILABLE
                    AbcAnalysisContainerControl.Cursor = Cursors.Hand
                    MyTooltipText = MyMatchSuperNode.ShortToolTip
                Case NodeTypeEnum.Root 'POSSIBLE DRILLDOWNN IN THE FUTURE
                    AbcAnalysisContainerControl.Cursor = Cursors.Hand
                    MyTooltipText = MyMatchSuperNode.ShortToolTip
            End Select
            ' Setting the same text again is skipped, so the tooltip is not reset on every small
            ' move over one node.
            If MyTooltipText = mvarTooltips.ToolTipText Then Exit Sub
            mvarTooltips.ToolTipText = MyTooltipText
        End If
    End Sub
#End Region

#Region "D R A W   S U P E R   L E V E L S"
    ''' <summary>
    ''' Recomputes each node's rectangle from the level rectangle it is given, using the same
    ''' stepping as RecalculateSuperNodes. It stores the result as DrawBounds and draws the node.
    ''' </summary>
    Protected Overridable Sub DrawSuperNodes(ByVal MySuperLevel As ABCAnalysisLevel, ByVal MyLevelBound As Rectangle, ByVal e As PaintEventArgs)
        If MySuperLevel.ABCAnalysisNodes Is Nothing Then Exit Sub
        If MySuperLevel.ABCAnalysisNodes.Count <= 0 Then Exit Sub

        Dim MyBackgroundBrush As SolidBrush = _
            New SolidBrush(SystemColors.InactiveCaptionText)
        Dim MyNodeX, MyNodeY As Integer
        MyNodeX = MyLevelBound.X
        ' The same one-pixel top margin as RecalculateSuperNodes, so the layout rectangle passed
        ' in yields DrawBounds equal to Bounds.
        MyNodeY = MyLevelBound.Y + 1

        If MyBackgroundBrush IsNot Nothing Then

            For Each MySuperNode As ABCAnalysisNode In MySuperLevel.ABCAnalysisNodes
                Dim MyNodeBounds As Rectangle
                MyNodeBounds = New Rectangle(MyNodeX, MyNodeY, mvarNodeWidth, MyLevelBound.Height - 2)
                ' DrawBounds is set before the node is drawn, because DrawSuperNodeBorder's
                ' connector lines and the mouse handlers read it.
                MySuperNode.DrawBounds = MyNodeBounds
                DrawSuperNode(MySuperNode, MyNodeBounds, e)
                MyNodeX = MyNodeX + mvarNodeWidth + mvarNodeHSpace
            Next

            MyBackgroundBrush.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Draws one node box: an optional two-step shadow, the fill, the border and divider lines, the
    ''' caption, the value, the percentage and the icon. Every brush it creates is disposed at the
    ''' end.
    ''' </summary>
    Protected Overridable Sub DrawSuperNode(ByVal MySuperNode As ABCAnalysisNode, ByVal MyNodeBound As Rectangle, _
            ByVal e As PaintEventArgs)

        'Backbrush
        Dim MyBackgroundBrush As Brush = _
            New SolidBrush(SystemColors.InactiveCaptionText)

        'Shadow brushes (not gradient enabled)
        Dim MyShadow1Brush, MyShadow2Brush As SolidBrush
        MyShadow1Brush = New SolidBrush(SystemColors.ControlDark)
        MyShadow2Brush = New SolidBrush(SystemColors.ControlDarkDark)

        ' With shadows, three rectangles each 2 pixels smaller than the node are offset by 0, 1
        ' and 2 pixels: the darkest at the back, a lighter one in the middle and the node's own
        ' fill in front.
        If mvarIncludeShadow Then
            Dim MyFrontBound, MyMiddleBound, MyBackBound As Rectangle

            ' For a Small node at (0, 1) sized 122 by 42, the front is (0, 1, 120, 40), the middle
            ' starts at (1, 2) and the back at (2, 3). The contents are drawn into the front
            ' rectangle.
            MyFrontBound = _
                New Rectangle(MyNodeBound.X, _
                MyNodeBound.Y, _
                MyNodeBound.Width - 2, _
                MyNodeBound.Height - 2)
            MyMiddleBound = _
                New Rectangle(MyNodeBound.X + 1, _
                MyNodeBound.Y + 1, _
                MyNodeBound.Width - 2, _
                MyNodeBound.Height - 2)
            MyBackBound = _
                New Rectangle(MyNodeBound.X + 2, _
                MyNodeBound.Y + 2, _
                MyNodeBound.Width - 2, _
                MyNodeBound.Height - 2)

            ' The placeholder brush is released before it is replaced by the node's own gradient
            ' or solid brush.
            MyBackgroundBrush.Dispose()
            ' The gradient runs from BackColor1 to BackColor2 across the front rectangle in the
            ' node's direction; with None the fill is solid BackColor1.
            If MySuperNode.GradientMode <> LinearGradientMode.None Then
                MyBackgroundBrush = _
                    New LinearGradientBrush(MyFrontBound, _
                    MySuperNode.BackColor1, _
                    MySuperNode.BackColor2, _
                    CType(MySuperNode.GradientMode, System.Drawing.Drawing2D.LinearGradientMode))
            Else
                MyBackgroundBrush = _
                    New SolidBrush(MySuperNode.BackColor1)
            End If

            'Fill areas
            e.Graphics.FillRectangle(MyShadow2Brush, MyBackBound)
            e.Graphics.FillRectangle(MyShadow1Brush, MyMiddleBound)
            e.Graphics.FillRectangle(MyBackgroundBrush, MyFrontBound)

            'Draw the border rectangle
            DrawSuperNodeBorder(MySuperNode, MyFrontBound, e)
            ' Text is drawn before the value, percentage and icon because DrawSuperNodeText is
            ' where CalculateNodeBounds runs on this rectangle. The later steps read the node's
            ' ValueBounds, PercentageBounds and ImageBounds.
            DrawSuperNodeText(MySuperNode, MyFrontBound, e)
            DrawSuperNodeValue(MySuperNode, MyFrontBound, e)
            DrawSuperNodePercentage(MySuperNode, MyFrontBound, e)
            ' The icon is drawn only when the node's ImageBounds has a width.
            If MySuperNode.ImageBounds.Width > 0 Then
                DrawSuperNodeImage(MySuperNode, MyFrontBound, e)
            End If
        Else
            ' Without a shadow, the whole node rectangle is filled with the brush created at the
            ' top of the method, and the contents use the full rectangle.
            e.Graphics.FillRectangle(MyBackgroundBrush, MyNodeBound)

            'Draw the border rectangle
            DrawSuperNodeBorder(MySuperNode, MyNodeBound, e)
            DrawSuperNodeText(MySuperNode, MyNodeBound, e)
            DrawSuperNodeValue(MySuperNode, MyNodeBound, e)
            DrawSuperNodePercentage(MySuperNode, MyNodeBound, e)
            If MySuperNode.ImageBounds.Width > 0 Then
                DrawSuperNodeImage(MySuperNode, MyNodeBound, e)
            End If
        End If

        'Clean up
        If Not MyBackgroundBrush Is Nothing Then MyBackgroundBrush.Dispose()
        If Not MyShadow1Brush Is Nothing Then MyShadow1Brush.Dispose()
        If Not MyShadow2Brush Is Nothing Then MyShadow2Brush.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the node outline and two divider lines in the border colour, then the connector fan
    ''' from the node's parent when it has one.
    ''' </summary>
    Protected Overridable Sub DrawSuperNodeBorder(ByVal MySuperNode As ABCAnalysisNode, _
            ByVal MyNodeBound As Rectangle, _
            ByVal e As PaintEventArgs)

        Dim MyPen As Pen
        ' An empty BorderColor falls back to the ActiveCaption system colour.
        If (MySuperNode.BorderColor.Equals(Drawing.Color.Empty)) Then
            ' DrawRectangle covers width + 1 by height + 1 pixels, so one is subtracted to keep
            ' the outline inside the box.
            Using MyBorderPen As New Pen(Color.FromKnownColor(KnownColor.ActiveCaption))
                e.Graphics.DrawRectangle(MyBorderPen, _
                        MyNodeBound.X, MyNodeBound.Y, MyNodeBound.Width - 1, MyNodeBound.Height - 1)
            End Using
        Else
            Using MyBorderPen As New Pen(MySuperNode.BorderColor)
                e.Graphics.DrawRectangle(MyBorderPen, _
                        MyNodeBound.X, MyNodeBound.Y, MyNodeBound.Width - 1, MyNodeBound.Height - 1)
            End Using
        End If

        Dim MyX1, MyX2, MyY1, MyY2 As Integer

        If (MySuperNode.BorderColor.Equals(Drawing.Color.Empty)) Then
            MyPen = New Pen(Color.FromKnownColor(KnownColor.ActiveCaption))
        Else
            MyPen = New Pen(MySuperNode.BorderColor)
        End If

        'Inner line
        'Horizontal (left-right)
        MyX1 = MyNodeBound.Left
        ' The horizontal divider sits at half the height. For a front rectangle (0, 1, 120, 40) it
        ' runs at y = 21 from x = 0 to 119.
        MyY1 = MyNodeBound.Top + CInt(MyNodeBound.Height / 2)
        MyX2 = MyNodeBound.Right - 1
        MyY2 = MyNodeBound.Top + CInt(MyNodeBound.Height / 2)
        e.Graphics.DrawLine(MyPen, MyX1, MyY1, MyX2, MyY2)
        'Vertical (top-bottom)
        MyX1 = MyNodeBound.Left + CInt(MyNodeBound.Width * 0.65)
        ' The vertical divider runs from the middle line to the bottom at 65% of the width. For
        ' width 120 that is x = 78, from y = 21 to 40, which splits the lower half into two cells.
        MyY1 = MyNodeBound.Top + CInt(MyNodeBound.Height / 2)
        MyX2 = MyNodeBound.Left + CInt(MyNodeBound.Width * 0.65)
        MyY2 = MyNodeBound.Bottom - 1
        e.Graphics.DrawLine(MyPen, MyX1, MyY1, MyX2, MyY2)

        'Clean up
        MyPen.Dispose()

        'Draw connector to parent node (if any)
        If MySuperNode.ParentNode IsNot Nothing Then
            ' Connectors are drawn while the child is painted, using the parent's DrawBounds.
            ' Levels are painted top to bottom, so a parent on screen has already stored its
            ' rectangle in this pass.
            DrawSuperLines(MySuperNode.ParentNode, MySuperNode, e)
        End If
    End Sub

    ''' <summary>
    ''' Draws the caption in the node's own font and colour, or the control's, after asking the node
    ''' to compute its inner rectangles for this box.
    ''' </summary>
    Protected Overridable Sub DrawSuperNodeText(ByVal MySuperNode As ABCAnalysisNode, _
            ByVal MyNodeBound As Rectangle, _
            ByVal e As PaintEventArgs)
        ' An empty caption draws nothing. CalculateNodeBounds is then not called here either, so
        ' the later steps see the node's earlier bounds.
        If MySuperNode.Caption.Length = 0 Then Exit Sub
        Dim MyBrush As SolidBrush
        Dim MyFont As Font
        Dim MyFormat As StringFormat
        Dim MyBounds As RectangleF
        Dim MyColor As Color
        Dim MyTextY As Integer

        MyColor = Me.ForeColor
        MyFont = Me.Font

        ' The node's font wins over the control's. BoldSelected makes a bold copy, which is the
        ' only font disposed at the end.
        If Not MySuperNode.Font Is Nothing Then
            MyFont = MySuperNode.Font

            If MySuperNode.BoldSelected Then
                MyFont = New Font(MyFont, FontStyle.Bold)
            End If
        End If

        ' Color.Empty means no foreground colour of its own, so the control's ForeColor is kept.
        If Not MySuperNode.ForeColor.Equals(Drawing.Color.Empty) Then
            MyColor = MySuperNode.ForeColor
        End If

        MyBrush = New SolidBrush(MyColor)
        MyFormat = New StringFormat

        ' Sets the node's text, value, percentage and image rectangles for this box; the steps
        ' after this call read them.
        MySuperNode.CalculateNodeBounds(MyNodeBound)

        ' With no text rectangle, the caption is centred both ways over the whole node, on one
        ' line and trimmed with an ellipsis.
        If MySuperNode.TextBounds.Width = 0 Or MySuperNode.TextBounds.Height = 0 Then
            MyFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            MyFormat.Trimming = StringTrimming.EllipsisCharacter
            MyFormat.Alignment = StringAlignment.Center
            MyFormat.HotkeyPrefix = Drawing.Text.HotkeyPrefix.None
            MyFormat.LineAlignment = StringAlignment.Center

            e.Graphics.DrawString(MySuperNode.Caption, _
                        MyFont, MyBrush, MyNodeBound, MyFormat)

            'Clean up
            MyBrush.Dispose()
            MyFormat.Dispose()
            ' Disposes the font only when it is the bold copy made above and not one owned by the
            ' control or the node.
            If MyFont IsNot Me.Font AndAlso MyFont IsNot MySuperNode.Font Then MyFont.Dispose()
            Exit Sub
        Else
            MyFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
            MyFormat.Trimming = StringTrimming.EllipsisCharacter
            MyFormat.Alignment = StringAlignment.Center
            MyFormat.HotkeyPrefix = Drawing.Text.HotkeyPrefix.None
            ' The caption is centred around half the text rectangle's height measured from the
            ' node's top. With a height of 20 and a text height of 13: 10 − CInt(6.5) = 10 − 6, so
            ' y = node top + 4.
            MyTextY = MyNodeBound.Y + CInt(MySuperNode.TextBounds.Height / 2) - CInt(mvarTextHeight / 2)
            ' The horizontal position and size come from the text rectangle; only the vertical
            ' placement is recomputed.
            MyBounds = New RectangleF(MySuperNode.TextBounds.X, MyTextY, MySuperNode.TextBounds.Width, MySuperNode.TextBounds.Height)

            e.Graphics.DrawString(MySuperNode.Caption, MyFont, MyBrush, MyBounds, MyFormat)

            'Clean up
            MyBrush.Dispose()
            MyFormat.Dispose()
            If MyFont IsNot Me.Font AndAlso MyFont IsNot MySuperNode.Font Then MyFont.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Copies the node's image, or its ImageList entry, into a new bitmap and draws it at the
    ''' node's image rectangle. The copy is disposed afterwards.
    ''' </summary>
    Protected Overridable Sub DrawSuperNodeImage(ByVal MySuperNode As ABCAnalysisNode, _
                ByVal MyNodeBound As Rectangle, _
                ByVal e As PaintEventArgs)

        Dim MyBitmap As Bitmap
        Dim MyY As Integer

        ' A direct Image takes precedence over ImageList and ImageIndex.
        If MySuperNode.Image IsNot Nothing Then
            MyBitmap = New Bitmap(CType(MySuperNode.Image, Bitmap))
        Else
            ' ImageIndex -1 means no icon.
            If MySuperNode.ImageIndex = -1 Then Exit Sub
            Using MyListImage As Image = MySuperNode.ImageList.Images(MySuperNode.ImageIndex)
                MyBitmap = New Bitmap(MyListImage)
            End Using
        End If

        If MyBitmap IsNot Nothing Then
            ' Only Left and Right positions are drawn; Up and Down draw nothing.
            Select Case MySuperNode.ImagePosition
                Case ImagePosition.Left, ImagePosition.Right
                    ' Centred vertically on the image rectangle's height measured from the node's
                    ' top. With a height of 19 and a 16-pixel bitmap: CInt(9.5) = 10 and CInt(8) =
                    ' 8, so y = node top + 2.
                    MyY = MyNodeBound.Y + CInt(MySuperNode.ImageBounds.Height / 2) - CInt(MyBitmap.Height / 2)

                    e.Graphics.DrawImage(MyBitmap, MySuperNode.ImageBounds.X, MyY)
                Case ImagePosition.Up

                Case ImagePosition.Down

            End Select
        End If

        If MyBitmap IsNot Nothing Then MyBitmap.Dispose()
    End Sub

    ''' <summary>
    ''' Draws FormattedValue centred in the node's value rectangle, using the same font and colour
    ''' rules as the caption.
    ''' </summary>
    Protected Overridable Sub DrawSuperNodeValue(ByVal MySuperNode As ABCAnalysisNode, _
            ByVal MyNodeBound As Rectangle, _
            ByVal e As PaintEventArgs)

        ' Nothing is drawn when the caption is empty or the value rectangle has no area.
        If MySuperNode.Caption.Length = 0 Then Exit Sub
        If MySuperNode.ValueBounds.Width = 0 Or MySuperNode.ValueBounds.Height = 0 Then Exit Sub

        Dim MyBrush As SolidBrush
        Dim MyFont As Font
        Dim MyFormat As StringFormat
        Dim MyBounds As RectangleF
        Dim MyColor As Color
        Dim MyTextY As Integer

        MyColor = Me.ForeColor
        MyFont = Me.Font

        If Not MySuperNode.Font Is Nothing Then
            MyFont = MySuperNode.Font

            If MySuperNode.BoldSelected Then
                MyFont = New Font(MyFont, FontStyle.Bold)
            End If
        End If

        If Not MySuperNode.ForeColor.Equals(Drawing.Color.Empty) Then
            MyColor = MySuperNode.ForeColor
        End If

        MyBrush = New SolidBrush(MyColor)
        MyFormat = New StringFormat

        MyFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
        MyFormat.Trimming = StringTrimming.EllipsisCharacter
        MyFormat.Alignment = StringAlignment.Center
        MyFormat.HotkeyPrefix = Drawing.Text.HotkeyPrefix.None
        ' Unlike the caption, the value is centred from its own rectangle's top: ValueBounds.Y +
        ' half its height − half the text height.
        MyTextY = MySuperNode.ValueBounds.Y + CInt(MySuperNode.ValueBounds.Height / 2) - CInt(mvarTextHeight / 2)
        MyBounds = New RectangleF(MySuperNode.ValueBounds.X, MyTextY, MySuperNode.ValueBounds.Width, MySuperNode.ValueBounds.Height)

        e.Graphics.DrawString(MySuperNode.FormattedValue.ToString, MyFont, MyBrush, MyBounds, MyFormat)

        'Clean up
        MyBrush.Dispose()
        MyFormat.Dispose()
        If MyFont IsNot Me.Font AndAlso MyFont IsNot MySuperNode.Font Then MyFont.Dispose()
    End Sub

    ''' <summary>
    ''' Draws FormattedPercentage centred in the percentage rectangle, with the same font, colour
    ''' and centring rules as the value.
    ''' </summary>
    Protected Overridable Sub DrawSuperNodePercentage(ByVal MySuperNode As ABCAnalysisNode, _
            ByVal MyNodeBound As Rectangle, _
            ByVal e As PaintEventArgs)

        If MySuperNode.Caption.Length = 0 Then Exit Sub
        If MySuperNode.PercentageBounds.Width = 0 Or MySuperNode.PercentageBounds.Height = 0 Then Exit Sub

        Dim MyBrush As SolidBrush
        Dim MyFont As Font
        Dim MyFormat As StringFormat
        Dim MyBounds As RectangleF
        Dim MyColor As Color
        Dim MyTextY As Integer

        MyColor = Me.ForeColor
        MyFont = Me.Font

        If Not MySuperNode.Font Is Nothing Then
            MyFont = MySuperNode.Font

            If MySuperNode.BoldSelected Then
                MyFont = New Font(MyFont, FontStyle.Bold)
            End If
        End If

        If Not MySuperNode.ForeColor.Equals(Drawing.Color.Empty) Then
            MyColor = MySuperNode.ForeColor
        End If

        MyBrush = New SolidBrush(MyColor)
        MyFormat = New StringFormat

        MyFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip
        MyFormat.Trimming = StringTrimming.EllipsisCharacter
        MyFormat.Alignment = StringAlignment.Center
        MyFormat.HotkeyPrefix = Drawing.Text.HotkeyPrefix.None
        ' Centred from the percentage rectangle's own top, like the value.
        MyTextY = MySuperNode.PercentageBounds.Y + CInt(MySuperNode.PercentageBounds.Height / 2) - CInt(mvarTextHeight / 2)
        MyBounds = New RectangleF(MySuperNode.PercentageBounds.X, MyTextY, MySuperNode.PercentageBounds.Width, MySuperNode.PercentageBounds.Height)

        e.Graphics.DrawString(MySuperNode.FormattedPercentage, MyFont, MyBrush, MyBounds, MyFormat)

        'Clean up
        MyBrush.Dispose()
        MyFormat.Dispose()
        If MyFont IsNot Me.Font AndAlso MyFont IsNot MySuperNode.Font Then MyFont.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a fan of lines in the child's BackColor1 from the bottom centre of the parent's
    ''' DrawBounds to points along the child's top edge.
    ''' </summary>
    Protected Overridable Sub DrawSuperLines(ByRef MyParentNode As ABCAnalysisNode, _
            ByRef MyDestinationNode As ABCAnalysisNode, _
            ByVal e As PaintEventArgs)

        Dim MyParentX1, MyParentY1, MyParentX2, MyParentY2 As Integer
        '1 is the parent node's outgoing connector
        '2 is the destination node's incoming connector

        Dim MyNumberOfDegree As Integer

        If MyParentNode Is Nothing Then Exit Sub
        If MyDestinationNode Is Nothing Then Exit Sub
        ' The parent's centre is CInt(width / 2) + Left. For a 122-pixel box at x = 0 that is x =
        ' 61, 2 pixels below the parent's bottom.
        MyParentX1 = CInt((MyParentNode.DrawBounds.Right - MyParentNode.DrawBounds.Left) / 2) + MyParentNode.DrawBounds.Left
        MyParentY1 = MyParentNode.DrawBounds.Bottom + 2
        Dim MyStep As Integer
        MyNumberOfDegree = 0
        MyStep = 0
        Dim MyPen As New Drawing.Pen(MyDestinationNode.BackColor1)
        ' Small, Medium and Large draw 60, 80 or 100 lines, two pixels apart, so the fan spans
        ' 118, 158 or 198 pixels, close to the 120, 160 or 200 base widths.
        Select Case Me.ABCNodeSize
            Case NodeSizeEnum.Small
                MyNumberOfDegree = 60
            Case NodeSizeEnum.Medium
                MyNumberOfDegree = 80
            Case NodeSizeEnum.Large
                MyNumberOfDegree = 100
        End Select
        For MyStep = 0 To MyNumberOfDegree - 1
            ' Line ends run from the child's left edge rightwards in steps of 2, 2 pixels above
            ' its top.
            MyParentX2 = MyDestinationNode.DrawBounds.Left + (MyStep * 2)
            MyParentY2 = MyDestinationNode.DrawBounds.Top - 2

            e.Graphics.DrawLine(MyPen, MyParentX1, MyParentY1, MyParentX2, MyParentY2)
        Next
        'Clean up
        MyPen.Dispose()
    End Sub

    Protected Overridable Sub DrawSuperLines(ByRef MyParentNode As ABCAnalysisNode, _
            ByRef MyDestinationLevel As ABCAnalysisLevel, _
            ByVal e As PaintEventArgs)

        Dim MyParentX1, MyParentY1, MyParentX2, MyParentY2 As Integer
        '1 is the parent node's outgoing connector
        '2 is the destination node's incoming connector

        Dim MyNumberOfDegree As Integer

        If MyDestinationLevel Is Nothing Then Exit Sub
        If MyDestinationLevel.ABCAnalysisNodes Is Nothing Then Exit Sub
        If MyDestinationLevel.ABCAnalysisNodes.Count <= 0 Then Exit Sub

        If MyParentNode Is Nothing Then Exit Sub
        MyParentX1 = CInt((MyParentNode.DrawBounds.Right - MyParentNode.DrawBounds.Left) / 2)
        Dim MyStep As Integer

        MyParentY1 = MyParentX1

        For Each MyDestinationNode As ABCAnalysisNode In MyDestinationLevel.ABCAnalysisNodes
            MyNumberOfDegree = 0
            MyStep = 0
            Dim MyPen As New Drawing.Pen(MyDestinationNode.BackColor1)
            Select Case Me.ABCNodeSize
                Case NodeSizeEnum.Small
                    MyNumberOfDegree = 60
                Case NodeSizeEnum.Medium
                    MyNumberOfDegree = 80
                Case NodeSizeEnum.Large
                    MyNumberOfDegree = 100
            End Select
            For MyStep = 0 To MyNumberOfDegree - 1
                MyParentX2 = MyDestinationNode.DrawBounds.Left + 2
                MyParentY2 = MyDestinationNode.DrawBounds.Top

                e.Graphics.DrawLine(MyPen, MyParentX1, MyParentY1, MyParentX2, MyParentY2)
            Next
            'Clean up
            MyPen.Dispose()
        Next

    End Sub

#End Region

#Region "Executing Analysis"
    ''' <summary>
    ''' One ABCAnalysisTableCell per position of the last drill-down cell set. PrepareDataArray
    ''' fills it; ExecuteAnalyis and ExecuteSelectedNode set it to Nothing before they start.
    ''' </summary>
    Private mvarDataArray As Array
    ''' <summary>
    ''' R E S U L T   T A B L E   D A T A SET
    ''' </summary>
    Public ReadOnly Property DataArray() As Array
        Get
            Return mvarDataArray
        End Get
    End Property
    ''' <summary>
    ''' Segment totals for the last drill-down. The property below creates an empty summary on first
    ''' read.
    ''' </summary>
    Private mvarABCAnalysisSummary As ABCAnalysisSummary
    Public ReadOnly Property ABCAnalysisSummary() As ABCAnalysisSummary
        Get
            If mvarABCAnalysisSummary Is Nothing Then mvarABCAnalysisSummary = New ABCAnalysisSummary
            Return mvarABCAnalysisSummary
        End Get
    End Property
    Public ReadOnly Property ABCAnalysisParameter() As ABCAnalysisParameter
        Get
            Return mvarABCAnalysisParameter
        End Get
    End Property
    ''' <summary>
    ''' First level, which ExecuteAnalyis fills with the root node; Nothing when there are no
    ''' levels.
    ''' </summary>
    Public ReadOnly Property RootLevel() As ABCAnalysisLevel
        Get
            If mvarSuperLevels Is Nothing Then Return Nothing
            If mvarSuperLevels.Count <= 0 Then Return Nothing
            Return mvarSuperLevels.Item(0)
        End Get
    End Property
    ''' <summary>
    ''' Starts a new analysis. It clears the chart, runs the parameter's MDX, and builds the root
    ''' level and node for the active member, seeding that level with the drill-down members and
    ''' descendant levels the first drill-down needs. Any exception is reported only as
    ''' ErrorExecuteAbcAnalysis.
    ''' </summary>
    Public Sub ExecuteAnalyis(ByRef MyABCAnalysisParameter As ABCAnalysisParameter)
        Try
            Dim MyMdx As String = ""
            Dim MyCellSet As CellSet
            Dim MyErrorInfo As VirtualErrorInfoBase
            Dim MyRootNode As ABCAnalysisNode

            'REMOVE ALL LEVELS
            If mvarSuperLevels.Count > 0 Then
                ' Clearing raises Clearing and Cleared, which detach the levels, relay out and
                ' repaint before the query runs.
                mvarSuperLevels.Clear()
            End If
            'RESET DATA ARRAY
            If Not mvarDataArray Is Nothing Then mvarDataArray = Nothing

            ' These guards return after the chart has been cleared, and they leave the previous
            ' parameter stored.
            If MyABCAnalysisParameter Is Nothing Then Return
            If MyABCAnalysisParameter.MemberParserObjects Is Nothing Then Return
            If MyABCAnalysisParameter.MeasureParserObjects Is Nothing Then Return
            If MyABCAnalysisParameter.MemberParserObjects.Count <= 0 Then Return
            If MyABCAnalysisParameter.MeasureParserObjects.Count <= 0 Then Return
            '=====================================================================
            '1) PREPARE MDX AND UPDATE MY PROPERTY
            MyMdx = MyABCAnalysisParameter.MDXCommand
            ' Stored before CreateRootNode runs, because that method and every later drill-down
            ' read the parameter's styles, cube and filters.
            mvarABCAnalysisParameter = MyABCAnalysisParameter
            '=====================================================================
            '2) EXECUTE ABC ANALYSIS MDX
            If MyMdx <> "" Then
                MyErrorInfo = Nothing
                ' Brackets the query so the host can show progress. Error information from the
                ' call is not examined here.
                RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.ExecutingAbcAnalysis, Nothing)
                MyCellSet = MyABCAnalysisParameter.Cube.ExecuteCellSet(MyMdx, MyErrorInfo)
                RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.DoneExecutingAbcAnalysis, Nothing)
                ' Needs a cell set with at least one position on the first axis and one member in
                ' its first tuple.
                If Not MyCellSet Is Nothing AndAlso MyCellSet.Axes(0).Positions.Count > 0 AndAlso MyCellSet.Axes(0).Positions(0).Members.Count > 0 Then

                    'UPDATE MEMBER OBJECTS
                    If Not MyCellSet.FilterAxis Is Nothing AndAlso mvarABCAnalysisParameter.FilterWithClause <> "" Then
                        ' When a filter clause is part of the query, the members on the cell set's
                        ' filter axis are handed back to the parameter.
                        mvarABCAnalysisParameter.SetFilterMembers(MyCellSet.FilterAxis)
                    End If

                    MyRootNode = Nothing

                    ' Without an active member and its level, no root node can be matched, and the
                    ' chart stays empty.
                    If MyABCAnalysisParameter.ActiveMember Is Nothing Then Return
                    'ROOT LEVEL SHOULD BE ACTIVE LEVEL
                    If MyABCAnalysisParameter.ActiveMember.Level Is Nothing Then Return
                    For Each Member As Microsoft.AnalysisServices.AdomdClient.Member In MyCellSet.Axes(0).Positions(0).Members
                        ' The root node is created when a member of the first tuple has the active
                        ' member's unique name. Its value is the first cell, formatted with 2
                        ' decimals, a leading digit, no parentheses and digit grouping, and its
                        ' percentage is fixed at 100.
                        If Member.UniqueName.Equals(MyABCAnalysisParameter.ActiveMember.UniqueName) Then
                            MyRootNode = CreateRootNode()
                            MyRootNode.Caption = Member.Caption
                            MyRootNode.Value = FormatNumber(MyCellSet.Item(0).Value, 2, TriState.True, TriState.False, TriState.True)
                            MyRootNode.Percentage = 100
                            MyRootNode.FormattedValue = FormatNumber(MyCellSet.Item(0).Value, 2, TriState.True, TriState.False, TriState.True)
                            MyRootNode.FormattedPercentage = "100%"
                            MyRootNode.Tag = MyABCAnalysisParameter.ActiveMember
                        End If
                    Next

                    'THERE SHOULD BE ROOT NODE TO DISPLAY 
                    If MyRootNode Is Nothing Then
                        Return
                    Else
                        'THERE SHOULD BE ROOT LEVEL
                        If Not MyRootNode.ABCAnalysisLevel Is Nothing Then
                            ' Stores the query on the root level and, for each parameter member,
                            ' calls AddDescendantLevels on it and adds a clone to
                            ' ABCDrilldownMembers. GetDrillDownMdx later turns those members into
                            ' WHERE filters.
                            MyRootNode.ABCAnalysisLevel.MdxCommand = MyMdx
                            Dim MyDescendants As ABCAnalysisMembers = Nothing
                            For Each MyMember As ABCAnalysisMember In MyABCAnalysisParameter.ABCAnalysisMembers
                                If MyDescendants Is Nothing Then MyDescendants = New ABCAnalysisMembers(MyABCAnalysisParameter)
                                MyMember.AddDescendantLevels(MyRootNode.ABCAnalysisLevel)
                                MyDescendants.Add(MyMember.Clone)
                            Next
                            If Not MyDescendants Is Nothing Then MyRootNode.ABCAnalysisLevel.ABCDrilldownMembers = MyDescendants
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' The analysis fails silently apart from this event; the levels already built stay in
            ' place.
            RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.ErrorExecuteAbcAnalysis, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a new Root level to the chart and gives it one node with default root styling,
    ''' overridden by the parameter's saved root style string if there is one.
    ''' </summary>
    Private Function CreateRootNode() As ABCAnalysisNode
        '======================================================================
        'ADD ROOT LEVEL FOR THIS ROOT NODE
        '----------------------------------------------------------------------
        Dim MyABCAnalysisLevel As New ABCAnalysisLevel
        MyABCAnalysisLevel.LevelType = LevelTypeEnum.Root
        ' The level is added first, so OnInsertedLevel subscribes to it and the node insertion
        ' below raises ItemInserted, which in turn subscribes to the node's own changes.
        SuperLevels.Add(MyABCAnalysisLevel)
        '======================================================================
        'CREATE ROOT NODE
        '----------------------------------------------------------------------
        Dim MyRootNode As New ABCAnalysisNode
        'ADD THIS NODE INTO ROOT LEVEL
        MyABCAnalysisLevel.ABCAnalysisNodes.Add(MyRootNode)
        'SET INITIAL NODE PROPERTIES
        MyRootNode.BackColor1 = Color.Goldenrod
        ' Default root colours and a vertical gradient. Each assignment after the insertion can
        ' raise a node change that relays out or repaints.
        MyRootNode.BackColor2 = Color.Gold
        MyRootNode.BorderColor = SystemColors.ActiveCaption
        MyRootNode.BoldSelected = True
        MyRootNode.Caption = ""
        MyRootNode.Font = New Font("Tahoma", 8)
        MyRootNode.ForeColor = SystemColors.ControlText
        MyRootNode.GradientMode = LinearGradientMode.Vertical
        MyRootNode.Image = Nothing
        MyRootNode.ImageList = Me.ImageList16Olap
        MyRootNode.ImagePosition = ImagePosition.Left
        MyRootNode.ImageIndex = 33
        MyRootNode.Tag = Nothing
        MyRootNode.Value = 0
        MyRootNode.Tag = Nothing
        MyRootNode.NodeType = NodeTypeEnum.Root
        MyRootNode.BoldSelected = False
        'SET NODE PROPERTIES FROM ROOT NODE
        If Not Me.ABCAnalysisParameter Is Nothing Then
            If Me.ABCAnalysisParameter.ItemRootNode <> "" Then
                ' The saved style string is applied last, so it overrides any default set above.
                MyRootNode.ParseString(Me.ABCAnalysisParameter.ItemRootNode)
            End If
        End If
        Return MyRootNode
    End Function

    ''' <summary>
    ''' Creates a Data node that is not yet in any level, with the data colour pair and the saved
    ''' data style. ExecuteSelectedNode fills in its caption and value before adding it.
    ''' </summary>
    Private Function CreateDataNode() As ABCAnalysisNode
        Dim MyDataNode As New ABCAnalysisNode
        'SET INITIAL NODE PROPERTIES
        MyDataNode.BackColor1 = mvarDataBackColor1
        MyDataNode.BackColor2 = mvarDataBackColor2
        MyDataNode.BorderColor = SystemColors.ActiveCaption
        MyDataNode.BoldSelected = True
        MyDataNode.Caption = ""
        MyDataNode.Font = New Font("Tahoma", 8)
        MyDataNode.ForeColor = SystemColors.ControlText
        MyDataNode.GradientMode = LinearGradientMode.Vertical
        MyDataNode.Image = Nothing
        MyDataNode.ImageList = Me.ImageList16Olap
        MyDataNode.ImagePosition = ImagePosition.Left
        MyDataNode.ImageIndex = 33
        MyDataNode.Tag = Nothing
        MyDataNode.Value = 0
        MyDataNode.Tag = Nothing
        MyDataNode.NodeType = NodeTypeEnum.Data
        MyDataNode.BoldSelected = False
        'SET NODE PROPERTIES FROM DATA NODE
        If Not Me.ABCAnalysisParameter Is Nothing Then
            If Me.ABCAnalysisParameter.ItemDataNode <> "" Then
                ' The parameter's data style string overrides the defaults above.
                MyDataNode.ParseString(Me.ABCAnalysisParameter.ItemDataNode)
            End If
        End If
        Return MyDataNode
    End Function

    ''' <summary>
    ''' Creates a Summary node with the summary colour pair and saved style. Summary nodes get no
    ''' hand cursor, cannot be drilled, and are not reported on mouse-up.
    ''' </summary>
    Private Function CreateSummaryNode() As ABCAnalysisNode
        Dim MySummaryNode As New ABCAnalysisNode
        'SET INITIAL NODE PROPERTIES
        MySummaryNode.BackColor1 = mvarSummaryBackColor1
        MySummaryNode.BackColor2 = mvarSummaryBackColor2
        MySummaryNode.BorderColor = SystemColors.ActiveCaption
        MySummaryNode.BoldSelected = True
        MySummaryNode.Caption = ""
        MySummaryNode.Font = New Font("Tahoma", 8)
        MySummaryNode.ForeColor = SystemColors.ControlText
        MySummaryNode.GradientMode = LinearGradientMode.Vertical
        MySummaryNode.Image = Nothing
        MySummaryNode.ImageList = Me.ImageList16Olap
        MySummaryNode.ImagePosition = ImagePosition.Left
        MySummaryNode.ImageIndex = 33
        MySummaryNode.Tag = Nothing
        MySummaryNode.Value = 0
        MySummaryNode.Tag = Nothing
        MySummaryNode.NodeType = NodeTypeEnum.Summary
        MySummaryNode.BoldSelected = False
        'SET NODE PROPERTIES FROM SUMMARY NODE
        If Not Me.ABCAnalysisParameter Is Nothing Then
            If Me.ABCAnalysisParameter.ItemSummaryNode <> "" Then
                MySummaryNode.ParseString(Me.ABCAnalysisParameter.ItemSummaryNode)
            End If
        End If
        Return MySummaryNode
    End Function

    ''' <summary>
    ''' Rebuilds DataArray and the segment summary from a drill-down cell set, with MyParentSum, the
    ''' drilled node's value, as the base for percentages. The toolbar stays disabled until the end.
    ''' </summary>
    Private Sub PrepareDataArray(ByRef MyCellSet As CellSet, ByRef MyParentSum As Double)
        ToolButtonSegements.Enabled = False
        ToolButtonGraph2D.Enabled = False
        ToolButtonPrint.Enabled = False
        ToolButtonConnect.Enabled = False
        '==========================================================================
        'IF RESULT TABLE WAS ALREADY INITIALIZED, RELEASE IT
        '--------------------------------------------------------------------------
        If Not mvarDataArray Is Nothing Then mvarDataArray = Nothing
        ' Early exits leave DataArray as Nothing and the Segments, Graph, Print and Connect items
        ' disabled.
        If MyCellSet Is Nothing Then Exit Sub
        '==========================================================================
        'CONTINUOUS IF THERE IS ANYTHING IN CELLSET WHICH KEEPS MY SEGMENTATION DATA
        '--------------------------------------------------------------------------
        If MyCellSet.Axes Is Nothing Then Exit Sub
        If MyCellSet.Axes(0) Is Nothing Then Exit Sub
        If MyCellSet.Axes(0).Positions Is Nothing Then Exit Sub
        If MyCellSet.Axes(0).Positions.Count <= 0 Then Exit Sub

        Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
        Dim MyPosition As Microsoft.AnalysisServices.AdomdClient.Position
        Dim MyTableCell As ABCAnalysisTableCell
        '==========================================================================
        'SET NO CALCULATED SEGMENTATION PROPERTIES AS DEFAULT INITIAL VALUES
        '--------------------------------------------------------------------------
        Try
            '==========================================================================
            'NOW EXECUTE THE QUERY 
            '-1- NO DATA YET
            '-2- NO QUERY
            RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.ReloadingDataCollection, Nothing)
            '--------------------------------------------------------------------------
            If mvarABCAnalysisSummary Is Nothing Then
                ' The summary is reused when it exists and reset, so a reference read earlier
                ' through ABCAnalysisSummary sees the new totals.
                mvarABCAnalysisSummary = New ABCAnalysisSummary
            Else
                mvarABCAnalysisSummary.Reset()
            End If
            '--------------------------------------------------------------------------
            'SET PARENT SUM 
            mvarABCAnalysisSummary.ParentSum = MyParentSum
            '--------------------------------------------------------------------------
            'PREPARE DATA ARRAY
            '(1) SET DATA ARRAY LENGTH
            mvarDataArray = Array.CreateInstance(GetType(ABCAnalysisTableCell), MyCellSet.Axes(0).Positions.Count)
            '(2) SYNCHRONIZE MEMBER PROPERTIES

            '(3) SYNCHRONIZE MEASURE VALUES as THEY ARE CALCULATED
            Dim MyIndex As Integer = 0
            ' One table cell per position, in the cell set's order. The drill-down MDX sorts by
            ' descending measure, so the segments below are cut from a ranked list.
            For Each MyPosition In MyCellSet.Axes(0).Positions
                MyLevel = Nothing
                MyTableCell = New ABCAnalysisTableCell
                ' RunningSum ends as the total of every position. Each cell's Value and
                ' FormattedValue are the cell formatted with 2 decimals and digit grouping.
                Me.mvarABCAnalysisSummary.RunningSum += CDbl(MyCellSet(MyIndex).Value)
                MyTableCell.Caption = MyPosition.Members(0).Caption
                MyTableCell.Name = MyPosition.Members(0).Name
                MyTableCell.UniqueName = MyPosition.Members(0).UniqueName
                MyTableCell.Value = FormatNumber(MyCellSet(MyIndex).Value, 2, TriState.True, TriState.False, TriState.True)
                ' Only positive values get a percentage, which is the value divided by the parent
                ' sum.
                If CDbl(MyCellSet(MyIndex).Value) > 0 Then
                    MyTableCell.Percentage = CDbl(MyCellSet(MyIndex).Value) / MyParentSum
                    MyTableCell.FormattedPercentage = FormatNumber(MyTableCell.Percentage * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
                End If
                MyTableCell.FormattedValue = FormatNumber(MyCellSet(MyIndex).Value, 2, TriState.True, TriState.False, TriState.True)

                ' The cube level is looked up by the member's level name; measure levels are not
                ' stored on the cell.
                MyLevel = ABCAnalysisParameter.Cube.LevelFromUniqueName(MyPosition.Members(0).LevelName)
                If Not MyLevel Is Nothing Then
                    If MyLevel.IsMeasureLevel = False Then
                        MyTableCell.Level = MyLevel
                    End If
                End If

                mvarDataArray.SetValue(MyTableCell, MyIndex)
                MyIndex += 1
            Next

            'NOW COLLECT ABC FOR SEGMENTS NOW
            '========================================================================
            Dim MySum As Double = 00
            ' Walks the ranked cells while adding up a running total. A segment value of 0 means
            ' that segment has not yet been reached.
            If mvarDataArray.Length > 0 Then
                For MyIndex = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                    MyTableCell = CType(mvarDataArray.GetValue(MyIndex), ABCAnalysisTableCell)
                    'ADD THIS NODE VALUE TO MY SUMMARY 80% 20%
                    MySum = MySum + MyTableCell.Value
                    '------------------------------------------------------------------------------------------------
                    'CONDITION FOR IMAGE A IS THAT NODE VALUE IS EQUAL TO OR MORE THAN 30% OF ROOT VALUE
                    '-----------------------------------------------------------------------------------------------
                    If mvarABCAnalysisSummary.SegmentValue_A = 0 Then
                        ' Segment A ends at the first row where the running total reaches 30% of
                        ' the total. SegmentNumber_A is that zero-based row index, and
                        ' SegmentValue_A is the running total including that row.
                        If MySum >= 0.3 * mvarABCAnalysisSummary.RunningSum Then
                            mvarABCAnalysisSummary.SegmentNumber_A = MyIndex
                            mvarABCAnalysisSummary.SegmentValue_A = MySum
                        End If
                    End If

                    '------------------------------------------------------------------------------------------------
                    'CONDITION FOR IMAGE B IS THAT NODE VALUE IS EQUAL TO OR MORE THAN 80% OF ROOT VALUE
                    '-----------------------------------------------------------------------------------------------
                    If mvarABCAnalysisSummary.SegmentValue_B = 0 Then
                        ' Segment B ends where the running total reaches 80%. Example with values
                        ' 50, 30, 10, 10: A is set at row 0 (number 0, value 50), and B at row 1
                        ' (number 1 − 0 = 1, value 80 − 50 = 30).
                        If MySum >= 0.8 * mvarABCAnalysisSummary.RunningSum Then
                            mvarABCAnalysisSummary.SegmentNumber_B = MyIndex - mvarABCAnalysisSummary.SegmentNumber_A
                            mvarABCAnalysisSummary.SegmentValue_B = MySum - mvarABCAnalysisSummary.SegmentValue_A
                        End If
                    End If

                Next MyIndex
                '------------------------------------------------------------------------------------------------
                'IMAGE C TAKES THE REST OF THE ROOT VALUE I.E. WHAT IS NOT IN SEGMENTS A AND B
                '-----------------------------------------------------------------------------------------------
                mvarABCAnalysisSummary.SegmentNumber_C = mvarDataArray.Length - (mvarABCAnalysisSummary.SegmentNumber_A + mvarABCAnalysisSummary.SegmentNumber_B)
                ' C takes what is left. In the example, 4 − (0 + 1) = 3 rows and 100 − (50 + 30) =
                ' 20.
                mvarABCAnalysisSummary.SegmentValue_C = mvarABCAnalysisSummary.RunningSum - (mvarABCAnalysisSummary.SegmentValue_A + mvarABCAnalysisSummary.SegmentValue_B)
            End If
        Catch ex As Exception
            ' On any failure the array is left empty and the summary reset, so the buttons below
            ' stay disabled.
            mvarDataArray = Array.CreateInstance(GetType(ABCAnalysisTableCell), 0)
            If mvarABCAnalysisSummary IsNot Nothing Then mvarABCAnalysisSummary.Reset()
            RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.ErrorExecuteAbcAnalysis, Nothing)
        End Try


        RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.DoneReloadingDataCollection, Nothing)

        ' Segments, Graph and Print are enabled only when the array holds at least one cell.
        ToolButtonSegements.Enabled = mvarDataArray.Length > 0
        ToolButtonGraph2D.Enabled = mvarDataArray.Length > 0
        ToolButtonPrint.Enabled = mvarDataArray.Length > 0
    End Sub

    ''' <summary>
    ''' Drills down from a node. It removes the levels below the node's level, builds and runs the
    ''' drill-down MDX, and adds a Data level of the top MaxNodes members plus one Summary node for
    ''' the rest. It highlights the drilled node, passes the filter context on to the new level, and
    ''' refreshes DataArray.
    ''' </summary>
    Public Sub ExecuteSelectedNode(ByRef MyABCAnalysisNode As ABCAnalysisNode, _
            Optional ByVal MyDrilldownLevelName As String = "")

        Dim MySql As String = String.Empty
        Dim MyMembers As ABCAnalysisMembers
        Dim MyMember As ABCAnalysisMember
        Dim MyCellSet As CellSet
        Dim MyErrorInfo As VirtualErrorInfoBase
        Dim MyIndex As Integer
        Dim MyAmount As Double = 0
        Dim MyRunningAmount As Double = 0

        '==========================================================================
        'IF RESULT TABLE WAS ALREADY INITIALIZED, RELEASE IT
        '--------------------------------------------------------------------------
        If Not mvarDataArray Is Nothing Then mvarDataArray = Nothing
        'EXCLUDE SUMMARY NODE
        If MyABCAnalysisNode.NodeType = NodeTypeEnum.Summary Then Exit Sub

        '======================================================================
        '1) NODE SHOULD HAVE MEMBBER FOR DRILL DOWW
        '----------------------------------------------------------------------
        'EXCLUDE NON DRILLED NODES AND ONLY MEMBER
        If MyABCAnalysisNode.Tag Is Nothing Then Exit Sub
        ' Only nodes whose Tag is exactly an ABCAnalysisMember can be drilled. Summary nodes were
        ' rejected above, and nodes with no level are rejected next.
        If MyABCAnalysisNode.Tag.GetType IsNot GetType(ABCAnalysisMember) Then Exit Sub
        '======================================================================
        '2) NODE SHOULD HAVE PARENT LEVEL
        '----------------------------------------------------------------------
        If MyABCAnalysisNode.ABCAnalysisLevel Is Nothing Then Exit Sub


        Try
            '----------------------------------------------------------------------
            'LETS SHOW CURSOR AS WAIT
            AbcAnalysisContainerControl.Cursor = Cursors.WaitCursor
            '==========================================================================
            'REMOVE ANY LEVEL WHICH IS ABOVE THIS ONE AND SYNCHRONIZE NODE CONNECTORS
            '--------------------------------------------------------------------------
            MyIndex = 0
            ' Each pass removes the level just below the node's level until none are left below
            ' it. With 4 levels and the node at index 1, level 2 is removed twice, leaving levels
            ' 0 and 1.
            MyIndex = SuperLevels.IndexOf(MyABCAnalysisNode.ABCAnalysisLevel)
            If MyIndex >= 0 Then
                For MyIndex2 As Integer = MyIndex + 1 To SuperLevels.Count - 1
                    SuperLevels.Remove(SuperLevels.Item(MyIndex + 1))
                Next
            End If
            '==========================================================================
            'PREPARE DATA ARRAY
            '(2) SYNCHRONIZE MEMBER PROPERTIES
            '(3) SYNCHRONIZE MEASURE VALUES as THEY ARE CALCULATED
            '(4) CREATE NEXT LEVEL BY LOADING MEMBERS
            RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.PreparingExecution, Nothing)
            'IMPORTANT EVENT TO REACH FOR MDX SCRIPT
            AbcAnalysisContainerControl.Cursor = Cursors.WaitCursor
            '----------------------------------------------------------------------
            MySql = GetDrillDownMdx(MyABCAnalysisNode, MyDrilldownLevelName)
            ' GetDrillDownMdx has already set WhereClause, DrilldownLevel, DrilldownMember,
            ' DrilldownHierarchy and SelectionType, so handlers of this event can read them.
            RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.DoneExecutingPreparation, Nothing)
            '----------------------------------------------------------------------
            If MySql <> "" Then
                MyErrorInfo = Nothing
                RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.ExecutingAbcAnalysis, Nothing)
                AbcAnalysisContainerControl.Cursor = Cursors.WaitCursor
                '----------------------------------------------------------------------
                MyCellSet = Me.ABCAnalysisParameter.Cube.ExecuteCellSet(MySql, MyErrorInfo)
                ' The cell set's first axis holds the member-and-measure tuples in descending
                ' measure order, and its cells are read by the same running index.
                RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.DoneExecutingAbcAnalysis, Nothing)
                '----------------------------------------------------------------------
                If Not MyCellSet Is Nothing Then
                    '==================================================================
                    'PREPARE NEXT LEVEL OUT OF CELLSET
                    '--------------------------------------------------------------------------
                    MyIndex = 0
                    ' The drilled node's value is the base for every percentage and for the
                    ' summary node's remainder.
                    MyAmount = MyABCAnalysisNode.Value
                    If MyCellSet.Axes(0).Positions.Count > 0 Then
                        Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                        '+------------------------------------------------------------------------------+
                        'LETS CREATE NEW DATA LEVEL WHICH IN FACT IS NEXT LEVEL TO HADLE
                        'AFTER SUPERNODE DRILL DOWN
                        'WHICH SHOULD BE DONE IN BOTTOM SECTION ASAP
                        '--------------------------------------------------------------------------------
                        Dim MyDataLevel As New ABCAnalysisLevel
                        ' The new level is added before its nodes, so each node added later is
                        ' subscribed to through ItemInserted.
                        MyDataLevel.LevelType = LevelTypeEnum.Data
                        SuperLevels.Add(MyDataLevel)
                        '+------------------------------------------------------------------------------+
                        'THERE IS A KNOWN FLAW THAT DRILL-DOWN MEMBER IS DISPLAYED BUT IT IS NOT 
                        'FULLY INITIALIZED; ONLY NAME IS ASSIGNED; WHICH MEANS THAT WE CAN NOT 
                        'GET LEVEL INFORMATION OUT OF IT. THE PROCESS PERFORMED BELOW TRIES TO FIX
                        'THIS FLAW BY COMPLETING THAT MEMBER SO FROM NOW ON DRILL DOWN NODE
                        'WILL HAVE VALID MEMBER PROPERTIES INSIDE IT.

                        MyMembers = New ABCAnalysisMembers(Me.ABCAnalysisParameter)

                        '+-----------------------------------------------------------------------------+
                        'LOADING LEVELS 
                        '------------------------------------------------------------------------------
                        For Each MyPosition As Microsoft.AnalysisServices.AdomdClient.Position In MyCellSet.Axes(0).Positions
                            'NO WE REACH NUMBER OF NODES SET BY USER
                            If True = (MyIndex < MaxNodes) Then
                                ' The first MaxNodes positions become data nodes. Their ParentNode
                                ' is the drilled node, which makes DrawSuperNodeBorder draw
                                ' connectors up to it.
                                Dim MyNextLevelNode As ABCAnalysisNode = CreateDataNode()
                                MyNextLevelNode.ParentNode = MyABCAnalysisNode
                                ' Every non-measure member of each tuple is collected, across all
                                ' positions, into MyMembers. That list later becomes the new
                                ' level's drill-down members.
                                For Each MyMemberUnique As Microsoft.AnalysisServices.AdomdClient.Member In MyPosition.Members
                                    MyLevel = Nothing
                                    Dim MyMemberServer As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = Nothing
                                    MyLevel = Me.ABCAnalysisParameter.Cube.LevelFromUniqueName(MyMemberUnique.LevelName)
                                    If Not MyLevel Is Nothing Then
                                        If MyLevel.IsMeasureLevel = False Then
                                            'ADD THIS MEMBER INTO CHILD NODES
                                            MyMember = New ABCAnalysisMember(Me.ABCAnalysisParameter)
                                            MyMember.Level = MyLevel
                                            MyMember.Name = MyMemberUnique.Name
                                            MyMember.UniqueName = MyMemberUnique.UniqueName
                                            MyMember.Caption = MyMemberUnique.Caption
                                            MyMembers.Add(MyMember)
                                        End If
                                        'REMAIN IN THIS LEVEL TO FIND A MATCH LEVEL UNIQUE MEMBER NAME IN MY CHILD NODES 
                                        'AND ADD THAT CHILD NODE AS SELECTED ONE. SELECTED NODE SHOULD BE SO BOLD I.E.
                                        'HIGHLIGHTED UNDER ALL CIRCUMSTANCES
                                    End If
                                Next
                                MyNextLevelNode.Caption = MyPosition.Members(0).Caption
                                ' The node's Tag becomes a clone of the collected member that
                                ' matches the tuple's first member, which is what makes the node
                                ' drillable itself.
                                If MyNextLevelNode.Tag Is Nothing AndAlso MyMembers.Count > 0 Then
                                    For Each MyDescendValue As ABCAnalysisMember In MyMembers
                                        If MyDescendValue.UniqueName.Equals(MyPosition.Members(0).UniqueName) Then
                                            MyNextLevelNode.Tag = MyDescendValue.Clone
                                            Exit For
                                        End If
                                    Next
                                End If
                                ' The running amount covers only the shown nodes, so the summary
                                ' can take the remainder. Only positive values get a percentage
                                ' against the parent amount.
                                MyRunningAmount = MyRunningAmount + CDbl(MyCellSet(MyIndex).Value)
                                MyNextLevelNode.Value = FormatNumber(MyCellSet(MyIndex).Value, 2, TriState.True, TriState.False, TriState.True)
                                If CDbl(MyCellSet(MyIndex).Value) > 0 Then
                                    MyNextLevelNode.Percentage = CDbl(MyCellSet(MyIndex).Value) / MyAmount
                                    MyNextLevelNode.FormattedPercentage = FormatNumber(MyNextLevelNode.Percentage * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
                                End If
                                MyNextLevelNode.FormattedValue = FormatNumber(MyCellSet(MyIndex).Value, 2, TriState.True, TriState.False, TriState.True)
                                MyDataLevel.ABCAnalysisNodes.Add(MyNextLevelNode)
                            Else
                                'OPPS, WE REACH NUMBER OF NODES BY USER
                                If True = (MyIndex = MaxNodes) Then
                                    Dim MySummaryNode As ABCAnalysisNode = CreateSummaryNode()
                                    ' Exactly one summary node is added, at position MaxNodes;
                                    ' later positions are skipped. With MaxNodes 3 and 10
                                    ' positions the caption reads "Remaining 7 node(s)".
                                    MySummaryNode.Caption = "Remaining " & FormatNumber(MyCellSet.Axes(0).Positions.Count - MyIndex, 0, TriState.True, TriState.False, TriState.True) & " node(s)"
                                    ' The remainder is measured against the parent's value, not
                                    ' the query total. With a parent of 1000 and shown values 400,
                                    ' 250 and 150, the summary gets 200, which is 20%.
                                    MySummaryNode.Value = MyAmount - MyRunningAmount
                                    MySummaryNode.FormattedValue = FormatNumber(MySummaryNode.Value, 2, TriState.True, TriState.False, TriState.True)
                                    If MySummaryNode.Value > 0 Then
                                        MySummaryNode.Percentage = MySummaryNode.Value / MyAmount
                                        MySummaryNode.FormattedPercentage = FormatNumber(MySummaryNode.Percentage * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
                                    End If
                                    '----------------------------------------------------------------------------------
                                    'LETS FORMAT HERE SHORT TOOL TIP TO CONTAIN AT LEAST FIRST ITEM MEMBER INFORMATION
                                    '----------------------------------------------------------------------------------
                                    Dim ABCShortToolTip As String = String.Empty
                                    ' The summary tooltip takes its level and hierarchy from the
                                    ' first data node's member, combined with the summary's own
                                    ' caption, value and percentage.
                                    If MyDataLevel.ABCAnalysisNodes.Count > 0 Then
                                        If MyDataLevel.ABCAnalysisNodes.Item(0) IsNot Nothing Then
                                            If MyDataLevel.ABCAnalysisNodes.Item(0).Tag IsNot Nothing Then
                                                If MyDataLevel.ABCAnalysisNodes.Item(0).Tag.GetType Is GetType(ABCAnalysisMember) Then
                                                    MyMember = CType(MyDataLevel.ABCAnalysisNodes.Item(0).Tag, ABCAnalysisMember)
                                                    ABCShortToolTip += "Member name           : " & MySummaryNode.Caption & vbCrLf
                                                    ABCShortToolTip += "Level name               : " & CType(MyMember.Level, BaseOlapElement).Caption & vbCrLf
                                                    ABCShortToolTip += "Member value           : " & MySummaryNode.FormattedValue & vbCrLf
                                                    ABCShortToolTip += "Member percentage : " & MySummaryNode.FormattedPercentage & vbCrLf
                                                    ABCShortToolTip += "Active hierarchy        : " & MyMember.HeirarchyName
                                                End If
                                            End If
                                        End If
                                    End If
                                    MySummaryNode.SetShortToolTIp(ABCShortToolTip)
                                    '----------------------------------------------------------------------------------
                                    MyDataLevel.ABCAnalysisNodes.Add(MySummaryNode)
                                Else
                                    'SKIP ALL ADDITIONAL MEMBERS AFTER MAX NODES 
                                End If
                            End If
                            MyIndex += 1
                        Next
                        If Not MyDataLevel Is Nothing Then
                            ' The query is stored on the new level even when it has no nodes.
                            MyDataLevel.MdxCommand = MySql
                            If MyDataLevel.ABCAnalysisNodes.Count > 0 Then
                                '+----------------------------------------------------------------------------------------+
                                'SEARCH IN ALL PARENT NODES IN ACTIVE (PREVIOUS) LEVEL FOR WHICH WE HAVE KNOWN THAT IT 
                                'WAS JUST HIT BY DRILL-DOWN (SELECTION) AND FOR THAT NODE SUBCLASS NODE.NODETYPE WHICH 
                                'IDICATE THAT THIS NODE WAS PARENT SHOULD BE PROMOTED TO ITS DEFAULT/INITIAL STATE; 
                                'WHICH IS JUST NODE PROPERTY RESET
                                If Not MyABCAnalysisNode.ABCAnalysisLevel Is Nothing AndAlso MyABCAnalysisNode.ABCAnalysisLevel.ABCAnalysisNodes.Count > 0 Then
                                    ' Every Data node beside the drilled one loses its Parent
                                    ' highlight and gets the data colours and style back. The
                                    ' drilled node is then marked below, so only one node per
                                    ' level stays highlighted.
                                    For Each mySiblingNode As ABCAnalysisNode In MyABCAnalysisNode.ABCAnalysisLevel.ABCAnalysisNodes
                                        If mySiblingNode.NodeType = NodeTypeEnum.Data Then
                                            mySiblingNode.NodeSubType = NodeTypeEnum.None
                                            mySiblingNode.BackColor1 = mvarDataBackColor1
                                            mySiblingNode.BackColor2 = mvarDataBackColor2
                                            If Me.ABCAnalysisParameter.ItemDataNode <> "" Then
                                                mySiblingNode.ParseString(Me.ABCAnalysisParameter.ItemDataNode)
                                            End If
                                        End If
                                    Next
                                End If
                                '+-----------------------------------------------------------------------------------------------------------+
                                'ASSIGNED THAT BUSINESS RULE TO PARENT NODE (ANCESTOR)
                                'SO THIS NODE BECOMES NODETYPE.SUBNODETYPE.PARENT (ANCESTOR) AND ARE THEN ASSIGNED PARENT PROPERTIES
                                'AS PARENT NODE IS SELECTED ONE, BOLD PROPERTIES CHOOSEN IN VISUAL BASIC WILL BE APPLIED 
                                If MyABCAnalysisNode.NodeType <> NodeTypeEnum.Root Then
                                    ' A drilled data node becomes the highlighted parent; the root
                                    ' keeps its own look.
                                    MyABCAnalysisNode.NodeSubType = NodeTypeEnum.Parent
                                    MyABCAnalysisNode.BackColor1 = mvarParentBackColor1
                                    MyABCAnalysisNode.BackColor2 = mvarParentBackColor2
                                    If Me.ABCAnalysisParameter.ItemParentNode <> "" Then
                                        MyABCAnalysisNode.ParseString(Me.ABCAnalysisParameter.ItemParentNode)
                                    End If
                                End If
                                '+-----------------------------------------------------------------------------------------------------------------------------+
                                'INITIALIZE DELIVERRED LEVEL FACTORS VARIABLE MYABCDESCENDANTLEVELS
                                '+-----------------------------------------------------------------------------------------------------------------------------+
                                'AT THIS POINT WE HAVE MY ORIGINAL BASE MDX SCRIPT, DRILLDOWN MEMBERS (ALL) COLLECTION INITIALIZED IN PARAMETERS
                                'NOW WE ONLY NEED TO ADD EVERY SINGLE MEMBER FROM LAST DRILLDOWN MEMBERS (ALL; EXCEPT TARGET ONE)
                                If MyMembers.Count > 0 Then
                                    ' Descendant levels for the new level are registered from each
                                    ' member just collected.
                                    For Each MyABCDrilldownMember As ABCAnalysisMember In MyMembers
                                        MyABCDrilldownMember.AddDescendantLevels(MyDataLevel)
                                    Next
                                End If
                                'ADD REST FROM PREVIOUS COLLECTION
                                If Not MyABCAnalysisNode.ABCAnalysisLevel.ABCAnalysisDescendantLevels Is Nothing AndAlso MyABCAnalysisNode.ABCAnalysisLevel.ABCAnalysisDescendantLevels.Count > 0 Then
                                    ' Descendant levels of the previous level are cloned onto the
                                    ' new one, except those in the drilled member's hierarchy,
                                    ' which the new level now covers.
                                    For MyIndex = 0 To MyABCAnalysisNode.ABCAnalysisLevel.ABCAnalysisDescendantLevels.Count - 1
                                        If Not MyABCAnalysisNode.ABCAnalysisLevel.ABCAnalysisDescendantLevels.Item(MyIndex).HeirarchyUniqueName.Equals( _
                                            CType(MyABCAnalysisNode.Tag, ABCAnalysisMember).HeirarchyUniqueName) Then
                                            MyDataLevel.ABCAnalysisDescendantLevels.Add(MyABCAnalysisNode.ABCAnalysisLevel.ABCAnalysisDescendantLevels.Item(MyIndex).Clone(MyDataLevel))
                                        End If
                                    Next
                                End If
                                'ADD REST FROM PREVIOUS COLLECTION
                                If Not MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers Is Nothing AndAlso MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Count > 0 Then
                                    ' The previous level's drill-down members from other
                                    ' hierarchies are appended, so the next drill keeps filtering
                                    ' on them.
                                    For MyIndex = 0 To MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Count - 1
                                        If Not MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Item(MyIndex).HeirarchyUniqueName.Equals( _
                                            CType(MyABCAnalysisNode.Tag, ABCAnalysisMember).HeirarchyUniqueName) Then
                                            MyMembers.Add(MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Item(MyIndex).Clone)
                                        End If
                                    Next
                                End If
                            End If
                            ' GetDrillDownMdx reads this list when a node of the new level is
                            ' drilled.
                            MyDataLevel.ABCDrilldownMembers = MyMembers
                        End If

                        ' DataArray and the segment summary are rebuilt from the same cell set,
                        ' with the drilled node's value as the parent sum.
                        PrepareDataArray(MyCellSet, MyAmount)
                    End If
                Else
                    ' A Nothing cell set with error information raises the error event and shows
                    ' the server's description in a message box.
                    If Not MyErrorInfo Is Nothing Then
                        RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.ErrorExecuteAbcAnalysis, Nothing)
                        MessageBox.Show(MyErrorInfo.Description)
                    End If
                End If
            Else
                ' An empty command means GetDrillDownMdx found something missing: parameter, cube,
                ' measure, member, level or next level.
                RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.ErrorPreparingExecution, Nothing)
            End If
            AbcAnalysisContainerControl.Cursor = Cursors.Default
        Catch ex As Exception
            RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.ErrorExecuteAbcAnalysis, Nothing)
            AbcAnalysisContainerControl.Cursor = Cursors.Default
        End Try
        ' The wait cursor is cleared on every path, including after an exception.
        AbcAnalysisContainerControl.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Pipe-separated column clause of the form NON EMPTY { measure } ON AXIS(0); empty when no
    ''' measure is set.
    ''' </summary>
    Public ReadOnly Property ColumnClause() As String
        Get
            Dim MyMemberText As String
            MyMemberText = ""
            If Me.ABCAnalysisParameter.ABCAnalysisMeasure Is Nothing Then Return MyMemberText
            If Me.ABCAnalysisParameter.ABCAnalysisMeasure.Measure Is Nothing Then Return MyMemberText
            MyMemberText += "NON EMPTY|"
            MyMemberText += "{|"
            MyMemberText += Me.ABCAnalysisParameter.ABCAnalysisMeasure.Measure.UniqueName & "|"
            MyMemberText += "}|"

            MyMemberText += "ON AXIS(0)|"
            Return MyMemberText
        End Get
    End Property
    ''' <summary>
    ''' Pipe-separated WHERE clause of the last drill-down; empty when it had no filter members.
    ''' </summary>
    Private mvarWhereClause As String = ""
    Public ReadOnly Property WhereClause() As String
        Get
            Return mvarWhereClause
        End Get
    End Property
    ''' <summary>
    ''' Level that the last drill-down expanded to: the member's next level, or the level name
    ''' passed in.
    ''' </summary>
    Private mvarDrilldownLevel As String = ""
    Public ReadOnly Property DrilldownLevel() As String
        Get
            Return mvarDrilldownLevel
        End Get
    End Property
    ''' <summary>
    ''' Unique name of the member that the last drill-down started from.
    ''' </summary>
    Private mvarDrilldownMember As String = ""
    Public ReadOnly Property DrilldownMember() As String
        Get
            Return mvarDrilldownMember
        End Get
    End Property
    ''' <summary>
    ''' Hierarchy unique name of that member.
    ''' </summary>
    Private mvarDrilldownHierarchy As String = ""
    Public ReadOnly Property DrilldownHierarchy() As String
        Get
            Return mvarDrilldownHierarchy
        End Get
    End Property
    ''' <summary>
    ''' Unique name of the analysed measure, or empty when none is set.
    ''' </summary>
    Public ReadOnly Property MeasureName() As String
        Get
            If Me.ABCAnalysisParameter.ABCAnalysisMeasure Is Nothing Then Return String.Empty
            If Me.ABCAnalysisParameter.ABCAnalysisMeasure.Measure Is Nothing Then Return String.Empty
            Return Me.ABCAnalysisParameter.ABCAnalysisMeasure.Measure.UniqueName
        End Get
    End Property
    ''' <summary>
    ''' Member when the last drill-down went to the member's next level, Level when an explicit
    ''' level name was given, and None after a build that stopped early.
    ''' </summary>
    Private mvarSelectionType As SelectionEnum
    Public ReadOnly Property SelectionType() As SelectionEnum
        Get
            Return mvarSelectionType
        End Get
    End Property
    ''' <summary>
    ''' Builds the drill-down query for a node's member as pipe-separated pieces, then passes the
    ''' text through Helper.OptimizeMdxCommand. It also records the clause parts in the public
    ''' drill-down properties.
    ''' </summary>
    Private Function GetDrillDownMdx(ByRef MyABCAnalysisNode As ABCAnalysisNode, Optional ByVal MyDrilldownLevelName As String = "") As String
        '======================================================================
        'CREATE MDX AS FOLLOWS
        '(1) USE ORIGINAL SELECTION FORM SCRIPT CREATED BY PARAMETER
        Dim MyABCFilterMembers As ABCAnalysisFilterMembers
        Dim MyABCMember As ABCAnalysisMember
        '(2)IF CURRENT LEVEL IS ONE OF DRILL DOWNS, THEN PREPARE NEXT LEVEL MEMBERS
        Dim MyDrillDownLayers As String = ""
        '(3)THEN ADD DISPLAY ALL DESCENDANTS WITH SPECIFIED LAYER VALUE
        Dim MyWhereLayers As String = ""
        Dim MySelectionClause As String = ""

        ' The public parts are cleared first, so a build that stops early leaves them empty.
        mvarWhereClause = ""
        mvarDrilldownLevel = ""
        mvarDrilldownMember = ""
        mvarDrilldownHierarchy = ""
        mvarSelectionType = SelectionEnum.None

        '----------------------------------------------------------------------
        'THERE SHOULD BBE PARAMETER AND CUBE OBJECTS ASSIGNED PREVIOUSLY
        If Me.ABCAnalysisParameter Is Nothing Then Return MyDrillDownLayers
        ' Each missing prerequisite returns an empty string, which ExecuteSelectedNode reports as
        ' ErrorPreparingExecution.
        If Me.ABCAnalysisParameter.Cube Is Nothing Then Return MyDrillDownLayers
        '----------------------------------------------------------------------
        'THERE SHOULD BBE MEASURE DEFINED
        If Me.ABCAnalysisParameter.ABCAnalysisMeasure Is Nothing Then Return MyDrillDownLayers
        If Me.ABCAnalysisParameter.ABCAnalysisMeasure.Measure Is Nothing Then Return MyDrillDownLayers

        '----------------------------------------------------------------------
        'LETS TAKE SELECTION PARAMETERS
        '----------------------------------------------------------------------
        'ABC ANALYSIS NODE SHOULD HAVE MEMBER VALUE IN IT
        If MyABCAnalysisNode.Tag Is Nothing Then Return MyDrillDownLayers
        If MyABCAnalysisNode.Tag.GetType IsNot GetType(ABCAnalysisMember) Then Return MyDrillDownLayers
        MyABCMember = CType(MyABCAnalysisNode.Tag, ABCAnalysisMember)
        '----------------------------------------------------------------------
        'AND THAT MEMBER SHOULD HAVE LEVEL
        If MyABCMember.Level Is Nothing Then Return MyDrillDownLayers
        ' A member on the lowest level has no next level and cannot be drilled by member.
        If MyABCMember.Level.NextLevel Is Nothing Then Return MyDrillDownLayers


        MyABCFilterMembers = New ABCAnalysisFilterMembers(Me.ABCAnalysisParameter)

        'LETS CREATE DRILLED DOWN SELECTION CLAUSE 
        'WHILE SKIPPING ANY MEMBER HERE WHICH WAS ALREADY ADDED PREVIOUSLY  
        If MyDrilldownLevelName = "" Then
            ' Drilling by member targets the next level. Filter members from the drilled member's
            ' own hierarchy are left out, because MDX does not allow a hierarchy on an axis and in
            ' the WHERE tuple at once.
            mvarSelectionType = SelectionEnum.Member
            mvarDrilldownLevel = MyABCMember.Level.NextLevel.UniqueName
            '+--------------------------------------------------------------------------------------------+
            'LETS TRY TO SKIP HIERARCHY OF AN ARROW-DRIVEN NODE IN HERE
            'ON EACH LOOP, VALIDATE SECOND HIERARCY TO FIND IF THIS ATTRIBUTE TYPE WAS USED 
            'PREVIOUSLSY AND OF SO THEN SKIP THAT SELECTION
            '------------------------------------------------------------------------------------------------
            If MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers IsNot Nothing AndAlso _
                MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Count > 0 Then
                For MyIndex As Integer = 0 To MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Count - 1
                    'IF THIS NODE WAS PREVIOUSKY INSIDE PESSIMISTIC FILTER 
                    '==================================================================================================================================
                    'BUT WE STILL HAVE STANDARD CONDITION HERE
                    ' VALUE x ** USED ** NOT EQUAL TO VALUE A 
                    '==================================================================================================================================
                    If Not MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Item(MyIndex).HeirarchyUniqueName.Equals(MyABCMember.HeirarchyUniqueName) Then
                        MyABCFilterMembers.Add(MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Item(MyIndex).GetABCAnalysisFilterMember)
                    End If
                Next
            End If
        Else
            ' With an explicit level name, every drill-down member of the current level becomes a
            ' filter, with no hierarchy check.
            mvarSelectionType = SelectionEnum.Level
            mvarDrilldownLevel = MyDrilldownLevelName
            If MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers IsNot Nothing AndAlso _
                MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Count > 0 Then
                For MyIndex As Integer = 0 To MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Count - 1
                    'IF THIS NODE WAS PREVIOUSKY INSIDE PESSIMISTIC FILTER 
                    '==================================================================================================================================
                    'BUT WE STILL HAVE STANDARD CONDITION HERE
                    ' VALUE x ** USED ** NOT EQUAL TO VALUE A 
                    '==================================================================================================================================
                    MyABCFilterMembers.Add(MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Item(MyIndex).GetABCAnalysisFilterMember)
                Next
            End If
        End If

        ' The parameter's own filter members are appended after the level's drill-down filters.
        mvarDrilldownMember = MyABCMember.UniqueName
        mvarDrilldownHierarchy = MyABCMember.HeirarchyUniqueName
        'ADD EXISTING FILTER MEMBER HERE
        If Not Me.ABCAnalysisParameter.ABCAnalysisFilterMembers Is Nothing AndAlso _
            Me.ABCAnalysisParameter.ABCAnalysisFilterMembers.Count > 0 Then
            For MyIndex As Integer = 0 To Me.ABCAnalysisParameter.ABCAnalysisFilterMembers.Count - 1
                MyABCFilterMembers.Add(Me.ABCAnalysisParameter.ABCAnalysisFilterMembers.Item(MyIndex))
            Next
        End If

        'ADD NEXT LEVEL ITEMS
        MyDrillDownLayers = ""


        ' The selection reads: Order( TopCount( { Descendants( member, level, SELF ) } * { measure
        ' }, MaxMembers, measure ), measure, BDESC ). SELF keeps only the members at the target
        ' level, and BDESC sorts them by the measure, ignoring the hierarchy.
        MyDrillDownLayers += "Order|"
        MyDrillDownLayers += "(|"
        MyDrillDownLayers += "TopCount|"
        MyDrillDownLayers += "(|"
        MyDrillDownLayers += "{|"
        MyDrillDownLayers += "Descendants|"
        MyDrillDownLayers += "(|"
        MyDrillDownLayers += MyABCMember.UniqueName & ",|"
        MyDrillDownLayers += mvarDrilldownLevel & ",|"
        MyDrillDownLayers += "SELF|"
        MyDrillDownLayers += ")|"
        MyDrillDownLayers += "}|"
        MyDrillDownLayers += " * |"

        '* **************************************************
        MyDrillDownLayers += "{" & Me.ABCAnalysisParameter.ABCAnalysisMeasure.Measure.UniqueName & "}|"
        '* **************************************************

        MyDrillDownLayers += "," & MaxMembers & "|"
        '* **************************************************
        MyDrillDownLayers += "," & Me.ABCAnalysisParameter.ABCAnalysisMeasure.Measure.UniqueName & "|"
        '* **************************************************

        MyDrillDownLayers += "),|"
        MyDrillDownLayers += Me.ABCAnalysisParameter.ABCAnalysisMeasure.Measure.UniqueName & ", |"
        MyDrillDownLayers += "BDESC|"
        MyDrillDownLayers += ")|"

        'BASE MDX SHOULD BE INITIAL SCRIPT
        MySelectionClause = MyDrillDownLayers

        ' Example result: SELECT NON EMPTY ( Order(...) ) ON COLUMNS FROM [cube] WHERE ( f1, f2 ),
        ' with the pieces joined by pipes.
        MyDrillDownLayers = "SELECT|NON EMPTY|"
        MyDrillDownLayers += "(|" & MySelectionClause & ")|"
        MyDrillDownLayers += "ON COLUMNS|"
        MyDrillDownLayers += "FROM|[" & Me.ABCAnalysisParameter.Cube.Name & "]|"


        'ADD WHERE CLAUSE IF PRESENT
        If Not MyABCFilterMembers Is Nothing AndAlso MyABCFilterMembers.Count > 0 Then
            ' The WHERE tuple lists the filter unique names separated by commas, with no comma
            ' after the last.
            MyWhereLayers = "(|"

            For MyIndex As Integer = 0 To MyABCFilterMembers.Count - 1
                If MyIndex = MyABCFilterMembers.Count - 1 Then
                    MyWhereLayers += MyABCFilterMembers.Item(MyIndex).UniqueName & "|"
                Else
                    MyWhereLayers += MyABCFilterMembers.Item(MyIndex).UniqueName & ",|"
                End If
            Next
            MyWhereLayers += ")|"

            '----------------------------------------------------------------------
            mvarWhereClause = "WHERE|" & MyWhereLayers
            '----------------------------------------------------------------------

            MyDrillDownLayers += "WHERE|" & MyWhereLayers

        End If
        'ADD WITH CLAUSE IF PRESENT
        If Me.ABCAnalysisParameter.WithClause <> "" Then
            ' The parameter's WITH clause goes in front of the whole query.
            MyDrillDownLayers = Me.ABCAnalysisParameter.WithClause & "|" & MyDrillDownLayers
        End If

        ' The returned text is whatever Helper.OptimizeMdxCommand makes of the pipe-separated
        ' command.
        MyDrillDownLayers = Helper.OptimizeMdxCommand(MyDrillDownLayers)

        Return MyDrillDownLayers

    End Function

    Private Function GetDrillDownMdx1(ByRef MyABCAnalysisNode As ABCAnalysisNode, Optional ByVal MyDrilldownLevelName As String = "") As String
        '======================================================================
        'CREATE MDX AS FOLLOWS
        '(1) USE ORIGINAL SELECTION FORM SCRIPT CREATED BY PARAMETER
        Dim MyABCFilterMembers As ABCAnalysisFilterMembers
        Dim MyABCMember As ABCAnalysisMember
        '(2)IF CURRENT LEVEL IS ONE OF DRILL DOWNS, THEN PREPARE NEXT LEVEL MEMBERS
        Dim MyDrillDownLayers As String = String.Empty
        '(3)THEN ADD DISPLAY ALL DESCENDANTS WITH SPECIFIED LAYER VALUE
        Dim MyWhereLayers As String = String.Empty
        Dim MySelectionClause As String = String.Empty

        mvarWhereClause = ""
        mvarDrilldownLevel = ""
        mvarDrilldownMember = ""
        mvarDrilldownHierarchy = ""
        mvarSelectionType = SelectionEnum.None

        '----------------------------------------------------------------------
        'THERE SHOULD BBE PARAMETER AND CUBE OBJECTS ASSIGNED PREVIOUSLY
        If Me.ABCAnalysisParameter Is Nothing Then Return MyDrillDownLayers
        If Me.ABCAnalysisParameter.Cube Is Nothing Then Return MyDrillDownLayers
        '----------------------------------------------------------------------
        'THERE SHOULD BBE MEASURE DEFINED
        If Me.ABCAnalysisParameter.ABCAnalysisMeasure Is Nothing Then Return MyDrillDownLayers
        If Me.ABCAnalysisParameter.ABCAnalysisMeasure.Measure Is Nothing Then Return MyDrillDownLayers

        '----------------------------------------------------------------------
        'LETS TAKE SELECTION PARAMETERS
        '----------------------------------------------------------------------
        'ABC ANALYSIS NODE SHOULD HAVE MEMBER VALUE IN IT
        If MyABCAnalysisNode.Tag Is Nothing Then Return MyDrillDownLayers
        If MyABCAnalysisNode.Tag.GetType IsNot GetType(ABCAnalysisMember) Then Return MyDrillDownLayers
        MyABCMember = CType(MyABCAnalysisNode.Tag, ABCAnalysisMember)
        '----------------------------------------------------------------------
        'AND THAT MEMBER SHOULD HAVE LEVEL
        If MyABCMember.Level Is Nothing Then Return MyDrillDownLayers
        If MyABCMember.Level.NextLevel Is Nothing Then Return MyDrillDownLayers


        MyABCFilterMembers = New ABCAnalysisFilterMembers(Me.ABCAnalysisParameter)

        'LETS CREATE DRILLED DOWN SELECTION CLAUSE 
        'WHILE SKIPPING ANY MEMBER HERE WHICH WAS ALREADY ADDED PREVIOUSLY  
        If MyDrilldownLevelName = "" Then
            mvarSelectionType = SelectionEnum.Member
            mvarDrilldownLevel = MyABCMember.Level.NextLevel.UniqueName
            '+--------------------------------------------------------------------------------------------+
            'LETS TRY TO SKIP HIERARCHY OF AN ARROW-DRIVEN NODE IN HERE
            'ON EACH LOOP, VALIDATE SECOND HIERARCY TO FIND IF THIS ATTRIBUTE TYPE WAS USED 
            'PREVIOUSLSY AND OF SO THEN SKIP THAT SELECTION
            '------------------------------------------------------------------------------------------------
            If MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers IsNot Nothing AndAlso _
                MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Count > 0 Then
                For MyIndex As Integer = 0 To MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Count - 1
                    'IF THIS NODE WAS PREVIOUSKY INSIDE PESSIMISTIC FILTER 
                    '==================================================================================================================================
                    'BUT WE STILL HAVE STANDARD CONDITION HERE
                    ' VALUE x ** USED ** NOT EQUAL TO VALUE A 
                    '==================================================================================================================================
                    If Not MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Item(MyIndex).HeirarchyUniqueName.Equals(MyABCMember.HeirarchyUniqueName) Then
                        MyABCFilterMembers.Add(MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Item(MyIndex).GetABCAnalysisFilterMember)
                    End If
                Next
            End If
        Else
            mvarSelectionType = SelectionEnum.Level
            mvarDrilldownLevel = MyDrilldownLevelName
            If MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers IsNot Nothing AndAlso _
                MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Count > 0 Then
                For MyIndex As Integer = 0 To MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Count - 1
                    'IF THIS NODE WAS PREVIOUSKY INSIDE PESSIMISTIC FILTER 
                    '==================================================================================================================================
                    'BUT WE STILL HAVE STANDARD CONDITION HERE
                    ' VALUE x ** USED ** NOT EQUAL TO VALUE A 
                    '==================================================================================================================================
                    MyABCFilterMembers.Add(MyABCAnalysisNode.ABCAnalysisLevel.ABCDrilldownMembers.Item(MyIndex).GetABCAnalysisFilterMember)
                Next
            End If
        End If

        mvarDrilldownMember = MyABCMember.UniqueName
        mvarDrilldownHierarchy = MyABCMember.HeirarchyUniqueName
        'ADD EXISTING FILTER MEMBER HERE
        If Not Me.ABCAnalysisParameter.ABCAnalysisFilterMembers Is Nothing AndAlso _
            Me.ABCAnalysisParameter.ABCAnalysisFilterMembers.Count > 0 Then
            For MyIndex As Integer = 0 To Me.ABCAnalysisParameter.ABCAnalysisFilterMembers.Count - 1
                MyABCFilterMembers.Add(Me.ABCAnalysisParameter.ABCAnalysisFilterMembers.Item(MyIndex))
            Next
        End If

        'ADD NEXT LEVEL ITEMS
        MyDrillDownLayers = ""


        MyDrillDownLayers += "Order|"
        MyDrillDownLayers += "(|"
        MyDrillDownLayers += "TopCount|"
        MyDrillDownLayers += "(|"
        MyDrillDownLayers += "{|"
        MyDrillDownLayers += "Descendants|"
        MyDrillDownLayers += "(|"
        MyDrillDownLayers += MyABCMember.UniqueName & ",|"
        MyDrillDownLayers += mvarDrilldownLevel & ",|"
        MyDrillDownLayers += "SELF|"
        MyDrillDownLayers += ")|"
        MyDrillDownLayers += "}|"
        MyDrillDownLayers += " * |"

        '* **************************************************
        MyDrillDownLayers += "{" & Me.ABCAnalysisParameter.ABCAnalysisMeasure.Measure.UniqueName & "}|"
        '* **************************************************

        MyDrillDownLayers += "," & MaxMembers & "|"
        '* **************************************************
        MyDrillDownLayers += "," & Me.ABCAnalysisParameter.ABCAnalysisMeasure.Measure.UniqueName & "|"
        '* **************************************************

        MyDrillDownLayers += "),|"
        MyDrillDownLayers += Me.ABCAnalysisParameter.ABCAnalysisMeasure.Measure.UniqueName & ", |"
        MyDrillDownLayers += "BDESC|"
        MyDrillDownLayers += ")|"

        'BASE MDX SHOULD BE INITIAL SCRIPT
        MySelectionClause = MyDrillDownLayers

        MyDrillDownLayers = "SELECT|NON EMPTY|"
        MyDrillDownLayers += "(|" & MySelectionClause & ")|"
        MyDrillDownLayers += "ON COLUMNS|"
        MyDrillDownLayers += "FROM|[" & Me.ABCAnalysisParameter.Cube.Name & "]|"


        'ADD WHERE CLAUSE IF PRESENT
        If Not MyABCFilterMembers Is Nothing AndAlso MyABCFilterMembers.Count > 0 Then
            MyWhereLayers = "(|"

            For MyIndex As Integer = 0 To MyABCFilterMembers.Count - 1
                If MyIndex = MyABCFilterMembers.Count - 1 Then
                    MyWhereLayers += MyABCFilterMembers.Item(MyIndex).UniqueName & "|"
                Else
                    MyWhereLayers += MyABCFilterMembers.Item(MyIndex).UniqueName & ",|"
                End If
            Next
            MyWhereLayers += ")|"

            '----------------------------------------------------------------------
            mvarWhereClause = "WHERE|" & MyWhereLayers
            '----------------------------------------------------------------------

            MyDrillDownLayers += "WHERE|" & MyWhereLayers

        End If
        'ADD WITH CLAUSE IF PRESENT
        If Me.ABCAnalysisParameter.WithClause <> "" Then
            MyDrillDownLayers = Me.ABCAnalysisParameter.WithClause & "|" & MyDrillDownLayers
        End If

        MyDrillDownLayers = Helper.OptimizeMdxCommand(MyDrillDownLayers)

        Return MyDrillDownLayers

    End Function
#End Region

#Region "Toolbar"
    ''' <summary>
    ''' Created by PrepareToolbar, not in the constructor. Assigning to these WithEvents fields is
    ''' what attaches the Handles-clause click handlers below.
    ''' </summary>
    Friend WithEvents ToolButtonNodeSize As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolButtonNodeSizeSmall As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolButtonNodeSizeMedium As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolButtonNodeSizeLarge As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolButtonSegements As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolButtonGraph2D As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolButtonGraph2DSegements As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolButtonGraph2DPareto As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolButtonPrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolButtonConnect As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolButtonABC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolButtonABCExpected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolButtonABCFound As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolButtonABCAsDashboard As ToolStripMenuItem
    Friend WithEvents ToolButtonABCExpectedAsDashboard As ToolStripMenuItem
    Friend WithEvents ToolButtonABCFoundAsDashboard As ToolStripMenuItem
    Friend WithEvents ToolButtonOptions As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ToolButtonOptionsControl As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolButtonOptionsRootNode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolButtonOptionsParentNode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolButtonOptionsDataNode As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolButtonOptionsSummary As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Builds the toolbar on ToolStripGeneral. It must run before a drill-down, because
    ''' PrepareDataArray and ResetLocalization use these items.
    ''' </summary>
    Friend Sub PrepareToolbar()

        'NODE SIZE
        ToolButtonNodeSize = New ToolStripDropDownButton
        ToolButtonNodeSize.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
        ToolButtonNodeSize.Text = "Node Size"
        ToolStripGeneral.Items.Add(ToolButtonNodeSize)
        ToolButtonNodeSizeSmall = New ToolStripMenuItem("Small")
        ToolButtonNodeSizeMedium = New ToolStripMenuItem("Medium")
        ToolButtonNodeSizeLarge = New ToolStripMenuItem("Large")
        ToolButtonNodeSize.DropDownItems.Add(ToolButtonNodeSizeSmall)
        ToolButtonNodeSize.DropDownItems.Add(ToolButtonNodeSizeMedium)
        ToolButtonNodeSize.DropDownItems.Add(ToolButtonNodeSizeLarge)
        ' The check marks show the current node size; the size click handlers keep them in step.
        ToolButtonNodeSizeSmall.Checked = ABCNodeSize = NodeSizeEnum.Small
        ToolButtonNodeSizeMedium.Checked = ABCNodeSize = NodeSizeEnum.Medium
        ToolButtonNodeSizeLarge.Checked = ABCNodeSize = NodeSizeEnum.Large
        ToolStripGeneral.Items.Add(New ToolStripSeparator)

        'SEGMENTS
        ToolButtonSegements = New ToolStripMenuItem
        ToolButtonSegements.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
        ToolButtonSegements.Text = "Segments"
        ToolStripGeneral.Items.Add(ToolButtonSegements)
        ' Segments, Graph, Print and Connect start disabled; PrepareDataArray enables the first
        ' three once a drill-down returns rows.
        ToolButtonSegements.Enabled = False
        ToolStripGeneral.Items.Add(New ToolStripSeparator)

        'GRAPH
        ToolButtonGraph2D = New ToolStripDropDownButton
        ToolButtonGraph2D.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
        ToolButtonGraph2D.Enabled = False
        ToolButtonGraph2D.Text = "Graph"
        ToolStripGeneral.Items.Add(ToolButtonGraph2D)
        ToolButtonGraph2DSegements = New ToolStripMenuItem("Segments")
        ToolButtonGraph2DPareto = New ToolStripMenuItem("Pareto")
        ToolButtonGraph2D.DropDownItems.Add(ToolButtonGraph2DSegements)
        ToolButtonGraph2D.DropDownItems.Add(ToolButtonGraph2DPareto)
        ToolStripGeneral.Items.Add(New ToolStripSeparator)

        'PRINT
        ToolButtonPrint = New ToolStripMenuItem
        ToolButtonPrint.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
        ToolButtonPrint.Text = "Print"
        ToolStripGeneral.Items.Add(ToolButtonPrint)
        ToolButtonPrint.Enabled = False
        ToolStripGeneral.Items.Add(New ToolStripSeparator)

        'CONNECT TO
        ToolButtonConnect = New ToolStripDropDownButton
        ToolButtonConnect.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
        ToolButtonConnect.Text = "Connect"
        ToolStripGeneral.Items.Add(ToolButtonConnect)
        ToolButtonConnect.Enabled = False
        ToolButtonABC = New ToolStripMenuItem("ABC")
        ToolButtonABCExpected = New ToolStripMenuItem("ABC+ Expected")
        ToolButtonABCFound = New ToolStripMenuItem("ABC+ Found")
        ToolButtonConnect.DropDownItems.Add(ToolButtonABC)
        ToolButtonConnect.DropDownItems.Add(ToolButtonABCExpected)
        ToolButtonConnect.DropDownItems.Add(ToolButtonABCFound)

        'OTHER OPTIONS
        ToolButtonConnect.DropDownItems.Add(New ToolStripSeparator)
        ' The dashboard entries share one icon from ImageList16 and raise dashboard switch
        ' requests instead of control ones.
        ToolButtonABCAsDashboard = New ToolStripMenuItem("ABC", Me.ImageList16.Images(114))
        ToolButtonABCExpectedAsDashboard = New ToolStripMenuItem("ABC+ Expected", Me.ImageList16.Images(114))
        ToolButtonABCFoundAsDashboard = New ToolStripMenuItem("ABC+ Found", Me.ImageList16.Images(114))
        ToolButtonConnect.DropDownItems.Add(ToolButtonABCAsDashboard)
        ToolButtonConnect.DropDownItems.Add(ToolButtonABCExpectedAsDashboard)
        ToolButtonConnect.DropDownItems.Add(ToolButtonABCFoundAsDashboard)

        'OPTIONS
        ToolStripGeneral.Items.Add(New ToolStripSeparator)

        ToolButtonOptions = New ToolStripDropDownButton
        ToolButtonOptions.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
        ToolButtonOptions.Text = "Options"
        ToolStripGeneral.Items.Add(ToolButtonOptions)
        ToolButtonOptionsControl = New System.Windows.Forms.ToolStripMenuItem("Control...")
        ToolButtonOptionsRootNode = New System.Windows.Forms.ToolStripMenuItem("Root node...")
        ToolButtonOptionsParentNode = New System.Windows.Forms.ToolStripMenuItem("Selected node...")
        ToolButtonOptionsDataNode = New System.Windows.Forms.ToolStripMenuItem("Data node...")
        ToolButtonOptionsSummary = New System.Windows.Forms.ToolStripMenuItem("Summary node...")
        ToolButtonOptions.DropDownItems.Add(ToolButtonOptionsControl)
        ToolButtonOptions.DropDownItems.Add(New ToolStripSeparator)
        ToolButtonOptions.DropDownItems.Add(ToolButtonOptionsRootNode)
        ToolButtonOptions.DropDownItems.Add(ToolButtonOptionsParentNode)
        ToolButtonOptions.DropDownItems.Add(ToolButtonOptionsDataNode)
        ToolButtonOptions.DropDownItems.Add(ToolButtonOptionsSummary)

    End Sub

    ''' <summary>
    ''' Reapplies the style strings saved in the parameter to every existing node, by node type. It
    ''' returns without changes when there is no parameter.
    ''' </summary>
    Private Sub SetNodeProperties()
        If mvarSuperLevels Is Nothing Then Exit Sub
        If mvarSuperLevels.Count < 0 Then Exit Sub
        If Me.ABCAnalysisParameter Is Nothing Then Exit Sub
        For Each MyLevel As ABCAnalysisLevel In mvarSuperLevels
            If MyLevel.ABCAnalysisNodes IsNot Nothing AndAlso MyLevel.ABCAnalysisNodes.Count > 0 Then
                For Each mySuperNode As ABCAnalysisNode In MyLevel.ABCAnalysisNodes
                    ' Root, Parent and Summary nodes take their own style string. Data nodes are
                    ' restyled only when a data style string exists, and within that, a Data node
                    ' marked Parent takes the parent string.
                    Select Case mySuperNode.NodeType
                        Case NodeTypeEnum.Root
                            If Me.ABCAnalysisParameter.ItemRootNode <> "" Then
                                mySuperNode.ParseString(Me.ABCAnalysisParameter.ItemRootNode)
                            End If
                        Case NodeTypeEnum.Parent
                            If Me.ABCAnalysisParameter.ItemParentNode <> "" Then
                                mySuperNode.ParseString(Me.ABCAnalysisParameter.ItemParentNode)
                            End If
                        Case NodeTypeEnum.Data
                            If Me.ABCAnalysisParameter.ItemDataNode <> "" Then
                                If mySuperNode.NodeSubType = NodeTypeEnum.Parent Then
                                    If Me.ABCAnalysisParameter.ItemParentNode <> "" Then
                                        mySuperNode.ParseString(Me.ABCAnalysisParameter.ItemParentNode)
                                    End If
                                Else
                                    mySuperNode.ParseString(Me.ABCAnalysisParameter.ItemDataNode)
                                End If
                            End If
                        Case NodeTypeEnum.Summary
                            If Me.ABCAnalysisParameter.ItemSummaryNode <> "" Then
                                mySuperNode.ParseString(Me.ABCAnalysisParameter.ItemSummaryNode)
                            End If
                    End Select
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' The property setter relays out and repaints; the three check marks are then updated to
    ''' match.
    ''' </summary>
    Private Sub OnToolButtonNodeSizeSmall(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonNodeSizeSmall.Click
        ABCNodeSize = NodeSizeEnum.Small
        ToolButtonNodeSizeSmall.Checked = ABCNodeSize = NodeSizeEnum.Small
        ToolButtonNodeSizeMedium.Checked = ABCNodeSize = NodeSizeEnum.Medium
        ToolButtonNodeSizeLarge.Checked = ABCNodeSize = NodeSizeEnum.Large
    End Sub

    Private Sub OnToolButtonNodeSizeMedium(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonNodeSizeMedium.Click
        ABCNodeSize = NodeSizeEnum.Medium
        ToolButtonNodeSizeSmall.Checked = ABCNodeSize = NodeSizeEnum.Small
        ToolButtonNodeSizeMedium.Checked = ABCNodeSize = NodeSizeEnum.Medium
        ToolButtonNodeSizeLarge.Checked = ABCNodeSize = NodeSizeEnum.Large
    End Sub

    Private Sub OnToolButtonNodeSizeLarge(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonNodeSizeLarge.Click
        ABCNodeSize = NodeSizeEnum.Large
        ToolButtonNodeSizeSmall.Checked = ABCNodeSize = NodeSizeEnum.Small
        ToolButtonNodeSizeMedium.Checked = ABCNodeSize = NodeSizeEnum.Medium
        ToolButtonNodeSizeLarge.Checked = ABCNodeSize = NodeSizeEnum.Large
    End Sub

    Private Sub OnToolButtonSegements(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonSegements.Click
        ' Each toolbar command only raises PropertyChanged with a switch request, and the host
        ' performs the switch.
        RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.SwitchToResultTableWindow, Nothing)
    End Sub

    Private Sub OnToolButtonGraph2DPareto(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonGraph2DPareto.Click
        RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.SwitchToParetoChart, Nothing)
    End Sub

    Private Sub OnToolButtonGraph2DSegements(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonGraph2DSegements.Click
        RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.SwitchToSegmentsChart, Nothing)
    End Sub

    Private Sub OnToolButtonPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonPrint.Click
        RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.SwitchToPrint, Nothing)
    End Sub

    Private Sub OnToolButtonABC(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonABC.Click
        RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.SwitchToABCAnalysisControl, Nothing)
    End Sub

    Private Sub OnToolButtonABCExpected(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonABCExpected.Click
        RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.SwitchToABCExpectedControl, Nothing)
    End Sub

    Private Sub OnToolButtonABCFound(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonABCFound.Click
        RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.SwitchToABCFoundControl, Nothing)
    End Sub

    Private Sub OnToolButtonABCAsDashboard(ByVal MySender As Object, ByVal e As EventArgs) Handles ToolButtonABCAsDashboard.Click
        RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.SwitchToABCAnalysisDashboard, Nothing)
    End Sub

    Private Sub OnToolButtonABCExpectedAsDashboard(ByVal MySender As Object, ByVal e As EventArgs) Handles ToolButtonABCExpectedAsDashboard.Click
        RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.SwitchToABCExpectedDashboard, Nothing)
    End Sub

    Private Sub OnToolButtonABCFoundAsDashboard(ByVal MySender As Object, ByVal e As EventArgs) Handles ToolButtonABCFoundAsDashboard.Click
        RaiseEvent PropertyChanged(Me, ABCAnalysisProperty.SwitchToABCFoundDashboard, Nothing)
    End Sub

    ''' <summary>
    ''' Opens the control options dialog. On OK, the control's BuildString is saved into the
    ''' parameter's ItemBody; with no parameter nothing is saved.
    ''' </summary>
    Private Sub OnToolButtonOptionsControl(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonOptionsControl.Click
        Dim MyForm As DialogOptions
        MyForm = New DialogOptions(Me)
        MyForm.ShowDialog()
        If MyForm.DialogOk Then
            If Not Me.ABCAnalysisParameter Is Nothing Then
                Me.ABCAnalysisParameter.ItemBody = Me.BuildString
            End If
        End If
        MyForm.Close()
        MyForm.Dispose()
        MyForm = Nothing
    End Sub

    ''' <summary>
    ''' Edits the saved root style. A template node is built from the stored string, the dialog
    ''' edits it, and on OK its BuildString is stored back. Then all nodes are restyled, laid out
    ''' and repainted.
    ''' </summary>
    Private Sub OnToolButtonOptionsRootNode(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonOptionsRootNode.Click
        Dim MyForm As DialogSuperNodeOption
        Dim MyItemNodeText As String = ""
        Dim MyDrawFlag As Boolean = False

        If Not Me.ABCAnalysisParameter Is Nothing Then MyItemNodeText = Me.ABCAnalysisParameter.ItemRootNode
        Dim MyItemNode As New ABCAnalysisNode
        ' CreateInstance builds the template from the stored string for the Root type; an empty
        ' string gives the template its defaults.
        MyItemNode = MyItemNode.CreateInstance(MyItemNodeText, NodeTypeEnum.Root)
        MyForm = New DialogSuperNodeOption(Me, MyItemNode)
        MyForm.ShowDialog()
        If MyForm.DialogOk Then
            'SET VALUES IN MY ROOT NODE
            MyItemNode.Font = MyForm.TextBoxFont.Font
            ' The dialog shows colours as text box backgrounds, so they are read back from
            ' BackColor.
            MyItemNode.BackColor1 = MyForm.TextBoxBackColor1.BackColor
            MyItemNode.BackColor2 = MyForm.TextBoxBackColor2.BackColor
            MyItemNode.ForeColor = MyForm.TextBoxForeColor.BackColor
            MyItemNode.BorderColor = MyForm.TextBoxBorderColor.BackColor
            MyItemNode.GradientMode = MyForm.Gradient

            If Not Me.ABCAnalysisParameter Is Nothing Then
                ' Without a parameter the edited style is discarded; the redraw below still runs
                ' but SetNodeProperties changes nothing.
                Me.ABCAnalysisParameter.ItemRootNode = MyItemNode.BuildString
            End If
            MyDrawFlag = True
        End If
        MyForm.Close()
        MyForm.Dispose()
        MyForm = Nothing

        If Not MyDrawFlag Then Exit Sub
        ' The dialog is disposed before the redraw. SetNodeProperties applies the saved string to
        ' the existing nodes, then the layout is rebuilt.
        SetNodeProperties()
        Recalculate()
        Invalidate(True)
    End Sub

    ''' <summary>
    ''' Same flow as the root dialog, for the parent style applied to highlighted drilled nodes.
    ''' </summary>
    Private Sub OnToolButtonOptionsParentNode(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonOptionsParentNode.Click
        Dim MyForm As DialogSuperNodeOption
        Dim MyItemNodeText As String = ""
        Dim MyDrawFlag As Boolean = False

        If Not Me.ABCAnalysisParameter Is Nothing Then MyItemNodeText = Me.ABCAnalysisParameter.ItemParentNode
        Dim MyItemNode As New ABCAnalysisNode
        MyItemNode = MyItemNode.CreateInstance(MyItemNodeText, NodeTypeEnum.Parent)
        MyForm = New DialogSuperNodeOption(Me, MyItemNode)
        MyForm.ShowDialog()
        If MyForm.DialogOk Then
            'SET VALUES IN MY PARENT NODE
            MyItemNode.Font = MyForm.TextBoxFont.Font
            MyItemNode.BackColor1 = MyForm.TextBoxBackColor1.BackColor
            MyItemNode.BackColor2 = MyForm.TextBoxBackColor2.BackColor
            MyItemNode.ForeColor = MyForm.TextBoxForeColor.BackColor
            MyItemNode.BorderColor = MyForm.TextBoxBorderColor.BackColor
            MyItemNode.GradientMode = MyForm.Gradient

            If Not Me.ABCAnalysisParameter Is Nothing Then
                Me.ABCAnalysisParameter.ItemParentNode = MyItemNode.BuildString
            End If
            MyDrawFlag = True
        End If
        MyForm.Close()
        MyForm.Dispose()
        MyForm = Nothing

        If Not MyDrawFlag Then Exit Sub

        SetNodeProperties()
        Recalculate()
        Invalidate(True)
    End Sub

    ''' <summary>
    ''' Same flow, for the data style.
    ''' </summary>
    Private Sub OnToolButtonOptionsDataNode(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonOptionsDataNode.Click
        Dim MyForm As DialogSuperNodeOption
        Dim MyItemNodeText As String = ""
        Dim MyDrawFlag As Boolean = False

        If Not Me.ABCAnalysisParameter Is Nothing Then MyItemNodeText = Me.ABCAnalysisParameter.ItemDataNode
        Dim MyItemNode As New ABCAnalysisNode
        MyItemNode = MyItemNode.CreateInstance(MyItemNodeText, NodeTypeEnum.Data)
        MyForm = New DialogSuperNodeOption(Me, MyItemNode)
        MyForm.ShowDialog()
        If MyForm.DialogOk Then
            'SET VALUES IN MY DATA NODE
            MyItemNode.Font = MyForm.TextBoxFont.Font
            MyItemNode.BackColor1 = MyForm.TextBoxBackColor1.BackColor
            MyItemNode.BackColor2 = MyForm.TextBoxBackColor2.BackColor
            MyItemNode.ForeColor = MyForm.TextBoxForeColor.BackColor
            MyItemNode.BorderColor = MyForm.TextBoxBorderColor.BackColor
            MyItemNode.GradientMode = MyForm.Gradient

            If Not Me.ABCAnalysisParameter Is Nothing Then
                Me.ABCAnalysisParameter.ItemDataNode = MyItemNode.BuildString
            End If
            MyDrawFlag = True
        End If
        MyForm.Close()
        MyForm.Dispose()
        MyForm = Nothing

        If Not MyDrawFlag Then Exit Sub

        SetNodeProperties()
        Recalculate()
        Invalidate(True)
    End Sub

    ''' <summary>
    ''' Same flow, for the summary style.
    ''' </summary>
    Private Sub OnToolButtonOptionsSummary(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolButtonOptionsSummary.Click
        Dim MyForm As DialogSuperNodeOption
        Dim MyItemNodeText As String = ""
        Dim MyDrawFlag As Boolean = False

        If Not Me.ABCAnalysisParameter Is Nothing Then MyItemNodeText = Me.ABCAnalysisParameter.ItemSummaryNode
        Dim MyItemNode As New ABCAnalysisNode
        MyItemNode = MyItemNode.CreateInstance(MyItemNodeText, NodeTypeEnum.Summary)
        MyForm = New DialogSuperNodeOption(Me, MyItemNode)
        MyForm.ShowDialog()
        If MyForm.DialogOk Then
            'SET VALUES IN MY SUMMARY NODE
            MyItemNode.Font = MyForm.TextBoxFont.Font
            MyItemNode.BackColor1 = MyForm.TextBoxBackColor1.BackColor
            MyItemNode.BackColor2 = MyForm.TextBoxBackColor2.BackColor
            MyItemNode.ForeColor = MyForm.TextBoxForeColor.BackColor
            MyItemNode.BorderColor = MyForm.TextBoxBorderColor.BackColor
            MyItemNode.GradientMode = MyForm.Gradient

            If Not Me.ABCAnalysisParameter Is Nothing Then
                Me.ABCAnalysisParameter.ItemSummaryNode = MyItemNode.BuildString
            End If
            MyDrawFlag = True
        End If
        MyForm.Close()
        MyForm.Dispose()
        MyForm = Nothing

        If Not MyDrawFlag Then Exit Sub

        SetNodeProperties()
        Recalculate()
        Invalidate(True)
    End Sub

    ''' <summary>
    ''' Replaces toolbar captions with localized resource strings. Any failure, such as the items
    ''' not yet being created, is ignored and leaves the earlier captions.
    ''' </summary>
    Public Sub ResetLocalization()
        Try
            '1) TOOLBAR
            Me.ToolButtonNodeSize.Text = My.Resources.CubePlayerLocalization.ELEMENT_NODE_SIZE
            Me.ToolButtonNodeSizeSmall.Text = My.Resources.CubePlayerLocalization.ELEMENT_NODE_SIZE_SMALL
            Me.ToolButtonNodeSizeMedium.Text = My.Resources.CubePlayerLocalization.ELEMENT_NODE_SIZE_MEDIUM
            Me.ToolButtonNodeSizeLarge.Text = My.Resources.CubePlayerLocalization.ELEMENT_NODE_SIZE_LARGE
            Me.ToolButtonSegements.Text = My.Resources.CubePlayerLocalization.ELEMENT_SEGMENTS
            Me.ToolButtonGraph2D.Text = My.Resources.CubePlayerLocalization.ELEMENT_GRAPH
            Me.ToolButtonGraph2DSegements.Text = My.Resources.CubePlayerLocalization.ELEMENT_SEGMENTS
            Me.ToolButtonGraph2DPareto.Text = My.Resources.CubePlayerLocalization.ELEMENT_PARETO
            Me.ToolButtonPrint.Text = My.Resources.CubePlayerLocalization.ELEMENT_PRINT
            Me.ToolButtonConnect.Text = My.Resources.CubePlayerLocalization.ELEMENT_CONNECT
            Me.ToolButtonABC.Text = My.Resources.CubePlayerLocalization.ELEMENT_ABC
            Me.ToolButtonABCExpected.Text = My.Resources.CubePlayerLocalization.ELEMENT_ABC_EXPECTED
            Me.ToolButtonABCFound.Text = My.Resources.CubePlayerLocalization.ELEMENT_ABC_FOUND
            Me.ToolButtonABCAsDashboard.Text = My.Resources.CubePlayerLocalization.ELEMENT_ABC
            Me.ToolButtonABCExpectedAsDashboard.Text = My.Resources.CubePlayerLocalization.ELEMENT_ABC_EXPECTED
            Me.ToolButtonABCFoundAsDashboard.Text = My.Resources.CubePlayerLocalization.ELEMENT_ABC_FOUND
            Me.ToolButtonOptions.Text = My.Resources.CubePlayerLocalization.Z0001_ELEMENT_OPTIONS

        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Support Methods"
    ''' <summary>
    ''' Build control string
    ''' </summary>
    ''' <returns>B U I L D   S T R I N G</returns>
    Function BuildString() As String
        ' Produces "BackColor1:n;BackColor2:n;GradientMode:name;SuperNodeSize:name;" with OLE
        ' colour integers. Red gives 255, so one possible result is
        ' "BackColor1:255;BackColor2:255;GradientMode:Vertical;SuperNodeSize:Small;". ParseString
        ' reads this format back.
        Dim MyBuildString As String = ""
        MyBuildString += "BackColor1:" & System.Drawing.ColorTranslator.ToOle(BackColor1).ToString & ";"
        MyBuildString += "BackColor2:" & System.Drawing.ColorTranslator.ToOle(BackColor2).ToString & ";"
        MyBuildString += "GradientMode:" & GradientMode.ToString & ";"

        MyBuildString += "SuperNodeSize:" & ABCNodeSize.ToString & ";"

        Return MyBuildString
    End Function

    ''' <summary>
    ''' Reads the BuildString format back into the background colours, gradient mode and node size.
    ''' It returns the input unchanged and does not relay out or repaint, so the caller must do
    ''' that.
    ''' </summary>
    Function ParseString(ByVal MyString As String) As String
        Dim MyBackColor1 As Drawing.Color = Me.BackColor1
        Dim MyBackColor2 As Drawing.Color = Me.BackColor2
        Dim MyGradientMode As LinearGradientMode = Me.GradientMode
        Dim MySuperNodeSize As NodeSizeEnum = Me.ABCNodeSize
        Dim DelimStr As String = ";"
        Dim DelimSplit As Char() = DelimStr.ToCharArray
        ' Splitting on semicolons yields one key:value piece per setting, and empty pieces are
        ' skipped.
        Dim MyStringArray As String() = MyString.Split(DelimSplit)

        If MyStringArray Is Nothing Then Return MyString
        If MyStringArray.Length <= 0 Then Return MyString
        Try
            For i As Integer = MyStringArray.GetLowerBound(0) To MyStringArray.GetUpperBound(0)

                If MyStringArray(i) <> "" Then
                    Dim MyTempString As String
                    'BackColor1 
                    If MyStringArray(i).Contains("BackColor1:") Then
                        ' A piece is matched when it contains the key anywhere; removing the key
                        ' leaves the value text.
                        MyStringArray(i) = MyStringArray(i).Replace("BackColor1:", "")
                        MyStringArray(i) = MyStringArray(i).Replace(";", "")
                        If MyStringArray(i) <> "" Then
                            ' The word TRANSPARENT in any case selects Color.Transparent.
                            ' Otherwise the text is an OLE colour integer parsed with XmlConvert,
                            ' which ignores the current culture.
                            If MyStringArray(i).ToUpper = "TRANSPARENT" Then
                                MyBackColor1 = Drawing.Color.Transparent
                            Else
                                MyBackColor1 = System.Drawing.ColorTranslator.FromOle(System.Xml.XmlConvert.ToInt32(MyStringArray(i)))
                            End If
                        End If
                        'BackColor2
                    ElseIf MyStringArray(i).Contains("BackColor2:") Then
                        MyStringArray(i) = MyStringArray(i).Replace("BackColor2:", "")
                        MyStringArray(i) = MyStringArray(i).Replace(";", "")
                        If MyStringArray(i) <> "" Then
                            If MyStringArray(i).ToUpper = "TRANSPARENT" Then
                                MyBackColor2 = Drawing.Color.Transparent
                            Else
                                MyBackColor2 = System.Drawing.ColorTranslator.FromOle(System.Xml.XmlConvert.ToInt32(MyStringArray(i)))
                            End If
                        End If
                        'Gradient mode
                    ElseIf MyStringArray(i).Contains("GradientMode:") Then
                        MyStringArray(i) = MyStringArray(i).Replace("GradientMode:", "")
                        MyStringArray(i) = MyStringArray(i).Replace(";", "")

                        If MyStringArray(i) <> "" Then
                            MyTempString = MyStringArray(i).ToUpper
                            ' Mode names are compared without case; an unknown name keeps the
                            ' current mode. Node size names below follow the same rule.
                            If MyTempString = LinearGradientMode.BackwardDiagonal.ToString.ToUpper Then
                                MyGradientMode = LinearGradientMode.BackwardDiagonal
                            ElseIf MyTempString = LinearGradientMode.ForwardDiagonal.ToString.ToUpper Then
                                MyGradientMode = LinearGradientMode.ForwardDiagonal
                            ElseIf MyTempString = LinearGradientMode.Horizontal.ToString.ToUpper Then
                                MyGradientMode = LinearGradientMode.Horizontal
                            ElseIf MyTempString = LinearGradientMode.None.ToString.ToUpper Then
                                MyGradientMode = LinearGradientMode.None
                            ElseIf MyTempString = LinearGradientMode.Vertical.ToString.ToUpper Then
                                MyGradientMode = LinearGradientMode.Vertical
                            End If
                        End If
                        'SuperNodeSize
                    ElseIf MyStringArray(i).Contains("SuperNodeSize:") Then
                        MyStringArray(i) = MyStringArray(i).Replace("SuperNodeSize:", "")
                        MyStringArray(i) = MyStringArray(i).Replace(";", "")
                        If MyStringArray(i) <> "" Then
                            MyTempString = MyStringArray(i).ToUpper
                            If MyTempString = NodeSizeEnum.Large.ToString.ToUpper Then
                                MySuperNodeSize = NodeSizeEnum.Large
                            ElseIf MyTempString = NodeSizeEnum.Medium.ToString.ToUpper Then
                                MySuperNodeSize = NodeSizeEnum.Medium
                            ElseIf MyTempString = NodeSizeEnum.Small.ToString.ToUpper Then
                                MySuperNodeSize = NodeSizeEnum.Small
                            End If
                        End If
                    End If
                End If

            Next

            ' The fields are written only after every piece has parsed, so a failure anywhere in
            ' the Try leaves all four settings unchanged.
            mvarBackColour1 = MyBackColor1
            mvarBackColour2 = MyBackColor2
            mvarGradientMode = MyGradientMode
            mvarABCNodeSize = MySuperNodeSize

        Catch ex As Exception

        End Try

        Return MyString
    End Function
#End Region

End Class
