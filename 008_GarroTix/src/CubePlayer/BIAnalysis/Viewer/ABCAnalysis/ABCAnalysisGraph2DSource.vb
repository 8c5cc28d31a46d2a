' Base Windows Forms control for the ABC-analysis 2D graphs. It places a C1Chart, reached as
' GraphControl, inside the header layout of SuperHeaderControl, and resizes the chart to the panel
' rectangle each time layout is recalculated. It also declares three empty PrepareGraph hooks.
' Each derived control overrides the hook for its graph kind, and each override shown first calls
' ClearGraph and then fills the chart.
Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

    Public Class ABCAnalysisGraph2DSource
        Inherits GarroTix.Controls.ControlBase.SuperHeaderControl

        ' Vars.
        Protected mvarShowHeaders As Boolean
        ''' <summary>
        ''' These menu and tooltip flags are only stored and returned by their properties here;
        ''' unlike ShowHeaders, setting them triggers no relayout.
        ''' </summary>
        Protected mvarShowTooltip As Boolean
        Protected mvarShowMenu As Boolean

        ''' <summary>
        ''' ClearGraph runs after InitializeComponent, so any series the designer set up are removed
        ''' and a new control starts with an empty chart.
        ''' </summary>
        Public Sub New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            ClearGraph()

        End Sub


        ''' <summary>
        ''' The base always receives the stored header flag, whatever value is passed in. After the
        ''' base call, the chart takes the position and size of mvarPanelRect; without a chart there
        ''' is nothing to place.
        ''' </summary>
        Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)

            MyBase.Recalculate(mvarShowHeaders)

            If GraphControl Is Nothing Then
                Exit Sub
            End If

            Dim NewLocation As New Point(mvarPanelRect.Left, mvarPanelRect.Top)
            Dim NewSize As New Size(mvarPanelRect.Width, mvarPanelRect.Height)
            GraphControl.Location = NewLocation
            GraphControl.Size = NewSize

        End Sub

        Public Overridable Property ShowHeaders() As Boolean
            Get
                Return mvarShowHeaders
            End Get
            Set(ByVal bValue As Boolean)

                ' Layout is redone only on a real change, so assigning the current value does no
                ' work.
                If mvarShowHeaders <> bValue Then

                    mvarShowHeaders = bValue
                    Recalculate(True)

                End If

            End Set
        End Property

        Public Overridable Property ShowMenu() As Boolean
            Get
                Return mvarShowMenu
            End Get
            Set(ByVal bValue As Boolean)
                mvarShowMenu = bValue
            End Set
        End Property

        Public Overridable Property ShowToolTip() As Boolean
            Get
                Return mvarShowTooltip
            End Get
            Set(ByVal bValue As Boolean)
                mvarShowTooltip = bValue
            End Set
        End Property


        ''' <summary>
        ''' The caption is the text of the SHTitle header label, read and written directly.
        ''' </summary>
        Public Overridable Property Caption() As String
            Get
                Return Me.SHTitle.Text
            End Get
            Set(ByVal MyValue As String)
                Me.SHTitle.Text = MyValue
            End Set
        End Property


        Public ReadOnly Property Graph2DControl() As C1.Win.C1Chart.C1Chart
            Get
                Return GraphControl
            End Get
        End Property

        ''' <summary>
        ''' Only the series of chart groups 0 and 1 are emptied; the other chart settings stay as
        ''' they are. The chart needs at least two chart groups, and the call does nothing while
        ''' there is no chart.
        ''' </summary>
        Friend Overridable Sub ClearGraph()

            If GraphControl Is Nothing Then
                Exit Sub
            End If

            GraphControl.ChartGroups(0).ChartData.SeriesList.Clear()
            GraphControl.ChartGroups(1).ChartData.SeriesList.Clear()

        End Sub

        ''' <summary>
        ''' Empty hooks: calling one that a derived class does not override leaves the chart
        ''' unchanged.
        ''' </summary>
        Friend Overridable Sub PrepareGraphABC(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure)

        End Sub

        Friend Overridable Sub PrepareGraphABCExpected(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure, ByRef MySimulation As ABCAnalysisSimulation)

        End Sub

        Friend Overridable Sub PrepareGraphABCFound(ByRef MyABCAnalysisMeasure As ABCAnalysisMeasure, ByRef MySimulation As ABCAnalysisSimulation)

        End Sub


    End Class

End Namespace
