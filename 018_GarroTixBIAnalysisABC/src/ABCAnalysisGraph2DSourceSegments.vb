' Segments version of the chart host. PrepareGraph rejects a missing or empty data array, stores
' the summary, clears the chart, and has a new ABCAnalysisGraph2DSegments bound to the same chart
' fill it from the array.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports C1.Win.C1Chart
Imports GarroTix.Common.Application
Imports GarroTix.Controls
Imports GarroTix.Controls.ControlBase

Public Class ABCAnalysisGraph2DSourceSegments
    Inherits ABCAnalysisGraph2DSource

#Region " Varaibles and Initialization "
    Private mvarABCAnalysisGraph2DSegments As ABCAnalysisGraph2DSegments
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

#Region " Methods "

    Friend Overrides Sub PrepareGraph( _
        ByRef MyDataArray As Array, _
        ByRef MyABCAnalysisSummary As ABCAnalysisSummary)

        If (MyDataArray Is Nothing) Then
            Exit Sub
        End If
        ' An array of Length 0 also exits, so the chart and summary from the previous call stay as
        ' they were.
        If (MyDataArray.Length <= 0) Then Return

        mvarABCAnalysisSummary = MyABCAnalysisSummary

        ClearGraph()

        ' Each call builds a new helper, which replaces the one from the previous call.
        mvarABCAnalysisGraph2DSegments = New ABCAnalysisGraph2DSegments(GraphControl)
        mvarABCAnalysisGraph2DSegments.PrepareGraphData(MyDataArray, mvarABCAnalysisSummary)

    End Sub
    Public Sub ResetLocalization()
    End Sub

#End Region

End Class
