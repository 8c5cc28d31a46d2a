' Fills the inherited chart with the ABC segment graph. PrepareGraphABC clears the chart, checks
' the measure, and hands the measure to a new ABCAnalysisGraph2DSegments bound to this control's
' GraphControl.
Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

    Public Class ABCAnalysisGraph2DSourceSegments
        Inherits ABCAnalysisGraph2DSource

        ' Object.
        Private mvarABCAnalysisGraph2DSegments As ABCAnalysisGraph2DSegments

        Private mvarABCAnalysisMeasure As ABCAnalysisMeasure

        Public Sub New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

        ''' <summary>
        ''' The chart is cleared before the guards, so a Nothing measure or one with no cells leaves
        ''' an empty chart rather than the previous graph. A new helper is built on each call.
        ''' </summary>
        Friend Overrides Sub PrepareGraphABC(ByRef MyABCAnalysisMeasure As CubePlayer.BIAnalysis.Viewer.ABCAnalysis.ABCAnalysisMeasure)

            ClearGraph()

            If MyABCAnalysisMeasure Is Nothing Then
                Exit Sub
            End If

            If MyABCAnalysisMeasure.ABCAnalysisCells.Count <= 0 Then
                Exit Sub
            End If

            mvarABCAnalysisMeasure = MyABCAnalysisMeasure
            mvarABCAnalysisGraph2DSegments = New ABCAnalysisGraph2DSegments(GraphControl)

            mvarABCAnalysisGraph2DSegments.PrepareGraphData(MyABCAnalysisMeasure)

        End Sub

        Public Sub ResetLocalization()

        End Sub

    End Class

End Namespace
