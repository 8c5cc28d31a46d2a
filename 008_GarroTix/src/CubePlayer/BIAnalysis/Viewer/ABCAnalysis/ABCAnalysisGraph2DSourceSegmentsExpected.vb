' Fills the inherited chart with the expected-segments graph. PrepareGraphABCExpected clears the
' chart, checks the measure, and passes the measure and the simulation to a new
' ABCAnalysisGraph2DSegmentsExpected bound to GraphControl.
Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

    Public Class ABCAnalysisGraph2DSourceSegmentsExpected
        Inherits ABCAnalysisGraph2DSource

        ' Object.
        Private mvarABCAnalysisGraph2DSegments As ABCAnalysisGraph2DSegmentsExpected

        Private mvarABCAnalysisMeasure As ABCAnalysisMeasure

        Public Sub New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

        ''' <summary>
        ''' Clearing comes before the guards, so a Nothing measure or one without cells leaves a
        ''' blank chart. Only the measure is checked; the simulation goes on as given.
        ''' </summary>
        Friend Overrides Sub PrepareGraphABCExpected(ByRef MyABCAnalysisMeasure As CubePlayer.BIAnalysis.Viewer.ABCAnalysis.ABCAnalysisMeasure, ByRef MySimulation As CubePlayer.BIAnalysis.Viewer.ABCAnalysis.ABCAnalysisSimulation)

            ClearGraph()

            If MyABCAnalysisMeasure Is Nothing Then
                Exit Sub
            End If

            If MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0 Then
                Exit Sub
            End If

            mvarABCAnalysisMeasure = MyABCAnalysisMeasure
            mvarABCAnalysisGraph2DSegments = New ABCAnalysisGraph2DSegmentsExpected(GraphControl)

            mvarABCAnalysisGraph2DSegments.PrepareGraphData(MyABCAnalysisMeasure, MySimulation)

        End Sub

        Public Sub ResetLocalization()

        End Sub

    End Class

End Namespace
