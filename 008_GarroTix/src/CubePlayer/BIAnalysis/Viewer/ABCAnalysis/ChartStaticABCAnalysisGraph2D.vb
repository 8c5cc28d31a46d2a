' Supplies 2D chart controls for ABC analysis: a base control sizes its chart to the panel
' rectangle, clears the series of its first two chart groups, and declares three empty preparation
' hooks. Each of three subclasses overrides one hook to check a measure, keep it, build a segment
' helper bound to the chart and hand it the measure, plus the simulation for the expected and
' found variants. Because the base hooks do nothing, a caller only gets a filled graph by calling
' the hook that matches the subclass it holds. Every override clears the chart first, so a
' rejected measure leaves an empty graph.
Option Explicit On 

Imports System.Windows.Forms

Imports GarroTix.Controls.ControlBase
Imports GarroTix.MiniGraph
Imports C1.Win.C1Chart

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

    Public Class StaticABCAnalysisGraph2DSource

#Region "Private Variables"

        ''' <summary>
        ''' Display flags backing the public properties; only the headers flag feeds the layout.
        ''' </summary>
        Protected mvarShowHeaders As Boolean
        Protected mvarShowTooltip As Boolean
        Protected mvarShowMenu As Boolean

#End Region

#Region "Public Methods"

        Public Sub New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            ClearGraph()
        End Sub

        Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
            ' The stored header flag reaches the base layout, and the chart is then placed on the
            ' resulting panel rectangle.
            MyBase.Recalculate(mvarShowHeaders)

            If GraphControl Is Nothing Then Exit Sub

            Dim myLocation As New Point(mvarPanelRect.Left, mvarPanelRect.Top)
            Dim mySize As New Size(mvarPanelRect.Width, mvarPanelRect.Height)

            GraphControl.Location = myLocation
            GraphControl.Size = mySize
        End Sub

        Public Overridable Property ShowHeaders() As Boolean
            Get
                Return mvarShowHeaders
            End Get
            Set(ByVal Value As Boolean)
                ' An unchanged value returns early, so no relayout happens.
                If mvarShowHeaders = Value Then Exit Property
                mvarShowHeaders = Value
                Recalculate()
            End Set
        End Property

        Public Overridable Property ShowMenu() As Boolean
            Get
                Return mvarShowMenu
            End Get
            Set(ByVal Value As Boolean)
                mvarShowMenu = Value
            End Set
        End Property

        Public Overridable Property ShowToolTip() As Boolean
            Get
                Return mvarShowTooltip
            End Get
            Set(ByVal Value As Boolean)
                mvarShowTooltip = Value
            End Set
        End Property

        Public Overridable Property Caption() As String
            Get
                Caption = SHTitle.Text
            End Get
            Set(ByVal Value As String)
                SHTitle.Text = Value
            End Set
        End Property

        Public ReadOnly Property Graph2DControl() As C1.Win.C1Chart.C1Chart
            Get
                Graph2DControl = GraphControl
            End Get
        End Property

        ''' <summary>
        ''' Requires the chart to have at least two chart groups, since groups 0 and 1 are indexed
        ''' directly; only their series lists are emptied, and other chart settings remain.
        ''' </summary>
        Friend Overridable Sub ClearGraph()

            If GraphControl Is Nothing Then Exit Sub

            GraphControl.ChartGroups(0).ChartData.SeriesList.Clear()
            GraphControl.ChartGroups(1).ChartData.SeriesList.Clear()

        End Sub

        ''' <summary>
        ''' Empty in the base; StaticABCAnalysisGraph2DSourceSegments overrides it to fill the
        ''' chart.
        ''' </summary>
        Friend Overridable Sub PrepareGraphABC(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure)

        End Sub

        Friend Overridable Sub PrepareGraphABCExpected(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure, ByRef MySimulation As StaticABCAnalysisSimulation)

        End Sub

        Friend Overridable Sub PrepareGraphABCFound(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure, ByRef MySimulation As StaticABCAnalysisSimulation)

        End Sub

#End Region

    End Class

    Public Class StaticABCAnalysisGraph2DSourceSegments

#Region "Private Variables"

        Private mvarABCAnalysisGraph2DSegments As StaticABCAnalysisGraph2DSegments
        Private mvarABCAnalysisMeasure As StaticABCAnalysisMeasure

#End Region

#Region "Public Methods"

        Public Sub New()

            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

        End Sub

        Friend Overloads Overrides Sub PrepareGraphABC(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure)

            ' Clearing comes before validation, so a null measure or one with zero cells leaves
            ' the chart empty; for example, a measure with 0 cells is cleared, fails the count
            ' test and exits with no series drawn.
            ClearGraph()

            If MyABCAnalysisMeasure Is Nothing Then
                Exit Sub
            Else
                If MyABCAnalysisMeasure.StaticABCAnalysisCells.Count <= 0 Then
                    Exit Sub
                End If
            End If

            mvarABCAnalysisMeasure = MyABCAnalysisMeasure

            ' Each successful call replaces any earlier helper with a new one bound to this chart
            ' before the measure is passed on.
            mvarABCAnalysisGraph2DSegments = New StaticABCAnalysisGraph2DSegments(GraphControl)

            mvarABCAnalysisGraph2DSegments.PrepareGraphData(MyABCAnalysisMeasure)

        End Sub

        Public Sub ResetLocalization()
        End Sub

#End Region

    End Class

    Public Class StaticABCAnalysisGraph2DSourceSegmentsExpected

#Region "Private Variables"
        Private mvarABCAnalysisGraph2DSegments As StaticABCAnalysisGraph2DSegmentsExpected
        Private mvarABCAnalysisMeasure As StaticABCAnalysisMeasure
#End Region

#Region "Public Methods"

        Public Sub New()

            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

        End Sub

        Friend Overloads Overrides Sub PrepareGraphABCExpected(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure, ByRef MySimulation As StaticABCAnalysisSimulation)

            ' Same order as the plain variant: clear, reject a null or cell-less measure, then
            ' build; the simulation is not checked here and is passed to the helper as received.
            ClearGraph()

            If MyABCAnalysisMeasure Is Nothing Then
                Exit Sub
            Else
                If MyABCAnalysisMeasure.StaticABCAnalysisCells.Count <= 0 Then
                    Exit Sub
                End If
            End If

            mvarABCAnalysisMeasure = MyABCAnalysisMeasure

            mvarABCAnalysisGraph2DSegments = New StaticABCAnalysisGraph2DSegmentsExpected(GraphControl)

            mvarABCAnalysisGraph2DSegments.PrepareGraphData(MyABCAnalysisMeasure, MySimulation)

        End Sub

        Public Sub ResetLocalization()
        End Sub

#End Region

    End Class

    Public Class StaticABCAnalysisGraph2DSourceSegmentsFound

#Region "Private Variables"
        Private mvarABCAnalysisGraph2DSegments As StaticABCAnalysisGraph2DSegmentsFound
        Private mvarABCAnalysisMeasure As StaticABCAnalysisMeasure
#End Region

#Region "Public Methods"

        Public Sub New()

            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call

        End Sub

        Friend Overloads Overrides Sub PrepareGraphABCFound(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure, ByRef MySimulation As StaticABCAnalysisSimulation)

            ' Mirrors the expected variant but binds a StaticABCAnalysisGraph2DSegmentsFound
            ' helper; a null simulation is not rejected before it reaches the helper.
            ClearGraph()

            If MyABCAnalysisMeasure Is Nothing Then
                Exit Sub
            Else
                If MyABCAnalysisMeasure.StaticABCAnalysisCells.Count <= 0 Then
                    Exit Sub
                End If
            End If

            mvarABCAnalysisMeasure = MyABCAnalysisMeasure

            mvarABCAnalysisGraph2DSegments = New StaticABCAnalysisGraph2DSegmentsFound(GraphControl)

            mvarABCAnalysisGraph2DSegments.PrepareGraphData(MyABCAnalysisMeasure, MySimulation)

        End Sub

        Public Sub ResetLocalization()
        End Sub

#End Region

    End Class

End Namespace
