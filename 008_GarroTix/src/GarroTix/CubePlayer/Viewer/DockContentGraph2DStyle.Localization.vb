' Re-applies the display text of the 2D chart style editor's tabs, group panels, labels, check
' boxes and buttons. Tab captions and a number of controls take their text from the
' CubePlayerLocalization resources, so calling this again after the UI culture changes refreshes
' them. Many other captions are fixed English literals and read the same under every culture. The
' six nested style panels are told to refresh their own text, so one call reaches through the
' whole editor.
Imports GarroTix.CubePlayer.Viewer.FormMain
Imports GarroTix.Connectors.MSOlap80.Constants

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DockContentGraph2DStyle
    Inherits GarroTix.DockingManager.DockContent

    ''' <summary>
    ''' All assignments run top to bottom inside one Try. If any of them throws, the remaining ones
    ''' are skipped and the exception is discarded, so the controls from that point on keep whatever
    ''' text they already had.
    ''' </summary>
    Friend Sub ResetLocalization()
        Try
            ' All eight top-level tab captions come from resources, so they follow the current
            ' culture.
            TabChart.Text = My.Resources.CubePlayerLocalization.Z00037_CHART
            TabChartArea.Text = My.Resources.CubePlayerLocalization.Z00037_CHART_AREA
            TabPlotArea.Text = My.Resources.CubePlayerLocalization.Z00037_PLOT_AREA
            TabHeader.Text = My.Resources.CubePlayerLocalization.Z00037_HEADER
            TabFooter.Text = My.Resources.CubePlayerLocalization.Z00037_FOOTER
            TabLegend.Text = My.Resources.CubePlayerLocalization.Z00037_LEGEND
            TabChartlabels.Text = My.Resources.CubePlayerLocalization.Z00037_DATA_LABELS
            TabVisualEffects.Text = My.Resources.CubePlayerLocalization.Z00037_VISUAL_EFFECTS

            ' Each nested style panel sets the text of its own controls. These calls have to stay
            ' in step with the tabs above so that a culture switch reaches every page.
            ' TabPanelStylePlotArea is not called here; its caption and controls are set directly
            ' further down.
            TabPanelStyleChart.ResetLocalization()
            TabPanelStyleChartArea.ResetLocalization()
            TabPanelStyleHeader.ResetLocalization()
            TabPanelStyleFooter.ResetLocalization()
            TabPanelStyleLegend.ResetLocalization()
            TabPanelStyleDataLabel.ResetLocalization()
            '----------------------------------------------------
            TabPanel3.Caption = My.Resources.CubePlayerLocalization.Z00037_LEGEND

            Label36.Text = "Offset"

            ChkDataLabelConnected.Text = "Connected"
            Label37.Text = "Compass"
            ' Only this check box on the data label page is localized; Offset, Connected and
            ' Compass stay in English.
            ChkShowDataLabels.Text = My.Resources.CubePlayerLocalization.Z00036_SHOW_DATA_VALUES
            '----------------------------------------------------
            TabPanelLegend.Caption = "Legend"
            ChkLegendReversed.Text = "Reversed"
            Label23.Text = "Orientation"
            Label22.Text = "Compass"
            ChkShowLegend.Text = My.Resources.CubePlayerLocalization.MENU_GRAPH_2D_LEGENDS
            '----------------------------------------------------
            GBVELight.Caption = "Light"
            Label17.Text = "Shape"
            Label16.Text = "Gradient"
            Label15.Text = "Size"
            Label14.Text = "Shift"
            Label11.Text = "Scale"
            Label12.Text = "Intensity"
            Label13.Text = "Focus"
            GBVEShadow.Caption = "Shadow"
            ChkShadowSoft.Text = "Soft"
            Label18.Text = "Transparency"
            Label20.Text = "Offset"
            GBVEEdge.Caption = "Edge"
            ' Edge width reuses the same width resource as the bar cluster width further down.
            Label6.Text = My.Resources.CubePlayerLocalization.Z00037_WIDTH
            Label9.Text = "Rounding"
            Label10.Text = "Angle"
            GBVEColors.Caption = "Colors"
            Label3.Text = "HueShift"
            Label4.Text = "Saturation"
            Label5.Text = "Brightness"
            TabPanel4.Caption = "General"
            ChkEnableVisualEffects.Text = "Enable Visual Effects"

            TabPanelPiePlotArea.Caption = My.Resources.CubePlayerLocalization.MENU_GRAPH_TYPE_PIE
            Label26.Text = "Start"
            Label25.Text = "Offset"
            Label24.Text = "InnerRadius"
            TabPanelStylePlotArea.Caption = "Style"
            ChkPlotAreaBoxed.Text = "Boxed"
            Label30.Text = "Hatch"
            LabelForeColor.Text = My.Resources.CubePlayerLocalization.Z00037_FORECOLOR
            Label31.Text = "Gradient"
            ' Both colour pick buttons share the select resource text. Their labels append a
            ' literal number to the back colour resource, so a resource text X becomes "X 1" and
            ' "X 2".
            ButtonLegendBackColor2.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            ButtonLegendBackcolor1.Text = My.Resources.CubePlayerLocalization.ELEMENT_SELECT
            Label34.Text = My.Resources.CubePlayerLocalization.Z00037_BACKCOLOR & " 2"
            Label35.Text = My.Resources.CubePlayerLocalization.Z00037_BACKCOLOR & " 1"

            TabPanelBarPlotArea.Caption = My.Resources.CubePlayerLocalization.MENU_GRAPH_TYPE_BAR
            ChkBarIs100Percent.Text = "100 %"
            GroupBox4.Text = "Cluster"
            Label2.Text = My.Resources.CubePlayerLocalization.Z00037_WIDTH
            Label1.Text = "Overlap"
            Label19.Text = "Appearance"
            ChkBarMultirow.Text = "Enable MultiRow"
            TabPanelFillStylePlotArea.Caption = "Fill Style"
            Label21.Text = "Alpha"

            Panel3DEffect.Caption = "3D Effect"
            LabelShading.Text = "Shading"
            LabelRotation.Text = "Rotation"
            LabelElevation.Text = "Elevation"
            LabelDepth.Text = "Depth"
            Chk3DShow.Text = "Show 3D view"

            TabPanel5.Caption = "Footer"
            Label7.Text = "Text"
            Label8.Text = "Compass"
            ChkShowFooter.Text = "Show Footer"

            TabPanel8.Caption = "Header"
            Label32.Text = "Text"
            Label33.Text = "Compass"
            ChkShowHeader.Text = "Show Header"

            ' The Y and X axis pages carry identical literal captions, so a wording change has to
            ' be made in both places for the pages to keep matching.
            TabPanel1.Caption = "Axis Y"
            ChkAxisYScrollBar.Text = "ScrollBar"
            ChkAxisYVisible.Text = "Visible"
            ChkAxisYReversed.Text = "Reversed"
            ChkGridLinesAxisYMinor.Text = "Show Grid Lines (Minor)"
            ChkGridLinesAxisYMajor.Text = "Show Grid Lines (Major)"
            Label28.Text = "Compass"
            Label29.Text = "AnnotationRotation "

            TabPanel6.Caption = "Axis X"
            ChkAxisXScrollBar.Text = "ScrollBar"
            ChkAxisXVisible.Text = "Visible"
            ChkAxisXReversed.Text = "Reversed"
            ChkGridLinesAxisXMinor.Text = "Show Grid Lines (Minor)"
            ChkGridLinesAxisXMajor.Text = "Show Grid Lines (Major)"
            lblCompassAxisX.Text = "Compass"
            Label27.Text = "AnnotationRotation "

            TabPanel2.Caption = "Setting"
            ' The settings page and the schema panel below show the same import and load resource
            ' texts on separate buttons, so both sets follow the culture together.
            ButtonResetSetting.Text = My.Resources.CubePlayerLocalization.ELEMENT_SET_AS_DEFAULT
            ButtonSaveSetting.Text = My.Resources.CubePlayerLocalization.ELEMENT_SAVE
            ButtonImportMasterSetting.Text = My.Resources.CubePlayerLocalization.MENU_IMPORT_FROM_MASTER_CATALOG
            ButtonImportLocalSetting.Text = My.Resources.CubePlayerLocalization.MENU_IMPORT_FROM_MY_CATALOG
            ButtonLoadSettings.Text = My.Resources.CubePlayerLocalization.ELEMENT_LOAD_EXISTING

            PanelGraphSchema.Caption = My.Resources.CubePlayerLocalization.ELEMENT_SCHEMA
            ButtonImportMaster.Text = My.Resources.CubePlayerLocalization.MENU_IMPORT_FROM_MASTER_CATALOG
            ButtonImportLocal.Text = My.Resources.CubePlayerLocalization.MENU_IMPORT_FROM_MY_CATALOG
            ButtonLoad.Text = My.Resources.CubePlayerLocalization.ELEMENT_LOAD_EXISTING

        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
