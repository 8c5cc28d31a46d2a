' Resets the ABC analysis display, reacts to a measure being picked from the ribbon and prepares
' the form the first time it becomes active. A measure choice is recorded in the RMSelectedMeasure
' ribbon item's Tag and Text, then the distribution is initialised and the segment grid rebuilt
' for that measure. The Activated handler uses the mvarPrepare flag so that control state is set
' up once, while the main form shows a wait cursor and a status message.
Imports C1.Win
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Chart
Imports C1.Win.C1Input
Imports C1.Win.C1FlexGrid
Imports System.Data.OleDb
Imports System.Drawing
Imports GarroTix.CubePlayer.Common
Imports GarroTix.CubePlayer.Admin.Repository
Imports GarroTix.CubePlayer.BIAnalysis.Viewer.Core
Imports GarroTix.CubePlayer.BIAnalysis.Common.WhatIf
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.CubePlayer.Viewer.FormMain
Imports GarroTix.CubePlayer.Viewer.FormAbout
Imports GarroTix.CubePlayer.BIAnalysis.Viewer.Core.ControlAxis
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
Partial Public Class FormABCAnalysisView
Inherits C1RibbonForm


#Region " Member variables and constants "

#End Region

#Region " Private sub routines "
    ''' <summary>
    ''' Clear the grid and graph
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ClearAxisControls(Optional ByVal MyClearGrid As Boolean = True, Optional ByVal MyClearGraph As Boolean = True)
        ' Every grid step shares one Try, so a failure skips the remaining grid steps, but graph
        ' clearing below still runs.
        If MyClearGrid = True Then
            Try
                'Clear the grid
                GridSegmentData.Tag = Nothing
                QueryContext.GridHelperClass.ClearGrid(GridSegmentData)
                QueryContext.GridHelperClass.ClearGridStyles(GridSegmentData)
                GridSegmentData.Styles.Highlight.Clear(C1.Win.C1FlexGrid.StyleElementFlags.All)
                GridSegmentData.Styles.EmptyArea.BackColor = Color.FromArgb(255, 193, 219, 255)
            Catch ex As Exception
            End Try
            
        End If
        If MyClearGraph = True Then
            'Clear the Y axis
            Try
                ' Both chart groups lose their series and the header is emptied and hidden;
                ' exceptions here are swallowed just as for the grid.
                Graph2DSeriesX.ChartGroups(0).ChartData.SeriesList.Clear()
                Graph2DSeriesX.ChartGroups(1).ChartData.SeriesList.Clear()
                Graph2DSeriesX.Header.Text = ""
                Graph2DSeriesX.Header.Visible = False
            Catch ex As Exception
            End Try
            
        End If
      
    End Sub
   
  
#End Region

#Region " Command control handling "

  
#End Region
   
#Region " Ribbon event handlers "
    ''' <summary>
    ''' Handles the "Measure selected event from the Ribbon menu"
    ''' </summary>
    ''' <param name="MySender"></param>
    ''' <param name="MyEvent"></param>
    ''' <remarks></remarks>
    Private Sub OnSelectedMeasure(ByVal MySender As Object, ByVal MyEvent As EventArgs)
        If MySender Is Nothing Then
            Return
        End If

        ' GetType IsNot compares exact types, so a sender of a class derived from RibbonButton is
        ' ignored too.
        If MySender.GetType IsNot GetType(RibbonButton) Then
            Return
        End If

        Dim MyRibbonButton As RibbonButton = MySender

        If MyRibbonButton.Tag Is Nothing Then
            Return
        End If
        ' Only buttons whose Tag is exactly an ABCAnalysisMeasure carry a selectable measure;
        ' anything else is ignored.
        If MyRibbonButton.Tag.GetType IsNot GetType(ABCAnalysisMeasure) Then
            Return
        End If


        ' When a valid measure is already selected, the view is refreshed only if the UniqueName
        ' differs, so choosing the current measure again does nothing. The new measure is stored
        ' before InitialiseDistribution and PrepareSegmentGrid run.
        If (RMSelectedMeasure.Tag IsNot Nothing) AndAlso RMSelectedMeasure.Tag.GetType Is GetType(ABCAnalysisMeasure) AndAlso Not CType(MyRibbonButton.Tag, ABCAnalysisMeasure).UniqueName.Equals(CType(RMSelectedMeasure.Tag, ABCAnalysisMeasure).UniqueName) Then
            RMSelectedMeasure.Tag = CType(MyRibbonButton.Tag, ABCAnalysisMeasure)
            RMSelectedMeasure.Text = CType(MyRibbonButton.Tag, ABCAnalysisMeasure).Caption
            InitialiseDistribution(True)
            PrepareSegmentGrid(CType(MyRibbonButton.Tag, ABCAnalysisMeasure))
        ElseIf RMSelectedMeasure.Tag Is Nothing OrElse Not RMSelectedMeasure.Tag.GetType Is GetType(ABCAnalysisMeasure) Then
            ' With no valid measure recorded yet, the clicked one is taken without comparison,
            ' using the same sequence of steps.
            RMSelectedMeasure.Tag = CType(MyRibbonButton.Tag, ABCAnalysisMeasure)
            RMSelectedMeasure.Text = CType(MyRibbonButton.Tag, ABCAnalysisMeasure).Caption
            InitialiseDistribution(True)
            PrepareSegmentGrid(CType(MyRibbonButton.Tag, ABCAnalysisMeasure))
        End If
    End Sub
   
#End Region

#Region " Form event handlers "
    ''' <summary>
    ''' Handles the Activated event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnMeActivated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        ' Activated fires whenever the form gains focus; the flag limits preparation to the first
        ' activation while it is set.
        If Not mvarPrepare Then Exit Sub

        FormMain.MainForm.Cursor = Cursors.WaitCursor
        FormMain.MainForm.SetPanelStatus("Preparing the ABC+ Analysis view, please wait...")

        ' The flag is cleared before the work starts, so later activations return at once.
        mvarPrepare = False

        ' The form takes the main form's visual style.
        Me.VisualStyle = FormMain.MainForm.VisualStyle


        'Initialise the state of the controls
        InitialiseControlState()
        ' The status text is emptied once control state has been initialised.
        FormMain.MainForm.SetPanelStatus("")

        'Set the cursor
        FormMain.MainForm.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Handles the KeyDown event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnMeKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
    End Sub


    
#End Region

End Class
End Namespace
