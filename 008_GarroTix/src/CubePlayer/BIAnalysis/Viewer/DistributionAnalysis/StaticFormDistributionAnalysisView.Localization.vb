' Pushes localized captions from the CubePlayerLocalization resources onto the ribbon tabs,
' groups, buttons, labels, caption bars and tab pages of the distribution analysis form.
' Everything happens in one method that touches only the form's controls. Later assignments
' overwrite earlier ones, so a control's final text is the last value written to it in the method.
Imports System
Imports GarroTix.Toolbars
Imports GarroTix.Constants
Imports GarroTix.Dockings.Viewer
Imports GarroTix.Controls
Imports GarroTix.Localization
Imports C1.Win.C1Chart
Imports GarroTix.Common.Strings
Imports GarroTix.Adomd.Interop.Cube
Imports GarroTix.Common.Licensing
Imports GarroTix.Common.Errors
Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
Partial Public Class StaticFormDistributionAnalysisView
    Inherits C1.Win.C1Ribbon.C1RibbonForm

#Region "Localization"

    ''' <summary>
    ''' Runs every assignment inside one Try with an empty Catch. If a resource lookup or control
    ''' access throws, the exception is swallowed and the controls after that point keep their
    ''' previous text.
    ''' </summary>
    Private Sub ResetLocalization()
        Try


            Me.RibbonTab1.Text = My.Resources.CubePlayerLocalization.ELEMENT_HOME
            ' Replace drops every period from the resource text, so a value such as "Select..."
            ' would show as "Select". The options, run and options-tab captions use the same
            ' stripping.
            Me.RibbonGroup1.Text = Replace(My.Resources.CubePlayerLocalization.ELEMENT_SELECT, ".", "")
            ' This caption is a literal, not a resource string, so it does not change with the
            ' language.
            Me.RMSelectedMeasure.Text = "Measure"


            Me.RBCheckAll.Text = My.Resources.CubePlayerLocalization.ELEMENT_CHECK_ALL
            Me.RBUncheckAll.Text = My.Resources.CubePlayerLocalization.Z00038_UNCHECK_ALL
            Me.RGOptions.Text = Replace(My.Resources.CubePlayerLocalization.ELEMENT_OPTIONS, ".", "")

            Me.RBRun.Text = Replace(My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_RUN, ".", "")

            Me.RGLowArea.Text = My.Resources.CubePlayerLocalization.Z00038_LOW_AREA
            Me.RLLowSegments.Text = My.Resources.CubePlayerLocalization.ELEMENT_SEGMENTS

            ' Shares the Z00038_END_COLOR string with RLHAColor, just as the two segment labels
            ' share ELEMENT_SEGMENTS.
            Me.RibbonLabel6.Text = My.Resources.CubePlayerLocalization.Z00038_END_COLOR

            Me.RGHighArea.Text = My.Resources.CubePlayerLocalization.Z00038_HIGH_AREA
            Me.RLHASegments.Text = My.Resources.CubePlayerLocalization.ELEMENT_SEGMENTS

            Me.RLHAColor.Text = My.Resources.CubePlayerLocalization.Z00038_END_COLOR

            Me.RGReferencePoint.Text = My.Resources.CubePlayerLocalization.Z00038_REFERENCE_POINT

            Me.RLParameters.Text = My.Resources.CubePlayerLocalization.Z00038_PARAMETER

            Me.RGExport.Text = My.Resources.CubePlayerLocalization.MAIN_MENU_FILE_EXPORT


            Me.CydalioCaptionBar3.Caption = My.Resources.CubePlayerLocalization.Z00038_RANGE_DATA
            Me.CydalioCaptionBar2.Caption = My.Resources.CubePlayerLocalization.ELEMENT_SETTINGS

            Me.SuperTabPage5.Title = My.Resources.CubePlayerLocalization.Z00038_RANGE_GRAPH
            Me.GBAvailableStyles.Caption = My.Resources.CubePlayerLocalization.Z00035_TABLE
            Me.SuperTabPage4.Title = My.Resources.CubePlayerLocalization.Z00038_GRAPH_3D
            Me.CydalioCaptionBar1.Caption = My.Resources.CubePlayerLocalization.Z00038_GRAPH


            Me.RGRangeGraph.Text = My.Resources.CubePlayerLocalization.Z00038_RANGE_GRAPH
            Me.RTBGraph2DBarX.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_TYPE_BAR
            Me.RTBGraph2DLineX.Text = My.Resources.CubePlayerLocalization.Z00038_PLOT_LINE
            Me.RTBGraph2DAreaX.Text = My.Resources.CubePlayerLocalization.Z00038_AREA

            ' Sets CydalioCaptionBar1 to the same value it got above, so the earlier line has no
            ' visible effect.
            Me.CydalioCaptionBar1.Caption = My.Resources.CubePlayerLocalization.Z00038_GRAPH

            Me.SuperTabPage1.Title = My.Resources.CubePlayerLocalization.Z00038_RANGE


            ' Replaces the ELEMENT_SETTINGS caption given earlier in this method, so
            ' CydalioCaptionBar2 ends up showing the Z00035_TABLE text. RGOptions is likewise
            ' assigned a second time with the same value.
            Me.CydalioCaptionBar2.Caption = My.Resources.CubePlayerLocalization.Z00035_TABLE
            Me.RGOptions.Text = Replace(My.Resources.CubePlayerLocalization.ELEMENT_OPTIONS, ".", "")
            Me.SuperTabPage2.Title = Replace(My.Resources.CubePlayerLocalization.ELEMENT_OPTIONS, ".", "")

            Me.SuperTabPage3.Title = My.Resources.CubePlayerLocalization.Z00035_TABLE
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
End Namespace
