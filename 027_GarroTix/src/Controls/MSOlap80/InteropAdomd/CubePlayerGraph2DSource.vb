' Hosts a 2D C1Chart panel for cube query results and keeps its display settings in step across
' three places: the mvar fields, the live GraphControl, and an optional IQueryGraphStyle object
' with its CPGraph2DSetting tree. The constructors set defaults, build the popup menu items and
' clear the chart, and when a style is supplied InitialiseGraphStyle copies its values into the
' fields. The graph being shown is a QueryContext.QueryGraph2DAllMember held in
' menuSelectedMeasure.Tag: OnMenuStandardGraph and ResetGraphPairMeasures put it there, and
' SetGraphProperties, the Reset methods, ShowLabelsX, ShowDataValues and ShowStacked read it back
' through the QueryGraph2DAllMember property. Most property setters write the field, push the
' value to GraphControl, then persist it to the style when one is attached, while
' CheckGraphProperties copies chart state back into the fields.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdParser

Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports C1.Win.C1FlexGrid

Namespace Controls.MSOlap80.InteropAdomd
''' <summary>
''' Implements IQueryGraph2DStyle so the panel itself can be handed to a QueryGraph2DAllMember as
''' its style; OnMenuStandardGraph assigns Me when the member has none. The members marked
''' Implements are Grid, ErrorMsgEmpty, both OnMenuStandardGraph overloads and most properties in
''' the ICPGraph2DSetting region.
''' </summary>
Public Class CubePlayerGraph2DSource
    Inherits CubePlayerBaseSource
    Implements QueryContext.IQueryGraph2DStyle

    ''' <summary>
    ''' Captions for the top-level type and measure menus; PreparePopupMenu passes them to the
    ''' ToolStripMenuItem constructor, so they become the visible item text.
    ''' </summary>
    Protected Const MENU_GRAPH_2D_TYPE As String = "Graph Type"
    Protected Const MENU_SELECTED_MEASURE As String = "Selected Measure"
    ''' <summary>
    ''' Each graph-type caption is passed to the ToolStripMenuItem constructor in PreparePopupMenu
    ''' and becomes the text of the matching menuGraphType item.
    ''' </summary>
    Protected Const MENU_GRAPH_TYPE_BAR = "Bar"
    Protected Const MENU_GRAPH_TYPE_STACKED_BAR = "Stacked Bar"
    Protected Const MENU_GRAPH_TYPE_PIE = "Pie"
    Protected Const MENU_GRAPH_TYPE_AREA = "Area"
    Protected Const MENU_GRAPH_TYPE_LINE = "Line"
    Protected Const MENU_GRAPH_TYPE_BUBBLE = "Bubble"
    Protected Const MENU_GRAPH_TYPE_CANDLE = "Candle"
    Protected Const MENU_GRAPH_TYPE_HI_LO = "HiLo"
    Protected Const MENU_GRAPH_TYPE_HI_LO_OPEN_CLOSE = "HiLoOpenClose"
    Protected Const MENU_GRAPH_TYPE_POLAR = "Polar"
    Protected Const MENU_GRAPH_TYPE_RADAR = "Radar"

    ''' <summary>
    ''' These three values read like identifiers, yet they are also passed as constructor text, so
    ''' the style menu items display them exactly as written.
    ''' </summary>
    Protected Const MENU_GRAPH_STYLE As String = "menuGraphStyle"
    Protected Const MENU_GRAPH_STYLE_VISUAL_STYLE As String = "menuGraphStyleVisualStyle"
    Protected Const MENU_GRAPH_STYLE_BACKGROUND As String = "menuGraphStyleBackground"

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach automatically: each time PreparePopupMenu
    ''' assigns a new item to one of these fields, the Click handler is moved from the old instance
    ''' to the new one.
    ''' </summary>
    Protected WithEvents menuGraphType As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphExcludeSerie As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphExcludeSerie_OneSerie As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphExcludeSerie_Reset As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphStyle As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphStyleVisualStyle As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphStyleBackground As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphStylePointSize As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphStyleLineThicknes As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphStyleLabelAngle As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The four fixed label-angle items and a reset item; each has its own Overridable click
    ''' handler further down.
    ''' </summary>
    Protected WithEvents menuGraphStyleLabelAngle_000 As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphStyleLabelAngle_090 As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphStyleLabelAngle_180 As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphStyleLabelAngle_270 As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphStyleLabelAngle_Reset As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' menuSelectedMeasure doubles as a state holder: its Tag carries the QueryGraph2DAllMember
    ''' being drawn, and the methods that work on the current graph read it from there.
    ''' </summary>
    Protected WithEvents menuSelectedMeasure As System.Windows.Forms.ToolStripMenuItem

    Protected WithEvents menuGraphTypeBar As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphTypeStackedbar As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphTypePie As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphTypeArea As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphTypeLine As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphTypeBubble As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphTypeCandle As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphTypeHiLo As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphTypeHiLoOpenClose As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphTypePolar As System.Windows.Forms.ToolStripMenuItem
    Protected WithEvents menuGraphTypeRadar As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The Gant item is created and added to the type menu but hidden in PreparePopupMenu;
    ''' InitialiseGraphStyle draws a QueryGraph2DEnum.Gant style as a plain Bar chart.
    ''' </summary>
    Protected WithEvents menuGraphTypeGant As System.Windows.Forms.ToolStripMenuItem


#Region " Constructor / Destructor / Disposal "
    ''' <summary>
    ''' InitializeComponent runs first, then PreparePopupMenu, then ClearGraph, which indexes
    ''' GraphControl chart groups 0 and 1, so the chart must already exist at that point. The
    ''' defaults set afterwards are what a panel keeps when no style object is ever attached.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' PreparePopupMenu must run before anything reads menuSelectedMeasure, because that item
        ' only exists once this call has created it.
        Me.PreparePopupMenu()
        ClearGraph()
        '==========================================
        Caption = "Graph 2D"
        ' Default type is Bar, the same chart type InitialiseGraphStyle picks for both the Bar and
        ' Gant style values.
        mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Bar
        '--------------------------------------
        mvarShowLegend = False
        mvarShowLabels = True
        mvarShowLabelsX = True
        mvarShowLabelsY = True
        mvarShowInverted = False
        mvarShowOutline = True
        mvarShowStacked = False
        '--------------------------------
        mvarDrawGradient = False
        mvarDrawHatched = False
        '--------------------------------
        mvarGridLinesAxisX = False
        mvarGridLinesAxisY = False
        mvarAxisXReversed = False
        mvarAxisYReversed = False
        mvarAxisXVisible = True
        mvarAxisYVisible = True
        '-------------------------------------
        mvarShow3D = False
        ' Default 3D view is depth 10, elevation 10 and rotation 10, the same numbers the reset
        ' paths restore; they only reach the chart when the Show3D setter switches 3D on.
        mvarShow3DDepth = 10
        mvarShow3DElevation = 10
        mvarShow3DRotation = 10
        ' Offset 25 is later applied only to pie series, through the Offset setter.
        mvarOffset = 25
        mvarShow3DShading = C1.Win.C1Chart.ShadingEnum.MatteGradient
        '-----------------------------------------------------
        mvarClusterOverlap = 0
        mvarClusterWidth = 85
        '-------------------------------
        mvarLastMeasure = ""
        '===============================================
        mvarShowTooltip = True
        ' Reading GraphControl.Handle forces the chart's window handle to be created, so the
        ' tooltip is bound to that handle at construction time; the handle is passed as a 32-bit
        ' integer.
        mvarTooltip = New GarroTix.Common.Tooltips(GraphControl.Handle.ToInt32, "", False)
    End Sub
    ''' <summary>
    ''' Me.New runs the full default setup first, then InitialiseGraphStyle overwrites those
    ''' defaults from the supplied style; if the argument is Nothing, InitialiseGraphStyle exits at
    ''' once and the defaults stay.
    ''' </summary>
    Public Sub New(ByRef MyIQueryGraphStyle As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryGraphStyle)
        Me.New()
        mvarIQueryGraphStyle = MyIQueryGraphStyle
        Me.InitialiseGraphStyle()
    End Sub

#End Region
#Region " Public Interface "

#Region "Graph 2"

    ''' <summary>
    ''' The attached style object; the setters guard each write to it with a Nothing check, so a
    ''' panel without one still works but keeps its settings only in fields and on the chart.
    ''' </summary>
    Protected mvarIQueryGraphStyle As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryGraphStyle
    ''' <summary>
    ''' Chart type chosen from the style; InitialiseGraphStyle fills it, and the GraphType setter
    ''' writes it back to the style as an integer.
    ''' </summary>
    Protected mvarGraphType As C1.Win.C1Chart.Chart2DTypeEnum
    ''' <summary>
    ''' Display flags mirrored by the properties of the same name; InitialiseGraphStyle refreshes
    ''' them from the style and CheckGraphProperties from the live chart.
    ''' </summary>
    Protected mvarShowLegend As Boolean
    Protected mvarShowLabels As Boolean
    Protected mvarShowLabelsX As Boolean
    Protected mvarShowLabelsY As Boolean
    Protected mvarShowInverted As Boolean
    Protected mvarShowOutline As Boolean
    ''' <summary>
    ''' In ShowStacked this flag decides whether the Y axis maximum comes from the current member's
    ''' StackedMaxY or its MaxY.
    ''' </summary>
    Protected mvarShowStacked As Boolean

    ''' <summary>
    ''' Gradient and hatch flags have no chart property of their own in this class; their setters
    ''' store them, refresh the chart and persist them.
    ''' </summary>
    Protected mvarDrawGradient As Boolean
    Protected mvarDrawHatched As Boolean

    Protected mvarGridLinesAxisX As Boolean
    Protected mvarGridLinesAxisY As Boolean
    Protected mvarAxisXReversed As Boolean
    Protected mvarAxisXVisible As Boolean
    Protected mvarAxisYReversed As Boolean
    Protected mvarAxisYVisible As Boolean

    ''' <summary>
    ''' The 3D fields keep their values while 3D is off, because the Show3D setter zeroes only the
    ''' chart's View3D, so turning 3D back on restores the previous depth, elevation and rotation.
    ''' </summary>
    Protected mvarShow3D As Boolean
    Protected mvarShow3DDepth As Integer
    Protected mvarShow3DElevation As Integer
    Protected mvarShow3DRotation As Integer
    Protected mvarOffset As Integer
    Protected mvarShow3DShading As C1.Win.C1Chart.ShadingEnum

    Protected mvarClusterOverlap As Integer
    Protected mvarClusterWidth As Integer

    ''' <summary>
    ''' Name of the last measure shown, copied from the style; ResetGraphPairMeasures writes the
    ''' pair graph's name back to the style's LastMeasure, not to this field.
    ''' </summary>
    Protected mvarLastMeasure As String
    Protected mvarQueryGraphColorSchema As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema

    ''' <summary>
    ''' Cached copy of the style's settings tree; the CPGraph2DSetting getter refreshes it from the
    ''' style on every read.
    ''' </summary>
    Protected mvarCPGraph2DSetting As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DSetting
    ''' <summary>
    ''' Backs ShowDataValues; InitialiseGraphStyle loads it from the label property's Enabled flag
    ''' only when the whole setting chain down to CPGraph2DLabelProperty exists, otherwise it keeps
    ''' its prior value, False for a new panel.
    ''' </summary>
    Protected mvarShowPointValues As Boolean

#End Region

    '============================================
    Private mvarGrid As C1.Win.C1FlexGrid.C1FlexGrid = Nothing
    ''' <summary>
    ''' Collection of graph members for the current result; ResetGraphPairMeasures stores it, and
    ''' the sender overload of OnMenuStandardGraph hands it to the chosen member before drawing.
    ''' </summary>
    Private mvarQueryGraphSviMemberi As QueryContext.QueryGraph2DAllMembers = Nothing
    '==========================================================================

#End Region
#Region " Private Variables & clases"

    ''' <summary>
    ''' Lets the base class run its layout, then places Panel1 over mvarPanelRect as read after that
    ''' call; the base receives the mvarShowHeaders field, not the MyShowHeaders argument.
    ''' </summary>
    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        MyBase.Recalculate(mvarShowHeaders)
        ' Without a chart control the panel is left where it was, since Panel1 is only positioned
        ' and shown below this check.
        If (GraphControl Is Nothing) Then Exit Sub
        Dim PanelLocation As New System.Drawing.Point(mvarPanelRect.Left, mvarPanelRect.Top)
        Dim PanelSize As New System.Drawing.Size(mvarPanelRect.Width, mvarPanelRect.Height)
        Panel1.Location = PanelLocation
        Panel1.Size = PanelSize
        Panel1.Visible = True
    End Sub

    ''' <summary>
    ''' Copies the attached style's values into the fields only; GraphControl itself is not touched
    ''' here. Any exception ends the copy, leaving fields before the failing statement updated and
    ''' the rest as they were.
    ''' </summary>
    Protected Overridable Sub InitialiseGraphStyle()
        If (mvarIQueryGraphStyle Is Nothing) Then Exit Sub
        Try
            '==========================================
            Select Case mvarIQueryGraphStyle.QueryGraph2DType
                Case QueryGraph2DEnum.Area
                    mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Area
                Case QueryGraph2DEnum.Bar
                    mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Bar
                Case QueryGraph2DEnum.Bubble
                    mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Bubble
                Case QueryGraph2DEnum.Candle
                    mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Candle
                Case QueryGraph2DEnum.Gant
                    mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Bar
                Case QueryGraph2DEnum.HiLo
                    mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.HiLo
                Case QueryGraph2DEnum.HiLoOpenClose
                    mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.HiLoOpenClose
                Case QueryGraph2DEnum.Pie
                    mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Pie
                Case QueryGraph2DEnum.Polar
                    mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Polar
                Case QueryGraph2DEnum.Radar
                    mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.Radar
                Case QueryGraph2DEnum.Line
                    mvarGraphType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot
            End Select
            '----------------------------------------------------
            mvarShowLegend = mvarIQueryGraphStyle.ShowLegend
            mvarShowLabels = mvarIQueryGraphStyle.ShowLabels
            mvarShowLabelsX = mvarIQueryGraphStyle.ShowLabelsX
            mvarShowLabelsY = mvarIQueryGraphStyle.ShowLabelsY
            mvarShowInverted = mvarIQueryGraphStyle.ShowInverted
            mvarShowOutline = mvarIQueryGraphStyle.ShowOutline
            mvarShowStacked = mvarIQueryGraphStyle.ShowStacked
            mvarDrawGradient = mvarIQueryGraphStyle.DrawGradient
            mvarDrawHatched = mvarIQueryGraphStyle.DrawHatched
            mvarGridLinesAxisX = mvarIQueryGraphStyle.GridLinesAxisX
            mvarGridLinesAxisY = mvarIQueryGraphStyle.GridLinesAxisY
            mvarAxisXReversed = mvarIQueryGraphStyle.AxisXReversed
            mvarAxisYReversed = mvarIQueryGraphStyle.AxisYReversed
            mvarAxisXVisible = mvarIQueryGraphStyle.AxisXVisible
            mvarAxisYVisible = mvarIQueryGraphStyle.AxisYVisible
            mvarShow3D = mvarIQueryGraphStyle.Show3D
            mvarShow3DDepth = mvarIQueryGraphStyle.Show3DDepth
            mvarShow3DElevation = mvarIQueryGraphStyle.Show3DElevation
            mvarShow3DRotation = mvarIQueryGraphStyle.Show3DRotation
            mvarOffset = mvarIQueryGraphStyle.Offset
            ' Only Gloss, Matte and MatteGradient are copied; any other shading value in the style
            ' leaves the current field, MatteGradient by default.
            Select Case mvarIQueryGraphStyle.Show3DShading
                Case C1.Win.C1Chart.ShadingEnum.Gloss
                    mvarShow3DShading = C1.Win.C1Chart.ShadingEnum.Gloss
                Case C1.Win.C1Chart.ShadingEnum.Matte
                    mvarShow3DShading = C1.Win.C1Chart.ShadingEnum.Matte
                Case C1.Win.C1Chart.ShadingEnum.MatteGradient
                    mvarShow3DShading = C1.Win.C1Chart.ShadingEnum.MatteGradient
            End Select
            mvarClusterOverlap = mvarIQueryGraphStyle.ClusterOverlap
            mvarClusterWidth = mvarIQueryGraphStyle.ClusterWidth
            mvarLastMeasure = mvarIQueryGraphStyle.LastMeasure
            '---------------------------------------------------
            Me.QueryGraphColorSchema = mvarIQueryGraphStyle.GetColorSchema("")
            mvarCPGraph2DSetting = mvarIQueryGraphStyle.CPGraph2DSetting
            ' Each level is tested before the next is dereferenced; if any is Nothing,
            ' mvarShowPointValues is left alone.
            If ((Not mvarCPGraph2DSetting Is Nothing) AndAlso _
                (Not mvarCPGraph2DSetting.CPGraph2DChartLabel Is Nothing) AndAlso _
                (Not mvarCPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty Is Nothing)) Then
                mvarShowPointValues = mvarCPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Enabled
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds a colour schema from a dictionary keyed by position: keys 1 to 50 fill
    ''' DataPoint1Color to DataPoint50Color, key 190 the background and key 200 the plot area. The
    ''' dictionary indexer throws KeyNotFoundException for any absent key, so the input must hold
    ''' all 52 keys; there is no Try here, so the exception reaches the caller.
    ''' </summary>
    Private Function GraphSchemaToCollection(ByVal dd As System.Collections.Generic.Dictionary(Of Integer, Color)) As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema
        Dim ReturnValue As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema = Nothing
        ReturnValue = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema
        If ReturnValue Is Nothing Then Return Nothing
        ' Key n feeds DataPointnColor, e.g. dd(7) becomes DataPoint7Color; keys other than these
        ' 52 are ignored.
        ReturnValue.DataPoint1Color = dd(1)
        ReturnValue.DataPoint2Color = dd(2)
        ReturnValue.DataPoint3Color = dd(3)
        ReturnValue.DataPoint4Color = dd(4)
        ReturnValue.DataPoint5Color = dd(5)
        ReturnValue.DataPoint6Color = dd(6)
        ReturnValue.DataPoint7Color = dd(7)
        ReturnValue.DataPoint8Color = dd(8)
        ReturnValue.DataPoint9Color = dd(9)
        ReturnValue.DataPoint10Color = dd(10)
        ReturnValue.DataPoint11Color = dd(11)
        ReturnValue.DataPoint12Color = dd(12)
        ReturnValue.DataPoint13Color = dd(13)
        ReturnValue.DataPoint14Color = dd(14)
        ReturnValue.DataPoint15Color = dd(15)
        ReturnValue.DataPoint16Color = dd(16)
        ReturnValue.DataPoint17Color = dd(17)
        ReturnValue.DataPoint18Color = dd(18)
        ReturnValue.DataPoint19Color = dd(19)
        ReturnValue.DataPoint20Color = dd(20)
        ReturnValue.DataPoint21Color = dd(21)
        ReturnValue.DataPoint22Color = dd(22)
        ReturnValue.DataPoint23Color = dd(23)
        ReturnValue.DataPoint24Color = dd(24)
        ReturnValue.DataPoint25Color = dd(25)
        ReturnValue.DataPoint26Color = dd(26)
        ReturnValue.DataPoint27Color = dd(27)
        ReturnValue.DataPoint28Color = dd(28)
        ReturnValue.DataPoint29Color = dd(29)
        ReturnValue.DataPoint30Color = dd(30)
        ReturnValue.DataPoint31Color = dd(31)
        ReturnValue.DataPoint32Color = dd(32)
        ReturnValue.DataPoint33Color = dd(33)
        ReturnValue.DataPoint34Color = dd(34)
        ReturnValue.DataPoint35Color = dd(35)
        ReturnValue.DataPoint36Color = dd(36)
        ReturnValue.DataPoint37Color = dd(37)
        ReturnValue.DataPoint38Color = dd(38)
        ReturnValue.DataPoint39Color = dd(39)
        ReturnValue.DataPoint40Color = dd(40)
        ReturnValue.DataPoint41Color = dd(41)
        ReturnValue.DataPoint42Color = dd(42)
        ReturnValue.DataPoint43Color = dd(43)
        ReturnValue.DataPoint44Color = dd(44)
        ReturnValue.DataPoint45Color = dd(45)
        ReturnValue.DataPoint46Color = dd(46)
        ReturnValue.DataPoint47Color = dd(47)
        ReturnValue.DataPoint48Color = dd(48)
        ReturnValue.DataPoint49Color = dd(49)
        ReturnValue.DataPoint50Color = dd(50)

        ' Keys 190 and 200 are read apart from the data point range, so a dictionary holding only
        ' 1 to 50 still fails here.
        ReturnValue.BackgroundColor = dd(190)
        ReturnValue.PlotAreaColor = dd(200)
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Empties the series lists of chart groups 0 and 1 without resetting axes or other chart
    ''' settings; the constructor calls it, and both OnMenuStandardGraph overloads call it when the
    ''' chosen member has no Data.
    ''' </summary>
    Protected Overridable Sub ClearGraph()
        ' Clear Graph
        '-----------------------------------------
        GraphControl.ChartGroups(0).ChartData.SeriesList.Clear()
        GraphControl.ChartGroups(1).ChartData.SeriesList.Clear()
    End Sub

#End Region
#Region " Public Variables & Classes "

    ''' <summary>
    ''' Grid handed to InitialiseChart2d by both OnMenuStandardGraph overloads and assigned to the
    ''' pair member in ResetGraphPairMeasures; it is a plain stored reference.
    ''' </summary>
    Public Property Grid() As C1.Win.C1FlexGrid.C1FlexGrid Implements QueryContext.IQueryGraph2DStyle.Grid
        Get
            Return mvarGrid
        End Get
        Set(ByVal Value As C1.Win.C1FlexGrid.C1FlexGrid)
            mvarGrid = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored reference to the whole member collection; ResetGraphPairMeasures replaces it with the
    ''' collection it was given.
    ''' </summary>
    Public Property QueryGraphSviMemberi() As QueryContext.QueryGraph2DAllMembers
        Get
            Return mvarQueryGraphSviMemberi
        End Get
        Set(ByVal Value As QueryContext.QueryGraph2DAllMembers)
            mvarQueryGraphSviMemberi = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the menu item whose Tag identifies the current graph, so a caller that changes its
    ''' Tag changes which member QueryGraph2DAllMember and the Reset methods work on.
    ''' </summary>
    Public ReadOnly Property SelectedMeasure() As System.Windows.Forms.ToolStripMenuItem
        Get
            Return menuSelectedMeasure
        End Get
    End Property
    ''' <summary>
    ''' Returns the graph type menu, whose dropdown PreparePopupMenu fills.
    ''' </summary>
    Public ReadOnly Property SelectedGraphs() As System.Windows.Forms.ToolStripMenuItem
        Get
            Return menuGraphType
        End Get
    End Property
    ''' <summary>
    ''' Setting a new style reloads every field from it through InitialiseGraphStyle; setting
    ''' Nothing stores Nothing and keeps the current field values, since InitialiseGraphStyle exits
    ''' early.
    ''' </summary>
    Public Overridable Property IQueryGraphStyle() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryGraphStyle
        Get
            Return mvarIQueryGraphStyle
        End Get
        Set(ByVal Value As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryGraphStyle)
            mvarIQueryGraphStyle = Value
            InitialiseGraphStyle()
        End Set
    End Property

#End Region
#Region " Public Methods "
    ''' <summary>
    ''' Assigns menu icons by position in ImageList16, so the image list must keep the same order.
    ''' If an index is out of range the indexer throws, the Catch swallows it, and the items after
    ''' that statement are left without their icon assignment.
    ''' </summary>
    Friend Overrides Sub PreparePopupMenuImages()
        MyBase.PreparePopupMenuImages()
        Try


            '---------------------------------------------------------------------
            menuGraphType.Image = ImageList16.Images.Item(&H55)
            menuSelectedMeasure.Image = ImageList16.Images.Item(&H65)
            menuGraphTypeBar.Image = ImageList16.Images.Item(&H56)
            menuGraphTypeStackedbar.Image = ImageList16.Images.Item(&H57)
            menuGraphTypePie.Image = ImageList16.Images.Item(&H58)
            menuGraphTypeArea.Image = ImageList16.Images.Item(&H59)
            menuGraphTypeLine.Image = ImageList16.Images.Item(&H5A)
            menuGraphTypeBubble.Image = ImageList16.Images.Item(&H5B)
            menuGraphTypeCandle.Image = ImageList16.Images.Item(&H5C)
            menuGraphTypeHiLo.Image = ImageList16.Images.Item(&H5D)
            menuGraphTypeHiLoOpenClose.Image = ImageList16.Images.Item(&H5E)
            menuGraphTypePolar.Image = ImageList16.Images.Item(&H5F)
            menuGraphTypeRadar.Image = ImageList16.Images.Item(&H60)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates all popup items; because the fields are WithEvents, each assignment also hooks the
    ''' Handles methods below to the new item. Only the graph-type items are added to a dropdown in
    ''' this method; the style, exclude-series and label-angle items are created but placed in no
    ''' menu here.
    ''' </summary>
    Friend Overrides Sub PreparePopupMenu()
        MyBase.PreparePopupMenu()
        '-------------------------------------------
        menuGraphType = New ToolStripMenuItem(MENU_GRAPH_2D_TYPE)
        menuSelectedMeasure = New ToolStripMenuItem(MENU_SELECTED_MEASURE)
        menuGraphStyle = New ToolStripMenuItem(MENU_GRAPH_STYLE)
        menuGraphStyleVisualStyle = New ToolStripMenuItem(MENU_GRAPH_STYLE_VISUAL_STYLE)
        menuGraphStyleBackground = New ToolStripMenuItem(MENU_GRAPH_STYLE_BACKGROUND)
        '--------------------------------------------------
        menuGraphExcludeSerie = New ToolStripMenuItem("ExcludeGraphSerie")
        menuGraphExcludeSerie_OneSerie = New ToolStripMenuItem("ExcludeGraphSerie_OneSerie")
        menuGraphExcludeSerie_Reset = New ToolStripMenuItem("ExcludeGraphSerie_Reset")
        '--------------------------------------------------

        menuGraphStylePointSize = New ToolStripMenuItem("Point_size")
        menuGraphStyleLineThicknes = New ToolStripMenuItem("Line_thicknes")
        menuGraphStyleLabelAngle = New ToolStripMenuItem("Label_angle")
        menuGraphStyleLabelAngle_000 = New ToolStripMenuItem("Label_angle_000")
        menuGraphStyleLabelAngle_090 = New ToolStripMenuItem("Label_angle_090")
        menuGraphStyleLabelAngle_180 = New ToolStripMenuItem("Label_angle_180")
        menuGraphStyleLabelAngle_270 = New ToolStripMenuItem("Label_angle_270")
        menuGraphStyleLabelAngle_Reset = New ToolStripMenuItem("Label_angle_reset")
        '--------------------------------------------------
        menuGraphTypeBar = New ToolStripMenuItem(MENU_GRAPH_TYPE_BAR)
        menuGraphTypeStackedbar = New ToolStripMenuItem(MENU_GRAPH_TYPE_STACKED_BAR)
        menuGraphTypePie = New ToolStripMenuItem(MENU_GRAPH_TYPE_PIE)
        menuGraphTypeArea = New ToolStripMenuItem(MENU_GRAPH_TYPE_AREA)
        menuGraphTypeLine = New ToolStripMenuItem(MENU_GRAPH_TYPE_LINE)
        menuGraphTypeBubble = New ToolStripMenuItem(MENU_GRAPH_TYPE_BUBBLE)
        ' Gant uses a literal caption instead of a constant; the item is hidden a few statements
        ' below.
        menuGraphTypeGant = New ToolStripMenuItem("MENU_GANT")
        menuGraphTypeCandle = New ToolStripMenuItem(MENU_GRAPH_TYPE_CANDLE)
        menuGraphTypeHiLo = New ToolStripMenuItem(MENU_GRAPH_TYPE_HI_LO)
        menuGraphTypeHiLoOpenClose = New ToolStripMenuItem(MENU_GRAPH_TYPE_HI_LO_OPEN_CLOSE)
        menuGraphTypePolar = New ToolStripMenuItem(MENU_GRAPH_TYPE_POLAR)
        menuGraphTypeRadar = New ToolStripMenuItem(MENU_GRAPH_TYPE_RADAR)
        '--------------------------------
        menuGraphTypeArea.Visible = False
        menuGraphTypeBubble.Visible = False
        menuGraphTypeCandle.Visible = False
        menuGraphTypeHiLo.Visible = False
        menuGraphTypeHiLoOpenClose.Visible = False
        menuGraphTypeGant.Visible = False


        ' Adding in this order fixes the dropdown sequence: Bar, Stacked Bar, Pie, Area, Line,
        ' Bubble, Candle, HiLo, HiLoOpenClose, Polar, Radar, Gant.
        menuGraphType.DropDownItems.Add(menuGraphTypeBar)
        menuGraphType.DropDownItems.Add(menuGraphTypeStackedbar)
        menuGraphType.DropDownItems.Add(menuGraphTypePie)
        menuGraphType.DropDownItems.Add(menuGraphTypeArea)
        menuGraphType.DropDownItems.Add(menuGraphTypeLine)
        menuGraphType.DropDownItems.Add(menuGraphTypeBubble)
        menuGraphType.DropDownItems.Add(menuGraphTypeCandle)
        menuGraphType.DropDownItems.Add(menuGraphTypeHiLo)
        menuGraphType.DropDownItems.Add(menuGraphTypeHiLoOpenClose)
        menuGraphType.DropDownItems.Add(menuGraphTypePolar)
        menuGraphType.DropDownItems.Add(menuGraphTypeRadar)
        menuGraphType.DropDownItems.Add(menuGraphTypeGant)

    End Sub

    ''' <summary>
    ''' Shows the localized Z0004_CELLSET_MORE_AXIS resource text in a modal information box titled
    ''' CubePlayer; the call blocks until the user closes it.
    ''' </summary>
    Public Sub ErrorMsgEmpty() Implements QueryContext.IQueryGraph2DStyle.ErrorMsgEmpty
        Dim Msg = My.Resources.CubePlayerLocalization.Z0004_CELLSET_MORE_AXIS
        MessageBox.Show(Msg, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
    ''' <summary>
    ''' Click handlers in this and the next region are Overridable; those with a Handles clause are
    ''' attached to their menu item whenever PreparePopupMenu assigns it, so an override in a
    ''' derived panel receives the click.
    ''' </summary>
    Public Overridable Sub OnMenuGraphStyle(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphStyle.Click
        Dim msgbx As String = ""
    End Sub
    Public Overridable Sub OnMenuGraphStyleVisualStyles(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphStyleVisualStyle.Click
        '---------------------------------------------------------------------------------
    End Sub
    Public Overridable Sub OnMenuGraphStyleBackground(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphStyleBackground.Click
        '---------------------------------------------------------------------------------
    End Sub

#Region " Graph Menu Methods "
    Public Overridable Sub OnMenuGraphExcludeSerie(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Public Overridable Sub OnMenuGraphExcludeSerie_OneSerie(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphExcludeSerie_OneSerie.Click

        '---------------------------------------------------------------------------------
    End Sub
    Public Overridable Sub OnMenuGraphExcludeSerie_Reset(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphExcludeSerie_Reset.Click
        '---------------------------------------------------------------------------------
    End Sub

    Public Overridable Sub OnMenuLabelsAngle_000(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphStyleLabelAngle_000.Click

    End Sub
    Public Overridable Sub OnMenuLabelsAngle_090(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphStyleLabelAngle_090.Click
    End Sub
    Public Overridable Sub OnMenuLabelsAngle_180(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphStyleLabelAngle_180.Click
    End Sub
    Public Overridable Sub OnMenuLabelsAngle_270(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphStyleLabelAngle_270.Click
    End Sub

    Public Overridable Sub OnMenuLabelsAngle_Reset(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphStyleLabelAngle_Reset.Click
    End Sub
    Public Overridable Sub OnMenuPoint_size(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphStylePointSize.Click

    End Sub
    Public Overridable Sub OnMenuLabelsLine_thickness(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphStyleLineThicknes.Click

    End Sub
    Public Overridable Sub OnMenuGraphTypeArea(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphTypeArea.Click
    End Sub
    Public Overridable Sub OnMenuGraphTypeBar(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphTypeBar.Click
    End Sub
    Public Overridable Sub OnMenuGraphTypeBubble(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphTypeBubble.Click
    End Sub
    Public Overridable Sub OnMenuGraphTypeGant(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphTypeGant.Click
    End Sub
    Public Overridable Sub OnMenuGraphTypeLine(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphTypeLine.Click
    End Sub
    Public Overridable Sub OnMenuGraphTypePie(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphTypePie.Click
    End Sub
    Public Overridable Sub OnMenuGraphTypeStackedbar(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphTypeStackedbar.Click
    End Sub
    Public Overridable Sub OnMenuGraphTypeCandle(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphTypeCandle.Click

    End Sub
    Public Overridable Sub OnMenuGraphTypeHiLo(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphTypeHiLo.Click
    End Sub
    Public Overridable Sub OnMenuGraphTypeHiLoOpenClose(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphTypeHiLoOpenClose.Click
    End Sub
    ''' <summary>
    ''' OnMenuGraphTypeStackedPolar and OnMenuGraphTypeStackedRadar are attached to the plain Polar
    ''' and Radar items; PreparePopupMenu creates no stacked polar or radar items.
    ''' </summary>
    Public Overridable Sub OnMenuGraphTypeStackedPolar(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphTypePolar.Click
    End Sub
    Public Overridable Sub OnMenuGraphTypeStackedRadar(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuGraphTypeRadar.Click
    End Sub

    ''' <summary>
    ''' Makes the given member the current graph: attaches this panel as its style when it has none,
    ''' shows its GraphName as caption and stores it in menuSelectedMeasure.Tag before the Data
    ''' check, so a member without Data still becomes current and the chart is only cleared. With
    ''' Data, InitialiseChart2d runs with Grid, the Graph2D property change is raised and
    ''' PrepareGraph3D follows. The argument must not be Nothing, and unlike the sender overload it
    ''' does not pass QueryGraphSviMemberi to the member.
    ''' </summary>
    Public Overridable Sub OnMenuStandardGraph(ByRef MyMdxGraph2DAllMember As QueryContext.QueryGraph2DAllMember) Implements QueryContext.IQueryGraph2DStyle.OnMenuStandardGraph

        '------------------
        If (MyMdxGraph2DAllMember.IQueryGraph2DStyle Is Nothing) Then MyMdxGraph2DAllMember.IQueryGraph2DStyle = Me
        Caption = MyMdxGraph2DAllMember.GraphName
        '===================
        menuSelectedMeasure.Tag = MyMdxGraph2DAllMember
        '===================
        If (MyMdxGraph2DAllMember.Data Is Nothing) Then
            '===================
            ClearGraph()
            '----------------------------------------
            Exit Sub
        End If
        ' AddPeriods is True only for the duration of InitialiseChart2d; there is no Try, so if
        ' that call throws the flag stays True on the member.
        MyMdxGraph2DAllMember.AddPeriods = True
        MyMdxGraph2DAllMember.InitialiseChart2d(Grid)
        MyMdxGraph2DAllMember.AddPeriods = False
        ' Raises the Graph2D property change with the member only after it has been initialised;
        ' OnPropertyChanged comes from the base class.
        OnPropertyChanged(PropertyEnum.Graph2D, MyMdxGraph2DAllMember)
        PrepareGraph3D()
        '------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Menu entry point: acts only when sender is exactly a ToolStripMenuItem and its Tag is
    ''' exactly a QueryGraph2DAllMember, since GetType Is rejects subclasses of either; anything
    ''' else returns silently. It then repeats the ByRef overload's steps, also passing
    ''' QueryGraphSviMemberi to the member, but does not call PrepareGraph3D.
    ''' </summary>
    Public Overridable Sub OnMenuStandardGraph(ByVal sender As Object, ByVal e As System.EventArgs) Implements QueryContext.IQueryGraph2DStyle.OnMenuStandardGraph
        If sender Is Nothing Then Exit Sub
        If sender.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) = False Then Exit Sub
        ' The implicit conversion from Object relies on Option Strict Off; the exact type test
        ' above guarantees it succeeds.
        Dim menuitem As System.Windows.Forms.ToolStripMenuItem = sender
        If menuitem Is Nothing Then Exit Sub
        If menuitem.Tag Is Nothing Then Exit Sub
        If menuitem.Tag.GetType Is GetType(QueryContext.QueryGraph2DAllMember) Then
            Dim MyMdxGraph2DAllMember As QueryContext.QueryGraph2DAllMember = menuitem.Tag
            '------------------
            If (MyMdxGraph2DAllMember.IQueryGraph2DStyle Is Nothing) Then MyMdxGraph2DAllMember.IQueryGraph2DStyle = Me
            Caption = MyMdxGraph2DAllMember.GraphName
            '===================
            menuSelectedMeasure.Tag = MyMdxGraph2DAllMember
            '===================
            If (MyMdxGraph2DAllMember.Data Is Nothing) Then
                '===================
                ClearGraph()
                '----------------------------------------
                Exit Sub
            End If
            '=====================================================
            MyMdxGraph2DAllMember.AddPeriods = True
            ' The member receives the panel's collection before InitialiseChart2d runs, so it is
            ' in place for that call.
            MyMdxGraph2DAllMember.QueryGraphSviMemberiKojeImam = QueryGraphSviMemberi
            MyMdxGraph2DAllMember.InitialiseChart2d(Grid)
            MyMdxGraph2DAllMember.AddPeriods = False
            OnPropertyChanged(PropertyEnum.Graph2D, MyMdxGraph2DAllMember)
            '------------------------------------------------------------------
        End If
    End Sub
    ''' <summary>
    ''' Chooses which axis routines run for the current member, then applies its graph properties.
    ''' Pair measures use the PairMeasure variants, stacked members the ColumnsAsOnePoint and
    ''' ColumnsAsOneAxis variants, and others the plain ones; in every branch the Y maximum is found
    ''' before the X and Y axes are set. Without a current member it does nothing; the GraphType
    ''' setter calls it.
    ''' </summary>
    Protected Overridable Sub SetGraphProperties()
        If (menuSelectedMeasure.Tag Is Nothing) Then Exit Sub
        If (menuSelectedMeasure.Tag.GetType() Is GetType(QueryContext.QueryGraph2DAllMember)) = False Then Exit Sub
        Dim MyQueryGraph2DAllMember = CType(menuSelectedMeasure.Tag, QueryContext.QueryGraph2DAllMember)
        ' IsPairMeasure is tested before IfStacked, so a pair member that is also marked stacked
        ' still takes the pair routines.
        If (MyQueryGraph2DAllMember.IsPairMeasure) Then
            MyQueryGraph2DAllMember.FindAxisYMaxValue_PairMeasures()
            MyQueryGraph2DAllMember.SetAxisXForGraph_PairMeasure()
            MyQueryGraph2DAllMember.SetAxisYForGraph_PairMeasure()
        Else
            If (MyQueryGraph2DAllMember.IfStacked) Then
                MyQueryGraph2DAllMember.FindAxisYMaxValue_ColumnsAsOnePoint()
                MyQueryGraph2DAllMember.SetAxisXForGraph_ColumnsAsOneAxis()

                MyQueryGraph2DAllMember.SetAxisYForGraph_ColumnAsOnePoint()
            Else
                MyQueryGraph2DAllMember.FindAxisYMaxValue()
                MyQueryGraph2DAllMember.SetAxisXForGraph()
                MyQueryGraph2DAllMember.SetAxisYForGraph()
            End If
        End If
        MyQueryGraph2DAllMember.SetGraphProperties()
    End Sub

    ''' <summary>
    ''' Redraws the current member. When 3D is on and a style is attached, depth, elevation and
    ''' rotation go back to 10, except that a Pie style gets elevation 75; the values are written to
    ''' the fields and the style directly, bypassing the Show3D setters, so these statements leave
    ''' the chart's View3D as it is. AddPeriods is set True and not reset here, then
    ''' InitialiseChart2d runs without a grid argument and PrepareGraph3D follows.
    ''' </summary>
    Public Overridable Sub ResetGraphProperties()
        If (menuSelectedMeasure.Tag Is Nothing) Then Exit Sub
        If (menuSelectedMeasure.Tag.GetType() Is GetType(QueryContext.QueryGraph2DAllMember)) = False Then Exit Sub
        Dim MyQueryGraph2DAllMember = CType(menuSelectedMeasure.Tag, QueryContext.QueryGraph2DAllMember)
        '------------------------------
        MyQueryGraph2DAllMember.AddPeriods = True
        '----------
        Try
            ' Runs only when 3D is on and a style is attached; with 3D off the stored view is kept
            ' as it was.
            If ((Show3D) AndAlso (Not mvarIQueryGraphStyle Is Nothing)) Then
                mvarShow3DDepth = 10
                mvarShow3DElevation = 10
                ' Worked example: a Pie style stores elevation 75; when the Show3D setter later
                ' pushes it to a pie chart it becomes 90 - 75 = 15, while a bar chart takes 10 as
                ' given. This Pie test reads the style's type, not GraphControl's chart type.
                If mvarIQueryGraphStyle.QueryGraph2DType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraph2DEnum.Pie Then mvarShow3DElevation = 75
                mvarShow3DRotation = 10
                mvarIQueryGraphStyle.Show3DDepth = mvarShow3DDepth
                mvarIQueryGraphStyle.Show3DElevation = mvarShow3DElevation
                mvarIQueryGraphStyle.Show3DRotation = mvarShow3DRotation
            End If
        Catch ex As Exception
        End Try
        '------------------------------------------------
        MyQueryGraph2DAllMember.InitialiseChart2d()
        '-------------------------------------
        PrepareGraph3D()
    End Sub

    ''' <summary>
    ''' Copies the trend and statistic options onto the current member, with DoWe becoming
    ''' DoWeHaveTrends, FType ForecastType and FPeriod ForecastPeriod, applies the same 3D reset as
    ''' ResetGraphProperties, then re-initialises the chart. Unlike ResetGraphProperties it does not
    ''' call PrepareGraph3D afterwards, and it exits without changes when there is no current
    ''' member.
    ''' </summary>
    Public Overridable Sub ResetGraphTrends(ByVal DoWe As Boolean, ByVal FPeriod As Integer, ByVal FType As String, ByVal DoWeHaveAverage As Boolean, ByVal DoWeHaveMax As Boolean, ByVal DoWeHaveMin As Boolean, ByVal IfStacked As Boolean)
        If (menuSelectedMeasure.Tag Is Nothing) Then Exit Sub
        If (menuSelectedMeasure.Tag.GetType() Is GetType(QueryContext.QueryGraph2DAllMember)) = False Then Exit Sub
        Dim MyQueryGraph2DAllMember = CType(menuSelectedMeasure.Tag, QueryContext.QueryGraph2DAllMember)
        MyQueryGraph2DAllMember.DoWeHaveTrends = DoWe
        MyQueryGraph2DAllMember.ForecastType = FType
        MyQueryGraph2DAllMember.ForecastPeriod = FPeriod
        MyQueryGraph2DAllMember.DoWeHaveAverage = DoWeHaveAverage
        MyQueryGraph2DAllMember.DoWeHaveMax = DoWeHaveMax
        MyQueryGraph2DAllMember.DoWeHaveMin = DoWeHaveMin
        MyQueryGraph2DAllMember.IfStacked = IfStacked
        ''================================================
        MyQueryGraph2DAllMember.AddPeriods = True
        '----------
        Try
            ' Same 3D reset as ResetGraphProperties, including elevation 75 for a Pie style.
            If ((Show3D) AndAlso (Not mvarIQueryGraphStyle Is Nothing)) Then
                mvarShow3DDepth = 10
                mvarShow3DElevation = 10
                If mvarIQueryGraphStyle.QueryGraph2DType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraph2DEnum.Pie Then mvarShow3DElevation = 75
                mvarShow3DRotation = 10
                mvarIQueryGraphStyle.Show3DDepth = mvarShow3DDepth
                mvarIQueryGraphStyle.Show3DElevation = mvarShow3DElevation
                mvarIQueryGraphStyle.Show3DRotation = mvarShow3DRotation
            End If
        Catch ex As Exception
        End Try
        '----------------------------------------------------------------------------
        MyQueryGraph2DAllMember.InitialiseChart2d()
    End Sub

    ''' <summary>
    ''' Builds a new pair-measure member from QMs(0) and QMs(1) and makes it the current graph. With
    ''' DoWe False nothing happens. QMs must hold at least two measures: it is indexed before the
    ''' Try, so a shorter list throws to the caller, while every later failure is swallowed.
    ''' </summary>
    Public Overridable Sub ResetGraphPairMeasures(ByVal DoWe As Boolean, ByVal FPeriod As Integer, ByVal FType As String, ByVal DoWeHaveAverage As Boolean, ByVal QMeasures As QueryContext.QueryMeasures, ByVal QMs As QueryContext.QueryMeasures, ByVal QueryGraph2DAllM As QueryContext.QueryGraph2DAllMembers, ByVal IsItScatter As Boolean, ByVal IsItMeasureAsLabel As Boolean, ByVal IsItStDev As Boolean, ByVal MeasurePairSeparatePoints As Boolean)
        Dim QMsTemp As New QueryContext.QueryMeasures
        If (Not DoWe) Then Exit Sub
        ' Graph name is "P - " plus both captions, e.g. captions Sales and Cost give "P -
        ' Sales,Cost"; the name later becomes the Caption and the style's LastMeasure.
        Dim PairQueryGraph2DAllMember As New QueryContext.QueryGraph2DAllMember("P - " & QMs(0).MeasureCaption & "," & QMs(1).MeasureCaption)
        Try
            ' Only the first member flagged IsAllMeasure serves as the template, because of the
            ' Exit For below; if none exists nothing is copied into the pair.
            For Each QueryGraph2DAllMember As QueryContext.QueryGraph2DAllMember In QueryGraph2DAllM
                If (QueryGraph2DAllMember.IsAllMeasure) Then
                    If (Not QueryGraph2DAllMember.IQueryGraph2DStyle Is Nothing) Then
                        PairQueryGraph2DAllMember.IQueryGraph2DStyle = QueryGraph2DAllMember.IQueryGraph2DStyle
                    Else
                    End If
                    ' Labels, groups and group setters are appended one at a time, so the pair
                    ' gets the template's items in the same order.
                    For i As Integer = 0 To QueryGraph2DAllMember.LegendLabels.Count - 1
                        PairQueryGraph2DAllMember.LegendLabels.Add(QueryGraph2DAllMember.LegendLabels(i))
                    Next
                    For i As Integer = 0 To QueryGraph2DAllMember.DataLabels.Count - 1
                        PairQueryGraph2DAllMember.DataLabels.Add(QueryGraph2DAllMember.DataLabels(i))
                    Next
                    For i As Integer = 0 To QueryGraph2DAllMember.Groups.Count - 1
                        PairQueryGraph2DAllMember.Groups.Add(QueryGraph2DAllMember.Groups(i))
                    Next
                    For i As Integer = 0 To QueryGraph2DAllMember.GroupSetters.Count - 1
                        PairQueryGraph2DAllMember.GroupSetters.Add(QueryGraph2DAllMember.GroupSetters(i))
                    Next
                    ' Data can't be changed here!. This Data values are not summed up for this PairQueryGraph2DAllMember. Data should be combined in 
                    ' In DoColumnsNCube... 
                    ' See in DoColumnsNCube: PrepareMeasures()
                    PairQueryGraph2DAllMember.UpdateDataArray(QueryGraph2DAllMember.Data)
                    ' Trend, statistic, period and stacking flags are taken from the template as
                    ' they stand.
                    PairQueryGraph2DAllMember.DoWeHaveAverage = QueryGraph2DAllMember.DoWeHaveAverage
                    PairQueryGraph2DAllMember.DoWeHaveMax = QueryGraph2DAllMember.DoWeHaveMax
                    PairQueryGraph2DAllMember.DoWeHaveMin = QueryGraph2DAllMember.DoWeHaveMin
                    PairQueryGraph2DAllMember.DoWeHaveTrends = QueryGraph2DAllMember.DoWeHaveTrends
                    PairQueryGraph2DAllMember.AddPeriods = QueryGraph2DAllMember.AddPeriods
                    PairQueryGraph2DAllMember.IfStacked = QueryGraph2DAllMember.IfStacked
                    PairQueryGraph2DAllMember.ForecastPeriod = QueryGraph2DAllMember.ForecastPeriod
                    PairQueryGraph2DAllMember.ForecastType = QueryGraph2DAllMember.ForecastType
                    '-----------------------------------------------------------------
                    For i As Integer = PairQueryGraph2DAllMember.LegendLabels.Count To QueryGraph2DAllMember.LegendLabels.Count - 1
                        PairQueryGraph2DAllMember.LegendLabels.Add(QueryGraph2DAllMember.LegendLabels(i))
                    Next
                    '-----------------------------------------------------------------------------------------------
                    If (PairQueryGraph2DAllMember.QueryMeasuresInMDX Is Nothing) Then
                        ' Ovo se ne bi trebalo nikada desiti.....
                        PairQueryGraph2DAllMember.QueryMeasuresInMDX = New QueryContext.QueryMeasures
                        ' Whichever of the three branches runs, QueryMeasuresInMDX is refilled
                        ' with the numeric measures of QMeasures in their order, e.g. Units
                        ' (numeric), Name (not numeric), Sales (numeric) gives Units, Sales.
                        For Each QueryMeasure As QueryContext.QueryMeasure In QMeasures
                            If (QueryMeasure.IsNumeric) Then PairQueryGraph2DAllMember.QueryMeasuresInMDX.Add(QueryMeasure)
                        Next
                    Else
                        If (PairQueryGraph2DAllMember.QueryMeasuresInMDX.Count < 1) Then
                            For Each QueryMeasure As QueryContext.QueryMeasure In QMeasures
                                If (QueryMeasure.IsNumeric) Then PairQueryGraph2DAllMember.QueryMeasuresInMDX.Add(QueryMeasure)
                            Next
                        Else
                            ' Clearing first keeps earlier entries from staying alongside the new
                            ' ones.
                            PairQueryGraph2DAllMember.QueryMeasuresInMDX.Clear()
                            For Each QueryMeasure As QueryContext.QueryMeasure In QMeasures
                                If (QueryMeasure.IsNumeric) Then PairQueryGraph2DAllMember.QueryMeasuresInMDX.Add(QueryMeasure)
                            Next
                        End If
                    End If

                    Exit For
                End If
            Next

            ' The pair is marked as a pair, not an all-measure graph; SetGraphProperties and
            ' ShowDataValues test IsPairMeasure to pick the pair routines for it.
            PairQueryGraph2DAllMember.IsAllMeasure = False
            PairQueryGraph2DAllMember.IsPairMeasure = True
            PairQueryGraph2DAllMember.IsItScatter = IsItScatter
            PairQueryGraph2DAllMember.IsMeasureAsLabel = IsItMeasureAsLabel
            PairQueryGraph2DAllMember.IsStDev = IsItStDev
            PairQueryGraph2DAllMember.MeasurePairSeparatePoints = MeasurePairSeparatePoints
            PairQueryGraph2DAllMember.Measure1Format = QMs(0).FormatStringOriginal
            PairQueryGraph2DAllMember.Measure2Format = QMs(1).FormatStringOriginal
            PairQueryGraph2DAllMember.Measure1UniqueName = QMs(0).MeasureName
            PairQueryGraph2DAllMember.Measure2UniqueName = QMs(1).MeasureName
            ' The two captions are joined with four bars, e.g. "Sales||||Cost".
            PairQueryGraph2DAllMember.PairMeasureNames = QMs(0).MeasureCaption & "||||" & QMs(1).MeasureCaption
            ' A1 and A2 are the positions of the two measures in QMeasures, matched by MeasureName
            ' with the first match winning; -1 means not found. E.g. QMeasures Units, Sales, Cost
            ' with QMs Sales, Cost gives A1 = 1 and A2 = 2.
            Dim A1, A2 As Integer
            A1 = -1
            A2 = -1
            Dim AT As Integer = 0
            For i As Integer = 0 To QMeasures.Count - 1
                If (QMs(0).MeasureName = QMeasures(i).MeasureName) Then
                    A1 = i
                    Exit For
                End If
            Next
            For i As Integer = 0 To QMeasures.Count - 1
                If (QMs(1).MeasureName = QMeasures(i).MeasureName) Then
                    A2 = i
                    Exit For
                End If
            Next
            PairQueryGraph2DAllMember.Measure1index = A1
            PairQueryGraph2DAllMember.Measure2index = A2

            ' If either measure is missing from QMeasures the method stops here: the new pair is
            ' never added, Tag and caption keep the previous graph, and the indices just set are
            ' discarded with the pair.
            If (A1 = -1) Or (A2 = -1) Then Exit Sub

            ' Replaces the first existing pair member; Exit For right after Remove stops the
            ' enumeration before it would continue over the changed collection.
            For Each QueryGraph2DAllMember As QueryContext.QueryGraph2DAllMember In QueryGraph2DAllM
                If (QueryGraph2DAllMember.IsPairMeasure) Then
                    QueryGraph2DAllM.Remove(QueryGraph2DAllMember)
                    Exit For
                End If
            Next

            ' The new pair is added with True as the second argument and then becomes the current
            ' graph through menuSelectedMeasure.Tag.
            QueryGraph2DAllM.Add(PairQueryGraph2DAllMember, True)
            '=====================================================================================================================
            menuSelectedMeasure.Tag = PairQueryGraph2DAllMember
            '=====================================================================================================================
            If (menuSelectedMeasure.Tag Is Nothing) Then Exit Sub
            If (menuSelectedMeasure.Tag.GetType() Is GetType(QueryContext.QueryGraph2DAllMember)) = False Then Exit Sub

            ' Caption switches to the pair name before the chart is re-initialised.
            Caption = PairQueryGraph2DAllMember.GraphName
            '----------------------
            Try
                ' Same 3D reset as ResetGraphProperties, 10 for depth, elevation and rotation or
                ' elevation 75 for a Pie style, written to fields and style only.
                If ((Show3D) AndAlso (Not mvarIQueryGraphStyle Is Nothing)) Then
                    mvarShow3DDepth = 10
                    mvarShow3DElevation = 10
                    If mvarIQueryGraphStyle.QueryGraph2DType = Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraph2DEnum.Pie Then mvarShow3DElevation = 75
                    mvarShow3DRotation = 10
                    mvarIQueryGraphStyle.Show3DDepth = mvarShow3DDepth
                    mvarIQueryGraphStyle.Show3DElevation = mvarShow3DElevation
                    mvarIQueryGraphStyle.Show3DRotation = mvarShow3DRotation
                End If
            Catch ex As Exception
            End Try
            '-----------------------------------------------------
            If (Not mvarIQueryGraphStyle Is Nothing) Then mvarIQueryGraphStyle.LastMeasure = PairQueryGraph2DAllMember.GraphName
            '-----------------------------------------------------
            QueryGraphSviMemberi = QueryGraph2DAllM
            ' The panel has adopted the collection it was given, and the pair member gets the same
            ' collection and the panel's Grid before InitialiseChart2d runs without arguments.
            PairQueryGraph2DAllMember.Grid = Grid
            PairQueryGraph2DAllMember.QueryGraphSviMemberiKojeImam = QueryGraph2DAllM
            PairQueryGraph2DAllMember.InitialiseChart2d()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of the setters: reads the live chart state back into the fields without writing to
    ''' the style object. Depth, elevation, rotation and shading are read only while group 0 uses
    ''' 3D; otherwise those fields keep their earlier values. A failure part way leaves the fields
    ''' read so far updated.
    ''' </summary>
    Public Overridable Sub CheckGraphProperties()
        Try
            mvarShow3D = GraphControl.ChartGroups(0).Use3D
            If (mvarShow3D) Then
                mvarShow3DDepth = GraphControl.ChartArea.PlotArea.View3D.Depth
                mvarShow3DElevation = GraphControl.ChartArea.PlotArea.View3D.Elevation
                mvarShow3DRotation = GraphControl.ChartArea.PlotArea.View3D.Rotation
                mvarShow3DShading = GraphControl.ChartArea.PlotArea.View3D.Shading
            End If
            mvarShowInverted = GraphControl.ChartArea.Inverted
            ' ShowLabels and ShowLabelsX are both taken from the X axis value labels; a count of 0
            ' reads as hidden.
            mvarShowLabels = ((GraphControl.ChartArea.AxisX.ValueLabels.Count > 0))
            mvarShowLabelsX = ((GraphControl.ChartArea.AxisX.ValueLabels.Count > 0))
            mvarShowLabelsY = ((GraphControl.ChartArea.AxisY.ValueLabels.Count > 0))
            mvarShowLegend = GraphControl.Legend.Visible
            mvarShowOutline = GraphControl.ChartGroups(0).ShowOutline
            mvarShowStacked = GraphControl.ChartGroups(0).Stacked
            ' Grid lines count as shown only when both major and minor lines are visible, matching
            ' the GridLinesAxisX and GridLinesAxisY setters, which switch the two together.
            mvarGridLinesAxisX = ((GraphControl.ChartArea.AxisX.GridMajor.Visible) AndAlso (GraphControl.ChartArea.AxisX.GridMinor.Visible))
            mvarGridLinesAxisY = ((GraphControl.ChartArea.AxisY.GridMajor.Visible) AndAlso (GraphControl.ChartArea.AxisY.GridMinor.Visible))
            mvarAxisXVisible = GraphControl.ChartArea.AxisX.Visible
            mvarAxisYVisible = GraphControl.ChartArea.AxisY.Visible
            mvarAxisXReversed = GraphControl.ChartArea.AxisX.Reversed
            mvarAxisYReversed = GraphControl.ChartArea.AxisY.Reversed
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region " Graph Protected / Private "
    ''' <summary>
    ''' On mouse down, calls OnPanelChanged(True) on the object in Tag when it derives from
    ''' CubePlayerMultiResultsDataSource. IsSubclassOf is false for that type itself, so only a Tag
    ''' of a derived type triggers the call; other tags and any exception are ignored.
    ''' </summary>
    Protected Overridable Sub OnGraphControlMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            If Me.Tag Is Nothing Then Exit Sub
            If (Me.Tag.GetType.IsSubclassOf(GetType(CubePlayerMultiResultsDataSource))) Then
                DirectCast(Me.Tag, CubePlayerMultiResultsDataSource).OnPanelChanged(True)
            End If
        Catch ex As Exception
            Dim S As String = ""
        End Try
    End Sub
    Protected Overridable Sub OnGraphControlMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub
    Protected Overridable Sub OnGraphControlMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    ''' <summary>
    ''' Overridable hook called at the end of the ByRef OnMenuStandardGraph and of
    ''' ResetGraphProperties; it does nothing in this class.
    ''' </summary>
    Protected Overridable Sub PrepareGraph3D()
    End Sub

#End Region

#End Region

#Region "ICPGraph2DSetting"

    ''' <summary>
    ''' Without a style the getter returns whatever was cached last, which is Nothing for a panel
    ''' that never had a style.
    ''' </summary>
    Public ReadOnly Property CPGraph2DSetting() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DSetting Implements QueryContext.IQueryGraph2DStyle.CPGraph2DSetting
        Get
            ' The query builds a new settings object when it reloads (Undo): the setters write to that one.
            If (Not mvarIQueryGraphStyle Is Nothing) Then mvarCPGraph2DSetting = mvarIQueryGraphStyle.CPGraph2DSetting
            Return mvarCPGraph2DSetting
        End Get
    End Property
    ''' <summary>
    ''' Setters in this region mostly follow one pattern: update the field, apply it to
    ''' GraphControl, then, when a style is attached, write it to the style and to the matching node
    ''' of its CPGraph2DSetting tree, each level checked for Nothing first. With no style the chart
    ''' still changes, but nothing is kept outside this panel.
    ''' </summary>
    Property AxisXReversed() As Boolean Implements QueryContext.IQueryGraph2DStyle.AxisXReversed
        Get
            Return mvarAxisXReversed
        End Get
        Set(ByVal Value As Boolean)
            mvarAxisXReversed = Value
            GraphControl.ChartArea.AxisX.Reversed = mvarAxisXReversed
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.AxisXReversed = mvarAxisXReversed
                If (Not mvarIQueryGraphStyle.CPGraph2DSetting Is Nothing) AndAlso _
                   (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea Is Nothing) AndAlso _
                   (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX Is Nothing) Then
                    ' Reads mvarIQueryGraphStyle.CPGraph2DSetting directly rather than the cached
                    ' field, so the settings object the style currently holds is the one updated.
                    mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.Reversed = mvarAxisXReversed
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as AxisXReversed, for the X axis Visible flag.
    ''' </summary>
    Property AxisXVisible() As Boolean Implements QueryContext.IQueryGraph2DStyle.AxisXVisible
        Get
            Return mvarAxisXVisible
        End Get
        Set(ByVal Value As Boolean)
            mvarAxisXVisible = Value
            GraphControl.ChartArea.AxisX.Visible = mvarAxisXVisible
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.AxisXVisible = mvarAxisXVisible
                If (Not mvarIQueryGraphStyle.CPGraph2DSetting Is Nothing) AndAlso _
                   (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea Is Nothing) AndAlso _
                   (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX Is Nothing) Then
                    mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.Visible = mvarAxisXVisible
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as AxisXReversed, for the Y axis Reversed flag and its AxisY node.
    ''' </summary>
    Property AxisYReversed() As Boolean Implements QueryContext.IQueryGraph2DStyle.AxisYReversed
        Get
            Return mvarAxisYReversed
        End Get
        Set(ByVal Value As Boolean)
            mvarAxisYReversed = Value
            GraphControl.ChartArea.AxisY.Reversed = mvarAxisYReversed
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.AxisYReversed = mvarAxisYReversed
                If (Not mvarIQueryGraphStyle.CPGraph2DSetting Is Nothing) AndAlso _
                   (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea Is Nothing) AndAlso _
                   (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY Is Nothing) Then
                    mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.Reversed = mvarAxisYReversed
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as AxisXReversed, for the Y axis Visible flag and its AxisY node.
    ''' </summary>
    Property AxisYVisible() As Boolean Implements QueryContext.IQueryGraph2DStyle.AxisYVisible
        Get
            Return mvarAxisYVisible
        End Get
        Set(ByVal Value As Boolean)
            mvarAxisYVisible = Value
            GraphControl.ChartArea.AxisY.Visible = mvarAxisYVisible
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.AxisYVisible = mvarAxisYVisible
                If (Not mvarIQueryGraphStyle.CPGraph2DSetting Is Nothing) AndAlso _
                   (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea Is Nothing) AndAlso _
                   (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY Is Nothing) Then
                    mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.Visible = mvarAxisYVisible
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns GraphControl itself, the same chart instance the setters modify.
    ''' </summary>
    ReadOnly Property Chart2DControl() As C1.Win.C1Chart.C1Chart Implements QueryContext.IQueryGraph2DStyle.Chart2DControl
        Get
            Return GraphControl
        End Get
    End Property
    ''' <summary>
    ''' Applied to the Bar settings of chart group 0 only and stored on the style's ClusterOverlap;
    ''' the CPGraph2DSetting tree is not updated for this value.
    ''' </summary>
    Property ClusterOverlap() As Integer Implements QueryContext.IQueryGraph2DStyle.ClusterOverlap
        Get
            Return mvarClusterOverlap
        End Get
        Set(ByVal Value As Integer)
            mvarClusterOverlap = Value

            GraphControl.ChartGroups(0).Bar.ClusterOverlap = mvarClusterOverlap
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.ClusterOverlap = mvarClusterOverlap
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same as ClusterOverlap for the cluster width, 85 by default.
    ''' </summary>
    Property ClusterWidth() As Integer Implements QueryContext.IQueryGraph2DStyle.ClusterWidth
        Get
            Return mvarClusterWidth
        End Get
        Set(ByVal Value As Integer)
            mvarClusterWidth = Value
            GraphControl.ChartGroups(0).Bar.ClusterWidth = mvarClusterWidth
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.ClusterWidth = mvarClusterWidth
            End If
        End Set
    End Property
    ''' <summary>
    ''' Sets no chart property here: the setter stores the flag, forces a repaint with Refresh and
    ''' persists it to the style.
    ''' </summary>
    Property DrawGradient() As Boolean Implements QueryContext.IQueryGraph2DStyle.DrawGradient
        Get
            Return mvarDrawGradient
        End Get
        Set(ByVal Value As Boolean)
            mvarDrawGradient = Value
            GraphControl.Refresh()
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.DrawGradient = mvarDrawGradient
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same as DrawGradient for the hatched fill flag.
    ''' </summary>
    Property DrawHatched() As Boolean Implements QueryContext.IQueryGraph2DStyle.DrawHatched
        Get
            Return mvarDrawHatched
        End Get
        Set(ByVal Value As Boolean)
            mvarDrawHatched = Value
            GraphControl.Refresh()
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.DrawHatched = mvarDrawHatched
            End If
        End Set
    End Property
    ''' <summary>
    ''' Major and minor grid lines are switched together, which is also how CheckGraphProperties
    ''' reads them back.
    ''' </summary>
    Property GridLinesAxisX() As Boolean Implements QueryContext.IQueryGraph2DStyle.GridLinesAxisX
        Get
            Return mvarGridLinesAxisX
        End Get
        Set(ByVal Value As Boolean)
            mvarGridLinesAxisX = Value
            GraphControl.ChartArea.AxisX.GridMajor.Visible = mvarGridLinesAxisX
            GraphControl.ChartArea.AxisX.GridMinor.Visible = mvarGridLinesAxisX
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.GridLinesAxisX = mvarGridLinesAxisX
                If (Not mvarIQueryGraphStyle.CPGraph2DSetting Is Nothing) AndAlso _
                   (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea Is Nothing) AndAlso _
                   (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX Is Nothing) Then
                    mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.GridMajor = mvarGridLinesAxisX
                    mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.GridMinor = mvarGridLinesAxisX
                End If
            End If
        End Set
    End Property
    Property GridLinesAxisY() As Boolean Implements QueryContext.IQueryGraph2DStyle.GridLinesAxisY
        Get
            Return mvarGridLinesAxisY
        End Get
        Set(ByVal Value As Boolean)
            mvarGridLinesAxisY = Value
            GraphControl.ChartArea.AxisY.GridMajor.Visible = mvarGridLinesAxisY
            GraphControl.ChartArea.AxisY.GridMinor.Visible = mvarGridLinesAxisY
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.GridLinesAxisY = mvarGridLinesAxisY
                If (Not mvarIQueryGraphStyle.CPGraph2DSetting Is Nothing) AndAlso _
                   (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea Is Nothing) AndAlso _
                   (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY Is Nothing) Then
                    mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.GridMajor = mvarGridLinesAxisY
                    mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.GridMinor = mvarGridLinesAxisY
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' The offset reaches the chart only when group 0 is a Pie, where every series in that group
    ''' gets it; for other chart types only the field and style change. E.g. the default 25 goes to
    ''' each pie series when this setter runs on a pie chart.
    ''' </summary>
    Property Offset() As Integer Implements QueryContext.IQueryGraph2DStyle.Offset
        Get
            Return mvarOffset
        End Get
        Set(ByVal Value As Integer)
            mvarOffset = Value
            Dim ChartSeries As C1.Win.C1Chart.ChartDataSeries
            ' Tests GraphControl's group 0 type rather than the mvarGraphType field.
            If (GraphControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Pie) Then
                If GraphControl.ChartGroups(0).ChartData.SeriesList.Count > 0 Then
                    For Each ChartSeries In GraphControl.ChartGroups(0).ChartData.SeriesList
                        ChartSeries.Offset = mvarOffset
                    Next
                End If
            End If
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.Offset = mvarOffset
            End If
        End Set
    End Property
    ''' <summary>
    ''' Switches 3D on group 0. When on, the stored depth, elevation and rotation go to View3D, with
    ''' a pie's elevation converted to 90 minus the stored value, e.g. 10 becomes 80 and 75 becomes
    ''' 15. When off, View3D is zeroed but the fields keep their values, so switching back on
    ''' restores the previous view. The Pie test here reads the live chart type.
    ''' </summary>
    Property Show3D() As Boolean Implements QueryContext.IQueryGraph2DStyle.Show3D
        Get
            Return mvarShow3D
        End Get
        Set(ByVal Value As Boolean)
            mvarShow3D = Value
            GraphControl.ChartGroups(0).Use3D = mvarShow3D
            If (mvarShow3D) Then
                GraphControl.ChartArea.PlotArea.View3D.Depth = Show3DDepth
                If Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Pie Then
                    GraphControl.ChartArea.PlotArea.View3D.Elevation = 90 - Show3DElevation
                Else
                    GraphControl.ChartArea.PlotArea.View3D.Elevation = Show3DElevation
                End If
                GraphControl.ChartArea.PlotArea.View3D.Rotation = Show3DRotation
            Else
                GraphControl.ChartArea.PlotArea.View3D.Depth = 0
                GraphControl.ChartArea.PlotArea.View3D.Elevation = 0
                GraphControl.ChartArea.PlotArea.View3D.Rotation = 0
            End If
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.Show3D = mvarShow3D
                If (Not mvarIQueryGraphStyle.CPGraph2DSetting Is Nothing) AndAlso _
                   (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DPlotArea Is Nothing) AndAlso _
                   (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D Is Nothing) Then
                    mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D.Enabled = mvarShow3D
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' The new depth reaches View3D only while 3D is on; otherwise it waits in the field until the
    ''' Show3D setter pushes it.
    ''' </summary>
    Property Show3DDepth() As Integer Implements QueryContext.IQueryGraph2DStyle.Show3DDepth
        Get
            Return mvarShow3DDepth
        End Get
        Set(ByVal Value As Integer)
            mvarShow3DDepth = Value
            If (Show3D) Then
                GraphControl.ChartArea.PlotArea.View3D.Depth = Value
            End If
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.Show3DDepth = mvarShow3DDepth
            End If
        End Set
    End Property
    ''' <summary>
    ''' Written to View3D as given while 3D is on, without the 90-minus conversion the Show3D setter
    ''' applies to pie charts.
    ''' </summary>
    Property Show3DElevation() As Integer Implements QueryContext.IQueryGraph2DStyle.Show3DElevation
        Get
            Return mvarShow3DElevation
        End Get
        Set(ByVal Value As Integer)
            mvarShow3DElevation = Value
            If (Show3D) Then
                GraphControl.ChartArea.PlotArea.View3D.Elevation = Value
            End If
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.Show3DElevation = mvarShow3DElevation
            End If
        End Set
    End Property
    ''' <summary>
    ''' Like Show3DDepth, for rotation: applied to View3D only while 3D is on, always persisted when
    ''' a style exists.
    ''' </summary>
    Property Show3DRotation() As Integer Implements QueryContext.IQueryGraph2DStyle.Show3DRotation
        Get
            Return mvarShow3DRotation
        End Get
        Set(ByVal Value As Integer)
            mvarShow3DRotation = Value
            If (Show3D) Then
                GraphControl.ChartArea.PlotArea.View3D.Rotation = Value
            End If
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.Show3DRotation = mvarShow3DRotation
            End If
        End Set
    End Property
    ''' <summary>
    ''' Shading reaches View3D only while 3D is on; the field and style are updated either way.
    ''' </summary>
    Property Show3DShading() As C1.Win.C1Chart.ShadingEnum Implements QueryContext.IQueryGraph2DStyle.Show3DShading
        Get
            Return mvarShow3DShading
        End Get
        Set(ByVal Value As C1.Win.C1Chart.ShadingEnum)
            mvarShow3DShading = Value
            If (Show3D) Then
                GraphControl.ChartArea.PlotArea.View3D.Shading = Value
            End If
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.Show3DShading = mvarShow3DShading
            End If
        End Set
    End Property

    ''' <summary>
    ''' Applied to ChartArea.Inverted and persisted to the style's ShowInverted only; the
    ''' CPGraph2DSetting tree is not touched.
    ''' </summary>
    Property ShowInverted() As Boolean Implements QueryContext.IQueryGraph2DStyle.ShowInverted
        Get
            Return mvarShowInverted
        End Get
        Set(ByVal Value As Boolean)
            mvarShowInverted = Value
            GraphControl.ChartArea.Inverted = Value
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.ShowInverted = mvarShowInverted
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored in the field and the style only; no chart property changes here, and ShowDataValues
    ''' writes the style's ShowLabels directly without updating this field.
    ''' </summary>
    Property ShowLabels() As Boolean Implements QueryContext.IQueryGraph2DStyle.ShowLabels
        Get
            Return mvarShowLabels
        End Get
        Set(ByVal Value As Boolean)
            mvarShowLabels = Value
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.ShowLabels = mvarShowLabels
            End If
        End Set
    End Property

    ''' <summary>
    ''' When no graph is current the value is dropped and the field keeps its old value. Otherwise
    ''' the field and style are updated and the current member's X axis is rebuilt with
    ''' SetAxisXForGraph.
    ''' </summary>
    Property ShowLabelsX() As Boolean Implements QueryContext.IQueryGraph2DStyle.ShowLabelsX
        Get
            Return mvarShowLabelsX
        End Get
        Set(ByVal Value As Boolean)
            If (QueryGraph2DAllMember Is Nothing) Then Exit Property
            mvarShowLabelsX = Value
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.ShowLabelsX = mvarShowLabelsX
            End If
            QueryGraph2DAllMember.SetAxisXForGraph()

        End Set
    End Property

    ''' <summary>
    ''' Stored in the field and the style only; no chart call follows.
    ''' </summary>
    Property ShowLabelsY() As Boolean Implements QueryContext.IQueryGraph2DStyle.ShowLabelsY
        Get
            Return mvarShowLabelsY
        End Get
        Set(ByVal Value As Boolean)
            mvarShowLabelsY = Value
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.ShowLabelsY = mvarShowLabelsY
            End If
        End Set
    End Property


    ''' <summary>
    ''' Legend visibility is applied to the chart and persisted both as the style's ShowLegend and
    ''' as the Enabled flag of the legend property node.
    ''' </summary>
    Property ShowLegend() As Boolean Implements QueryContext.IQueryGraph2DStyle.ShowLegend
        Get
            Return mvarShowLegend
        End Get
        Set(ByVal Value As Boolean)
            mvarShowLegend = Value
            GraphControl.Legend.Visible = Value
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.ShowLegend = mvarShowLegend
                If (Not mvarIQueryGraphStyle.CPGraph2DSetting Is Nothing) AndAlso _
                   (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DLegend Is Nothing) AndAlso _
                   (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DLegendProperty Is Nothing) Then
                    mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DLegendProperty.Enabled = mvarShowLegend
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Outline applies to chart group 0 only and is persisted to the style, not to the
    ''' CPGraph2DSetting tree.
    ''' </summary>
    Property ShowOutline() As Boolean Implements QueryContext.IQueryGraph2DStyle.ShowOutline
        Get
            Return mvarShowOutline
        End Get
        Set(ByVal Value As Boolean)
            mvarShowOutline = Value
            GraphControl.ChartGroups(0).ShowOutline = Value
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.ShowOutline = mvarShowOutline
            End If
        End Set
    End Property
    ''' <summary>
    ''' Acts only when the value changes, so setting the same value twice does no work. It persists
    ''' the flag, stops there when no graph is current, otherwise reapplies graph properties with
    ''' the pair or normal routine and, when switching on, adjusts the chart's labels unless the
    ''' stored label property already has compass 10, Connected True and offset 10.
    ''' </summary>
    Property ShowDataValues() As Boolean Implements QueryContext.IQueryGraph2DStyle.ShowDataValues
        Get
            Return mvarShowPointValues
        End Get
        Set(ByVal Value As Boolean)
            If (Not (mvarShowPointValues = Value)) Then
                mvarShowPointValues = Value
                If ((Not mvarIQueryGraphStyle Is Nothing) AndAlso _
                    (Not mvarIQueryGraphStyle.CPGraph2DSetting Is Nothing) AndAlso _
                    (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartLabel Is Nothing) AndAlso _
                    (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty Is Nothing)) Then
                    ' Both the style's ShowLabels and the label property's Enabled are set before
                    ' the current-member check, so they persist even when nothing is drawn.
                    mvarIQueryGraphStyle.ShowLabels = Value
                    mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Enabled = Value
                End If
                If (QueryGraph2DAllMember Is Nothing) Then Exit Property
                '---------------------------------------------------
                If ((Not mvarIQueryGraphStyle Is Nothing) AndAlso _
                    (Not mvarIQueryGraphStyle.CPGraph2DSetting Is Nothing) AndAlso _
                    (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartLabel Is Nothing) AndAlso _
                    (Not mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty Is Nothing)) Then
                    mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Enabled = mvarShowPointValues
                End If
                ' Graph properties are reapplied before the labels are adjusted, so the loop below
                ' works on whatever labels the chart holds after these routines run.
                If (QueryGraph2DAllMember.IsPairMeasure) Then QueryGraph2DAllMember.SetGraphProperties_PairMeasure() Else QueryGraph2DAllMember.SetGraphProperties()
                If (mvarShowPointValues) Then
                    Try
                        ' With no style attached this dereference throws, the outer Catch ends the
                        ' block, and no label is adjusted.
                        Dim MyCPGraph2DLabelProperty As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DLabelProperty = mvarIQueryGraphStyle.CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty
                        ' The three tests chain, each running only while the previous one passed.
                        ' E.g. compass 10, connected and offset 10 leave Connected True and the
                        ' labels untouched; compass 4 makes it False at the first test and every
                        ' label is adjusted.
                        Dim Connected As Boolean = True
                        If Connected Then Connected = (MyCPGraph2DLabelProperty.Compass = 10)
                        If Connected Then Connected = (MyCPGraph2DLabelProperty.Connected)
                        If Connected Then Connected = (MyCPGraph2DLabelProperty.Offset = 10)
                        If (Not Connected) Then
                            Try
                                ' Nothing to adjust when the chart has no label collection or it
                                ' is empty; Exit Try leaves just this inner block.
                                If (Chart2DControl.ChartLabels Is Nothing) Then Exit Try
                                If (Chart2DControl.ChartLabels.LabelsCollection Is Nothing) Then Exit Try
                                If (Chart2DControl.ChartLabels.LabelsCollection.Count <= 0) Then Exit Try
                                ' For a pair graph each label only takes the stored Connected
                                ' flag; compass and offset stay as set.
                                If ((QueryGraph2DAllMember IsNot Nothing) AndAlso (QueryGraph2DAllMember.IsPairMeasure)) Then
                                    For Each OneLabel As C1.Win.C1Chart.Label In Chart2DControl.ChartLabels.LabelsCollection
                                        OneLabel.Connected = MyCPGraph2DLabelProperty.Connected
                                    Next
                                Else
                                    ' On a pie, labels attached to group 0 get compass 9
                                    ' regardless of the stored compass, plus the stored Connected
                                    ' flag; labels of any other group get compass 4 when the
                                    ' stored compass lies in 0 to 10, and are never connected.
                                    If (Chart2DControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Pie) Then
                                        For Each OneLabel As C1.Win.C1Chart.Label In Chart2DControl.ChartLabels.LabelsCollection
                                            If (OneLabel.AttachMethodData.GroupIndex = 0) Then
                                                OneLabel.Compass = 9
                                                ' The offset rule is the same for every label: a
                                                ' stored offset other than 10 sets the label's
                                                ' offset to 10, while a stored 10 leaves the label
                                                ' offset as the chart routines set it. E.g. stored
                                                ' 25 gives 10.
                                                If (Not (MyCPGraph2DLabelProperty.Offset = 10)) Then OneLabel.Offset = 10
                                                OneLabel.Connected = MyCPGraph2DLabelProperty.Connected
                                            Else
                                                If ((MyCPGraph2DLabelProperty.Compass >= 0) AndAlso (MyCPGraph2DLabelProperty.Compass <= 10)) Then OneLabel.Compass = 4
                                                If (Not (MyCPGraph2DLabelProperty.Offset = 10)) Then OneLabel.Offset = 10
                                                OneLabel.Connected = False
                                            End If
                                        Next
                                    Else
                                        ' On other chart types, group 0 labels copy the stored
                                        ' compass when it lies in 0 to 10 and keep their own
                                        ' otherwise; labels of other groups follow the same rule
                                        ' as on a pie.
                                        For Each OneLabel As C1.Win.C1Chart.Label In Chart2DControl.ChartLabels.LabelsCollection
                                            If (OneLabel.AttachMethodData.GroupIndex = 0) Then
                                                If ((MyCPGraph2DLabelProperty.Compass >= 0) AndAlso (MyCPGraph2DLabelProperty.Compass <= 10)) Then OneLabel.Compass = MyCPGraph2DLabelProperty.Compass
                                                If (Not (MyCPGraph2DLabelProperty.Offset = 10)) Then OneLabel.Offset = 10
                                                OneLabel.Connected = MyCPGraph2DLabelProperty.Connected
                                            Else
                                                If ((MyCPGraph2DLabelProperty.Compass >= 0) AndAlso (MyCPGraph2DLabelProperty.Compass <= 10)) Then OneLabel.Compass = 4
                                                If (Not (MyCPGraph2DLabelProperty.Offset = 10)) Then OneLabel.Offset = 10
                                                OneLabel.Connected = False
                                            End If
                                        Next
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                    Catch ex As Exception

                    End Try
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' The field is updated even when no graph is current, but the chart and style only change when
    ''' one is. Stacking group 0 also switches the Y axis maximum between the current member's
    ''' StackedMaxY and MaxY.
    ''' </summary>
    Property ShowStacked() As Boolean Implements QueryContext.IQueryGraph2DStyle.ShowStacked
        Get
            Return mvarShowStacked
        End Get
        Set(ByVal Value As Boolean)
            mvarShowStacked = Value
            If (QueryGraph2DAllMember Is Nothing) Then Exit Property
            If (mvarShowStacked) Then
                GraphControl.ChartGroups(0).Stacked = True
                GraphControl.ChartArea.AxisY.Max = QueryGraph2DAllMember.StackedMaxY
            Else
                GraphControl.ChartGroups(0).Stacked = False
                GraphControl.ChartArea.AxisY.Max = QueryGraph2DAllMember.MaxY
            End If
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.ShowStacked = mvarShowStacked
            End If
            ' For a stacked XYPlot the highlight activation of group 0 is set to the enum value 0.
            If ((mvarShowStacked) AndAlso (GraphControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.XYPlot)) Then
                GraphControl.ChartGroups(0).ChartData.HighLight.Activation = CType(0, C1.Win.C1Chart.HighlightActivationEnum)
            End If
            ' On a pie, chart group 1's Stacked flag follows group 0's, set or cleared.
            If ((mvarShowStacked) AndAlso (GraphControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Pie)) Then
                GraphControl.ChartGroups(1).Stacked = True
            End If
            If ((Not mvarShowStacked) AndAlso (GraphControl.ChartGroups(0).ChartType = C1.Win.C1Chart.Chart2DTypeEnum.Pie)) Then
                GraphControl.ChartGroups(1).Stacked = False
            End If
        End Set
    End Property
    ''' <summary>
    ''' Current graph, read from menuSelectedMeasure.Tag; returns Nothing when the Tag is empty or
    ''' not exactly a QueryGraph2DAllMember, and ShowLabelsX, ShowDataValues and ShowStacked exit
    ''' early in that case.
    ''' </summary>
    Public ReadOnly Property QueryGraph2DAllMember() As QueryContext.QueryGraph2DAllMember
        Get
            If (menuSelectedMeasure.Tag Is Nothing) Then Return Nothing
            If (menuSelectedMeasure.Tag.GetType() Is GetType(QueryContext.QueryGraph2DAllMember)) = False Then Return Nothing
            Return CType(menuSelectedMeasure.Tag, QueryContext.QueryGraph2DAllMember)
        End Get
    End Property
    ''' <summary>
    ''' Stores the type, reapplies graph properties for the current member through
    ''' SetGraphProperties, then writes the type's integer value into the style's QueryGraph2DType.
    ''' </summary>
    Property GraphType() As C1.Win.C1Chart.Chart2DTypeEnum Implements QueryContext.IQueryGraph2DStyle.GraphType
        Get
            Return mvarGraphType
        End Get
        Set(ByVal Value As C1.Win.C1Chart.Chart2DTypeEnum)
            mvarGraphType = Value
            SetGraphProperties()
            If (Not mvarIQueryGraphStyle Is Nothing) Then
                mvarIQueryGraphStyle.QueryGraph2DType = CInt(mvarGraphType)
            End If
        End Set
    End Property
    '--------------------------------------------------------------------
    Property QueryGraphColorSchema() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema Implements QueryContext.IQueryGraph2DStyle.QueryGraphColorSchema
        Get
            Return mvarQueryGraphColorSchema
        End Get
        Set(ByVal Value As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema)

            ' Only the reference is stored; nothing is applied to the chart here.
            ' InitialiseGraphStyle sets it from the style's GetColorSchema.
            mvarQueryGraphColorSchema = Value
        End Set
    End Property
#End Region

End Class
End Namespace
