' Pareto version of the chart host. PrepareGraph rejects a missing level or node collection,
' stores the summary, clears the chart, and has a new ABCAnalysisGraph2DPareto bound to the same
' chart fill it from the level.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports C1.Win.C1Chart
Imports GarroTix.Common.Application
Imports GarroTix.Controls
Imports GarroTix.Controls.ControlBase

Public Class ABCAnalysisGraph2DSourcePareto
    Inherits ABCAnalysisGraph2DSource

#Region " Varaibles and Initialization "
    Private mvarABCAnalysisGraph2DPareto As ABCAnalysisGraph2DPareto
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region " Methods "

    Friend Overrides Sub PrepareGraph( _
        ByRef MyLevel As ABCAnalysisLevel, _
        ByRef MyABCAnalysisSummary As ABCAnalysisSummary)

        If (MyLevel Is Nothing) Then
            Exit Sub
        End If
        If (MyLevel.ABCAnalysisNodes Is Nothing) Then Return

        ' The summary is stored only after both checks pass, so a rejected level leaves the
        ' previous summary and chart unchanged.
        mvarABCAnalysisSummary = MyABCAnalysisSummary

        ClearGraph()

        ' Each call builds a new helper, which replaces the one from the previous call.
        mvarABCAnalysisGraph2DPareto = New ABCAnalysisGraph2DPareto(GraphControl)
        mvarABCAnalysisGraph2DPareto.PrepareGraphData(MyLevel, mvarABCAnalysisSummary)

    End Sub
    Public Sub ResetLocalization()
    End Sub

#End Region

End Class
