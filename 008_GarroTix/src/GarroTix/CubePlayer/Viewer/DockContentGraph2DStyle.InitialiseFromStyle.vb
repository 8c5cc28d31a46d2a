' Loads the chart style editor's controls from an existing 2D chart style, so the editor opens
' showing the chart's current settings. The passed style object is stored in
' mvarIQueryGraph2DStyle, and values are read from its Chart2DControl (3D, legend, data labels,
' header, footer, visual effects, axes, bar appearance) and from its CPGraph2DSetting. Within each
' group, the dependent controls are enabled or disabled from that group's visibility flag. Each
' per-element TabPanelStyle sub-panel is filled by its own InitialiseControlState call.
' mvarFirstPass is True while the controls are being set and is cleared once loading ends.
Option Explicit On

Imports C1.Win.C1Chart

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DockContentGraph2DStyle
    Inherits GarroTix.DockingManager.DockContent

    ''' <summary>
    ''' MyIQueryGraph2DStyle is passed ByRef but is only read here. When MyCheck is True, the form's
    ''' child controls are first reset to just PanelTop. Pass False to reload values into a layout
    ''' that is already built.
    ''' </summary>
    Friend Sub InitialiseControlState(ByRef MyIQueryGraph2DStyle As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGraph2DStyle,
                                      Optional ByVal MyCheck As Boolean = True)
        ' The outer Catch is empty, so any exception stops the load where it happens. Controls not
        ' yet reached keep whatever values they had before the call.
        Try
            Dim ilLabelCompass As Integer
            Dim iLabel As C1.Win.C1Chart.Label

            ' Clearing removes every child control, and only PanelTop is added back, docked to the
            ' top. If PanelTop is Nothing the method exits before the style is stored, so
            ' mvarIQueryGraph2DStyle keeps its previous value.
            If MyCheck = True Then
                Me.Controls.Clear()
                If PanelTop Is Nothing Then Exit Sub
                PanelTop.Dock = DockStyle.Top
                Me.Controls.Add(PanelTop)
                PanelTop.BringToFront()
            End If

            ' The field is assigned before the Nothing check, so passing Nothing clears it. The
            ' Exit Sub that follows skips both resets of mvarFirstPass.
            mvarIQueryGraph2DStyle = MyIQueryGraph2DStyle
            If mvarIQueryGraph2DStyle Is Nothing Then Exit Sub

            ' Raised before any control value is assigned. It is cleared at the end of the try
            ' block and again after the Catch.
            mvarFirstPass = True

            ' The four 3D controls are enabled only while Show3D is on. Their values are still
            ' loaded either way, so they already hold the chart's settings if the user enables 3D
            ' later.
            Chk3DShow.Checked = mvarIQueryGraph2DStyle.Show3D
            If Chk3DShow.Checked = True Then
                ud3DDepth.Enabled = True
                ud3DElevation.Enabled = True
                ud3DRotation.Enabled = True
                cbo3DShading.Enabled = True
            Else
                ud3DDepth.Enabled = False
                ud3DElevation.Enabled = False
                ud3DRotation.Enabled = False
                cbo3DShading.Enabled = False
            End If
            ud3DDepth.Value = mvarIQueryGraph2DStyle.Show3DDepth
            ud3DElevation.Value = mvarIQueryGraph2DStyle.Show3DElevation
            ud3DRotation.Value = mvarIQueryGraph2DStyle.Show3DRotation
            ' Show3DShading is used directly as a list position, so the combo's items must be in
            ' the same order as the shading values.
            cbo3DShading.SelectedIndex = mvarIQueryGraph2DStyle.Show3DShading

            ' The legend combos, the reversed checkbox and the legend style sub-panel are all
            ' enabled from ShowLegend. That same Enabled state later decides whether the legend
            ' compass and orientation are loaded.
            ChkShowLegend.Checked = mvarIQueryGraph2DStyle.ShowLegend
            CboLegendCompass.Enabled = mvarIQueryGraph2DStyle.ShowLegend
            CboLegendOrientation.Enabled = mvarIQueryGraph2DStyle.ShowLegend
            ChkLegendReversed.Enabled = mvarIQueryGraph2DStyle.ShowLegend
            TabPanelStyleLegend.TabPanelStyle.Enabled = mvarIQueryGraph2DStyle.ShowLegend

            ChkShowDataLabels.Checked = mvarIQueryGraph2DStyle.ShowDataValues
            CboDataLabelCompass.Enabled = ChkShowDataLabels.Checked
            NUDDatalabels.Enabled = ChkShowDataLabels.Checked
            ChkDataLabelConnected.Enabled = ChkShowDataLabels.Checked
            TabPanelStyleDataLabel.TabPanelStyle.Enabled = ChkShowDataLabels.Checked

            ' These are reset on every call so that a label from an earlier load cannot leak into
            ' this one.
            iLabel = Nothing
            ilLabelCompass = 0
            ' Every link of the chain is checked, and only the first label is read. Its compass,
            ' offset and connected flag are taken to stand for all the data labels.
            If ChkShowDataLabels.Checked = True AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing _
            AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection Is Nothing _
            AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Count > 0 _
            AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Item(0) Is Nothing Then
                iLabel = mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.LabelsCollection.Item(0)
                Try
                    ' If reading Compass throws, ilLabelCompass stays 0 and takes the same path as
                    ' compass 0.
                    ilLabelCompass = iLabel.Compass
                Catch ex As Exception

                End Try
                ' Translates the label's numeric compass into a position in CboDataLabelCompass.
                ' For example, 3 selects 8, 7 selects 4, and 10 selects 0. The values 8 and 9 map
                ' to 6 and 5 respectively, so the order is not monotonic. Compass 0, and any value
                ' not listed, selects 2.
                If ilLabelCompass = 0 Then
                    CboDataLabelCompass.SelectedIndex = 2
                ElseIf ilLabelCompass = 1 Then
                    CboDataLabelCompass.SelectedIndex = 3
                ElseIf ilLabelCompass = 2 Then
                    CboDataLabelCompass.SelectedIndex = 1
                ElseIf ilLabelCompass = 3 Then
                    CboDataLabelCompass.SelectedIndex = 8
                ElseIf ilLabelCompass = 4 Then
                    CboDataLabelCompass.SelectedIndex = 7
                ElseIf ilLabelCompass = 5 Then
                    CboDataLabelCompass.SelectedIndex = 9
                ElseIf ilLabelCompass = 6 Then
                    CboDataLabelCompass.SelectedIndex = 10
                ElseIf ilLabelCompass = 7 Then
                    CboDataLabelCompass.SelectedIndex = 4
                ElseIf ilLabelCompass = 9 Then
                    CboDataLabelCompass.SelectedIndex = 5
                ElseIf ilLabelCompass = 8 Then
                    CboDataLabelCompass.SelectedIndex = 6
                ElseIf ilLabelCompass = 10 Then
                    CboDataLabelCompass.SelectedIndex = 0
                Else
                    CboDataLabelCompass.SelectedIndex = 2
                End If
                ' This assignment has no local guard. An Offset outside NUDDatalabels'
                ' Minimum/Maximum throws, and the outer Catch then ends the whole load.
                NUDDatalabels.Value = iLabel.Offset
                ChkDataLabelConnected.Checked = iLabel.Connected
            Else
                ' With data labels off, or no readable first label, the defaults are shown: list
                ' position 2 (the same as compass 0) and an offset of 10.
                CboDataLabelCompass.SelectedIndex = 2
                NUDDatalabels.Value = 10
                ChkDataLabelConnected.Enabled = True
            End If

            ' The header text box, compass combo and style sub-panel follow Header.Visible.
            ' Header.Compass is used directly as a list position.
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.Header Is Nothing Then
                ChkShowHeader.Checked = mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible
                CboHeaderCompass.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible
                TextBoxHeader.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible
                TabPanelStyleHeader.TabPanelStyle.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible
                TextBoxHeader.Text = mvarIQueryGraph2DStyle.Chart2DControl.Header.Text
                CboHeaderCompass.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass
            End If

            ' Mirrors the header block, using the footer's visibility, text and compass.
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.Footer Is Nothing Then
                ChkShowFooter.Checked = mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible
                CboFooterCompass.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible
                TextBoxFooter.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible
                TabPanelStyleFooter.TabPanelStyle.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible
                TextBoxFooter.Text = mvarIQueryGraph2DStyle.Chart2DControl.Footer.Text
                CboFooterCompass.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass
            End If

            ' Each style sub-panel receives the live chart style together with the matching
            ' CPGraph2DStyle from CPGraph2DSetting. Only the chart-control side is checked for
            ' Nothing. If the CPGraph2DSetting chain holds Nothing, the outer Catch ends the load
            ' here.
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.Style Is Nothing Then
                TabPanelStyleChart.InitialiseControlState(mvarIQueryGraph2DStyle.Chart2DControl.Style, mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle)
            End If

            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing _
                AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style Is Nothing Then
                TabPanelStyleChartArea.InitialiseControlState(mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style, mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle)
            End If

            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea Is Nothing Then
                ' Runs only when a plot area exists, and only after mvarIQueryGraph2DStyle has
                ' been assigned above.
                InitialisePlotArea()
            End If

            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.Header Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.Header.Style Is Nothing Then
                TabPanelStyleHeader.InitialiseControlState(mvarIQueryGraph2DStyle.Chart2DControl.Header.Style, mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DHeader.CPGraph2DStyle)
            End If

            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.Footer Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style Is Nothing Then
                TabPanelStyleFooter.InitialiseControlState(mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style, mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DFooter.CPGraph2DStyle)
            End If

            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.Legend Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style Is Nothing Then
                TabPanelStyleLegend.InitialiseControlState(mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style, mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DStyle)
            End If

            ' After the data label style sub-panel is loaded, the connected flag and offset are
            ' overwritten from CPGraph2DLabelProperty. These replace the values read from the
            ' first chart label earlier.
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle Is Nothing Then
                TabPanelStyleDataLabel.InitialiseControlState(mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle, mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DStyle)
                ChkDataLabelConnected.Checked = mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Connected
                Try
                    ' Guarded locally, so an offset the spinner rejects shows 0 instead of
                    ' aborting the rest of the load.
                    NUDDatalabels.Value = mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Offset
                Catch ex As Exception
                    NUDDatalabels.Value = 0
                End Try
            End If

            ' Only the first visual-effects style is read. Its Enabled flag drives the checkbox
            ' and all four group boxes.
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0) Is Nothing Then
                ChkEnableVisualEffects.Checked = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
                GBVEColors.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
                GBVEEdge.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
                GBVELight.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
                GBVEShadow.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
                ' The numeric settings are loaded only when effects are enabled. When they are
                ' disabled, the spinners and combos keep their earlier values.
                If mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled = True Then
                    ' None of these spinner assignments is guarded. Any value outside a spinner's
                    ' range ends the load through the outer Catch, and the axis, bar and legend
                    ' sections are then skipped.
                    NUDColorsBrightness.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.Brightness
                    NUDColorsSaturation.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.Saturation
                    NUDColorsHueshift.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.HueShift

                    NUDEdgeAngle.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Angle
                    NUDEdgeRounding.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Edge.Rounding
                    NUDEdgeWidth.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Edge.Width

                    NUDLightFocus.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Focus
                    NUDLightIntensity.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Intensity
                    NUDLightScale.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Scale
                    NUDLightShift.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shift
                    NUDLightSize.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Size

                    NUDShadowOffset.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.Offset
                    NUDShadowTransperancy.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.Transparency

                    ' Gradient and Shape are used directly as list positions, so the combo items
                    ' must follow the same order.
                    CboVELightGradient.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Gradient
                    CboVELightShape.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shape
                End If

            End If

            ' The values are copied first, and the dependent controls are then enabled from the
            ' visibility checkbox, so a hidden axis still shows its stored settings greyed out.
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX Is Nothing Then
                ChkAxisXVisible.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Visible
                ChkGridLinesAxisXMajor.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.Visible
                ChkGridLinesAxisXMinor.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMinor.Visible
                ChkAxisXReversed.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Reversed
                ChkAxisXScrollBar.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ScrollBar.Visible
                ' A rotation the spinner cannot hold falls back to 0 rather than aborting.
                Try
                    NUDAxisXRotation.Value = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.AnnotationRotation
                Catch ex As Exception
                    NUDAxisXRotation.Value = 0
                End Try
                ' Only North and South have list positions. Any other compass leaves
                ' CboAxisXCompass on its previous selection.
                Select Case mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Compass
                    Case CompassEnum.North : CboAxisXCompass.SelectedIndex = 0
                    Case CompassEnum.South : CboAxisXCompass.SelectedIndex = 1
                End Select
                ChkGridLinesAxisXMajor.Enabled = ChkAxisXVisible.Checked
                ChkGridLinesAxisXMinor.Enabled = ChkAxisXVisible.Checked
                ChkAxisXReversed.Enabled = ChkAxisXVisible.Checked
                ChkAxisXScrollBar.Enabled = ChkAxisXVisible.Checked
                NUDAxisXRotation.Enabled = ChkAxisXVisible.Checked
                CboAxisXCompass.Enabled = ChkAxisXVisible.Checked
            End If

            ' Follows the same pattern as the X axis but has no scroll bar. East maps to position
            ' 0, West to 1, and any other compass leaves the selection unchanged.
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY Is Nothing Then
                ChkAxisYVisible.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Visible
                ChkGridLinesAxisYMajor.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.Visible
                ChkGridLinesAxisYMinor.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor.Visible
                ChkAxisYReversed.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Reversed
                Try
                    NUDAxisYRotation.Value = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.AnnotationRotation
                Catch ex As Exception
                    NUDAxisYRotation.Value = 0
                End Try
                Select Case mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Compass
                    Case CompassEnum.East : CboAxisYCompass.SelectedIndex = 0
                    Case CompassEnum.West : CboAxisYCompass.SelectedIndex = 1
                End Select
                ChkGridLinesAxisYMajor.Enabled = ChkAxisYVisible.Checked
                ChkGridLinesAxisYMinor.Enabled = ChkAxisYVisible.Checked
                ChkAxisYReversed.Enabled = ChkAxisYVisible.Checked
                NUDAxisYRotation.Enabled = ChkAxisYVisible.Checked
                CboAxisYCompass.Enabled = ChkAxisYVisible.Checked
            End If

            ' Only the first chart group is checked, and ChartGroups itself is not tested for
            ' Nothing. For non-bar charts, CboBarAppearance keeps its previous selection.
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar Then
                CboBarAppearance.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bar.Appearance
            End If

            ' The compass and orientation are loaded only when the combos were enabled from
            ' ShowLegend above. With the legend hidden, they keep their previous selections.
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.Legend Is Nothing Then
                If CboLegendCompass.Enabled = True Then CboLegendCompass.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass
                If CboLegendOrientation.Enabled = True Then CboLegendOrientation.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation
            End If

            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.Header Is Nothing Then
                ' Sets the header compass again, this time only when the combo is enabled.
                If CboHeaderCompass.Enabled = True Then CboHeaderCompass.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass
            End If

            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso Not mvarIQueryGraph2DStyle.Chart2DControl.Footer Is Nothing Then
                If CboFooterCompass.Enabled = True Then CboFooterCompass.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass
            End If

            ' Cleared here when every step completes without an exception.
            mvarFirstPass = False

        Catch ex As Exception

        End Try

        ' Also reached after an exception has been swallowed, so a failed load still leaves
        ' mvarFirstPass False. An early Exit Sub skips this line.
        mvarFirstPass = False

    End Sub

End Class
End Namespace
