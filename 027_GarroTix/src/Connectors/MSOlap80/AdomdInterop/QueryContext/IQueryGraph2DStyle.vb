' Declares what a 2D chart view must expose to the code that builds its chart: the C1Chart control
' and the grid the data comes from, the graph setting and colour schema objects, and read-write
' switches for axes, 3D view, labels, legend and stacking. QueryGraph2DAllMember keeps a reference
' of this type and reaches the chart's axes through Chart2DControl when it sets them up.
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    ''' <summary>
    ''' A 2D graph view of a query result: the chart, its graph settings and colour schema.
    ''' </summary>
    Public Interface IQueryGraph2DStyle
        Sub ErrorMsgEmpty()
        ''' <summary>
        ''' Has the standard event-handler signature, so it can be attached directly to a menu
        ''' item's Click event.
        ''' </summary>
        Overloads Sub OnMenuStandardGraph(ByVal sender As Object, ByVal e As System.EventArgs)
        ReadOnly Property CPGraph2DSetting() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CPGraph2DSetting
        Property AxisXReversed() As Boolean
        Property AxisXVisible() As Boolean
        Property AxisYReversed() As Boolean
        Property AxisYVisible() As Boolean
        ''' <summary>
        ''' The axis setup in QueryGraph2DAllMember writes AxisX, AxisY and AxisY2 through this
        ''' control's ChartArea. SetAxisYForGraph1 reads ChartGroups(0), so the chart needs at least
        ''' one group before that call.
        ''' </summary>
        ReadOnly Property Chart2DControl() As C1.Win.C1Chart.C1Chart
        Property ClusterOverlap() As Integer
        Property ClusterWidth() As Integer
        Property DrawGradient() As Boolean
        Property DrawHatched() As Boolean
        Property GridLinesAxisX() As Boolean
        Property GridLinesAxisY() As Boolean
        Property Offset() As Integer
        Property Show3D() As Boolean
        Property Show3DDepth() As Integer
        Property Show3DElevation() As Integer
        Property Show3DRotation() As Integer
        Property Show3DShading() As C1.Win.C1Chart.ShadingEnum
        Property ShowInverted() As Boolean
        Property ShowLabels() As Boolean
        ''' <summary>
        ''' Each X-axis setup checks this flag: when it is False, no value labels are added and the
        ''' 45-degree rotation is left unchanged.
        ''' </summary>
        Property ShowLabelsX() As Boolean
        Property ShowLabelsY() As Boolean
        Property ShowLegend() As Boolean
        Property ShowOutline() As Boolean
        Property ShowDataValues() As Boolean
        ''' <summary>
        ''' SetAxisYForGraph1 chooses the stacked or plain maximum from ChartGroups(0).Stacked, not
        ''' from this property.
        ''' </summary>
        Property ShowStacked() As Boolean
        Property GraphType() As C1.Win.C1Chart.Chart2DTypeEnum
        Property QueryGraphColorSchema() As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryGraphColorSchema
        Property Grid() As C1FlexGrid
        ''' <summary>
        ''' ByRef lets the implementation replace the QueryGraph2DAllMember reference the caller
        ''' holds, not only change the object.
        ''' </summary>
        Overloads Sub OnMenuStandardGraph(ByRef MyMdxGraph2DAllMember As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember)
    End Interface
End Namespace
