' Fills the 2D chart style editor's controls from the query's graph style object and its chart
' control. InitialiseControlState reads the 3D, legend and data-label flags from
' mvarIQueryGraph2DStyle itself. It reads header, footer, axis, visual-effect and bar settings
' from its Chart2DControl. Each chart element's style is handed, together with the matching
' CPGraph2DStyle under CPGraph2DSetting, to that element's style tab panel. Each show or visible
' value read also decides whether the controls that depend on it are enabled, and mvarFirstPass is
' True while the controls are being set.
Imports SWF = System.Windows.Forms
Imports SER = System.ComponentModel
Imports WC = C1.Win.C1Chart
Imports WR = System.Drawing
Imports SPCPCD = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports SPCPCDQC = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Controls.MSOlap80.InteropAdomd

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DockContentGraph2DStyle
    Inherits GarroTix.DockingManager.DockContent

#Region " Private Variables "

#End Region

    ''' <summary>
    ''' Each chart element is read only after its chain from Chart2DControl is found not to be
    ''' Nothing, so a chart without a header, footer, legend, axis or labels leaves those controls
    ''' as they were. Enabled states are taken from the values just read, not from what the form
    ''' showed before, so repeated calls give the same enabling for the same style object.
    ''' </summary>
    Private Sub InitialiseControlState()

        ' Any exception in any step ends the whole fill, and the outer Catch shows its message.
        ' Controls after the failing step keep their earlier values. This includes a value outside
        ' a NumericUpDown's Minimum..Maximum and a Nothing anywhere in the CPGraph2DSetting chain,
        ' which is never checked here.
        Try
            ' With no style object there is nothing to read, and returning here skips every
            ' assignment of mvarFirstPass, so the flag keeps whatever value it already had.
            If Me.mvarIQueryGraph2DStyle Is Nothing Then Exit Sub

            ' Raised before the first control is touched, so it already holds while Chk3DShow and
            ' all later controls are assigned.
            mvarFirstPass = True

            Me.Chk3DShow.Checked = Me.mvarIQueryGraph2DStyle.Show3D
            ' The four 3D controls are enabled or disabled together, following Show3D. Their
            ' values are still loaded below when they are disabled, so turning 3D on later shows
            ' the depth, elevation, rotation and shading read here.
            If Me.Chk3DShow.Checked Then
                Me.ud3DDepth.Enabled = True
                Me.ud3DElevation.Enabled = True
                Me.ud3DRotation.Enabled = True
                Me.cbo3DShading.Enabled = True
            Else
                Me.ud3DDepth.Enabled = False
                Me.ud3DElevation.Enabled = False
                Me.ud3DRotation.Enabled = False
                Me.cbo3DShading.Enabled = False
            End If
            Me.ud3DDepth.Value = CDec(Me.mvarIQueryGraph2DStyle.Show3DDepth)
            Me.ud3DElevation.Value = CDec(Me.mvarIQueryGraph2DStyle.Show3DElevation)
            Me.ud3DRotation.Value = CDec(Me.mvarIQueryGraph2DStyle.Show3DRotation)
            ' Show3DShading is used directly as a list position, so the combo's items must be in
            ' the same order as the shading values; a value with no matching item throws and ends
            ' the fill.
            Me.cbo3DShading.SelectedIndex = Me.mvarIQueryGraph2DStyle.Show3DShading



            Me.ChkShowLegend.Checked = Me.mvarIQueryGraph2DStyle.ShowLegend
            ' The legend's compass, orientation, reversal and style tab all follow ShowLegend. The
            ' legend compass and orientation step near the end checks this Enabled state before
            ' setting a selection.
            Me.CboLegendCompass.Enabled = Me.mvarIQueryGraph2DStyle.ShowLegend
            Me.CboLegendOrientation.Enabled = Me.mvarIQueryGraph2DStyle.ShowLegend
            Me.ChkLegendReversed.Enabled = Me.mvarIQueryGraph2DStyle.ShowLegend
            Me.TabPanelStyleLegend.TabPanelStyle.Enabled = Me.mvarIQueryGraph2DStyle.ShowLegend

            Me.ChkShowDataLabels.Checked = Me.mvarIQueryGraph2DStyle.ShowDataValues
            ' Enabling follows the checkbox just set from ShowDataValues, so the checkbox and its
            ' three dependent controls always agree after this point.
            Me.CboDataLabelCompass.Enabled = Me.ChkShowDataLabels.Checked
            Me.NUDDatalabels.Enabled = Me.ChkShowDataLabels.Checked
            Me.ChkDataLabelConnected.Enabled = Me.ChkShowDataLabels.Checked
            Me.TabPanelStyleDataLabel.TabPanelStyle.Enabled = Me.ChkShowDataLabels.Checked

            ' Header state comes from the chart control rather than from the style object, and the
            ' text and compass are loaded whether or not the header is visible.
            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso _
                    Not Me.mvarIQueryGraph2DStyle.Chart2DControl.Header Is Nothing Then
                Me.ChkShowHeader.Checked = Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible
                Me.CboHeaderCompass.Enabled = Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible
                Me.TextBoxHeader.Enabled = Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible
                Me.TabPanelStyleHeader.TabPanelStyle.Enabled = Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible

                Me.TextBoxHeader.Text = Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Text
                ' Compass is used as a list position, as with the shading combo; it is assigned
                ' again near the end, only while this combo is enabled.
                Me.CboHeaderCompass.SelectedIndex = Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass
            End If

            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso _
                 Not Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer Is Nothing Then
                ' Same pattern as the header: footer visibility drives the compass combo, the text
                ' box and the footer style tab.
                Me.ChkShowFooter.Checked = Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible
                Me.CboFooterCompass.Enabled = Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible
                Me.TextBoxFooter.Enabled = Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible
                Me.TabPanelStyleFooter.TabPanelStyle.Enabled = Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible

                Me.TextBoxFooter.Text = Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Text
                Me.CboFooterCompass.SelectedIndex = Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass
            End If

            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso _
                    Not Me.mvarIQueryGraph2DStyle.Chart2DControl.Style Is Nothing Then
                ' The panel receives two styles for the same element: the chart control's Style
                ' and the CPGraph2DStyle held under CPGraph2DSetting. Every style tab below is
                ' filled with this same pair pattern.
                Me.TabPanelStyleChart.InitialiseControlState( _
                                                    Me.mvarIQueryGraph2DStyle.Chart2DControl.Style, _
                                                    Me.mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle _
                                                            )
            End If
            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso _
                    Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing AndAlso _
                Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style Is Nothing Then
                ' Only the chart area's style goes to this panel; the plot area inside it is
                ' handled separately by InitialisePlotArea.
                Me.TabPanelStyleChartArea.InitialiseControlState( _
                                                   Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style, _
                                                   Me.mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle _
                                                           )
            End If

            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso _
                    Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing AndAlso _
                    Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea Is Nothing Then
                ' InitialisePlotArea takes no arguments and is called only when Chart2DControl,
                ' ChartArea and PlotArea are all present.
                Me.InitialisePlotArea()
            End If

            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso _
                    Not Me.mvarIQueryGraph2DStyle.Chart2DControl.Header Is Nothing AndAlso _
                Not Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style Is Nothing Then
                ' The header style tab is loaded even when the header is hidden; only its Enabled
                ' state, set earlier, reflects visibility.
                Me.TabPanelStyleHeader.InitialiseControlState( _
                                                   Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Style, _
                                                  Me.mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DHeader.CPGraph2DStyle _
                                                           )
            End If

            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso _
                   Not Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer Is Nothing AndAlso _
               Not Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style Is Nothing Then
                ' As with the header, the footer style tab is filled regardless of footer
                ' visibility.
                Me.TabPanelStyleFooter.InitialiseControlState( _
                                                   Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style, _
                                                   Me.mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DFooter.CPGraph2DStyle _
                                                           )
            End If

            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso _
                    Not Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend Is Nothing AndAlso _
                Not Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style Is Nothing Then
                ' The legend style tab is filled even while ShowLegend is False; it was disabled
                ' earlier in that case.
                Me.TabPanelStyleLegend.InitialiseControlState( _
                                                   Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style, _
                                                   Me.mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DStyle _
                                                           )
            End If

            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso _
                    Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels Is Nothing AndAlso _
                Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle Is Nothing Then
                Me.TabPanelStyleDataLabel.InitialiseControlState( _
                                                   Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartLabels.DefaultLabelStyle, _
                                                   Me.mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DStyle _
                                                           )
                ' Connected and Offset come from CPGraph2DSetting, unlike the label style passed
                ' above, which comes from the chart control.
                Me.ChkDataLabelConnected.Checked = Me.mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Connected
                ' A failed Offset conversion or an out-of-range value is caught here and the box
                ' falls back to 0, so only this control is affected and later steps still run. If
                ' 0 itself lies outside the box's range, the fallback throws to the outer Catch.
                Try
                    Me.NUDDatalabels.Value = CDec(Me.mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DChartLabel.CPGraph2DLabelProperty.Offset)
                Catch ex As Exception
                    Me.NUDDatalabels.Value = 0D
                End Try
            End If


            ' Only the first visual-effects style is read; the test is on the element at index 0,
            ' so the collection must already hold at least one entry when this runs.
            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso _
                    Not Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects Is Nothing AndAlso _
                Not Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0) Is Nothing Then
                Me.ChkEnableVisualEffects.Checked = Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
                Me.GBVEColors.Enabled = Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
                Me.GBVEEdge.Enabled = Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
                Me.GBVELight.Enabled = Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
                Me.GBVEShadow.Enabled = Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
                ' When effects are off, the numeric and list controls keep their previous values
                ' rather than being reset; only their four group boxes are disabled.
                If Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled Then
                    Me.NUDColorsBrightness.Value = CDec(Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.Brightness)
                    Me.NUDColorsSaturation.Value = CDec(Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.Saturation)
                    Me.NUDColorsHueshift.Value = CDec(Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.HueShift)
                    Me.NUDEdgeAngle.Value = CDec(Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Angle)
                    Me.NUDEdgeRounding.Value = CDec(Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Edge.Rounding)
                    Me.NUDEdgeWidth.Value = CDec(Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Edge.Width)
                    Me.NUDLightFocus.Value = CDec(Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Focus)
                    Me.NUDLightIntensity.Value = CDec(Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Intensity)
                    Me.NUDLightScale.Value = CDec(Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Scale)
                    Me.NUDLightShift.Value = CDec(Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shift)
                    Me.NUDLightSize.Value = CDec(Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Size)
                    Me.NUDShadowOffset.Value = CDec(Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.Offset)
                    Me.NUDShadowTransperancy.Value = CDec(Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.Transparency)
                    ' Gradient and Shape are used as list positions, so each combo's items must
                    ' follow the numeric order of those values.
                    Me.CboVELightGradient.SelectedIndex = Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Gradient
                    Me.CboVELightShape.SelectedIndex = Me.mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shape
                End If
            End If

            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso _
                    Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing AndAlso _
                    Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX Is Nothing Then

                Me.ChkAxisXVisible.Checked = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Visible
                Me.ChkGridLinesAxisXMajor.Checked = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.Visible
                Me.ChkGridLinesAxisXMinor.Checked = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMinor.Visible
                Me.ChkAxisXReversed.Checked = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Reversed
                ' Only the X axis has a scrollbar setting; the Y axis block has no counterpart.
                Me.ChkAxisXScrollBar.Checked = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ScrollBar.Visible

                Try
                    ' As with the label offset, a failed rotation value falls back to 0 without
                    ' ending the fill.
                    Me.NUDAxisXRotation.Value = CDec(Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.AnnotationRotation)
                Catch ex As Exception
                    Me.NUDAxisXRotation.Value = 0D
                End Try

                ' The combo is expected to list North then South; for example South selects item
                ' 1. Any other compass value matches no Case, and the combo keeps its previous
                ' selection.
                Select Case Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Compass
                    Case WC.CompassEnum.North
                        Me.CboAxisXCompass.SelectedIndex = 0
                    Case WC.CompassEnum.South
                        Me.CboAxisXCompass.SelectedIndex = 1
                End Select

                ' Dependent controls follow the checkbox set above, so a hidden axis greys out its
                ' grid, reversal, scrollbar, rotation and compass settings while their values stay
                ' loaded.
                Me.ChkGridLinesAxisXMajor.Enabled = Me.ChkAxisXVisible.Checked
                Me.ChkGridLinesAxisXMinor.Enabled = Me.ChkAxisXVisible.Checked
                Me.ChkAxisXReversed.Enabled = Me.ChkAxisXVisible.Checked
                Me.ChkAxisXScrollBar.Enabled = Me.ChkAxisXVisible.Checked
                Me.NUDAxisXRotation.Enabled = Me.ChkAxisXVisible.Checked
                Me.CboAxisXCompass.Enabled = Me.ChkAxisXVisible.Checked
            End If

            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso _
                    Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing AndAlso _
                    Not Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY Is Nothing Then

                Me.ChkAxisYVisible.Checked = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Visible
                Me.ChkGridLinesAxisYMajor.Checked = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.Visible
                Me.ChkGridLinesAxisYMinor.Checked = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor.Visible
                Me.ChkAxisYReversed.Checked = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Reversed

                Try
                    Me.NUDAxisYRotation.Value = CDec(Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.AnnotationRotation)
                Catch ex As Exception
                    Me.NUDAxisYRotation.Value = 0D
                End Try

                ' The Y axis combo is expected to list East then West; West gives item 1, and any
                ' other value leaves the selection unchanged.
                Select Case Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Compass
                    Case WC.CompassEnum.East
                        Me.CboAxisYCompass.SelectedIndex = 0
                    Case WC.CompassEnum.West
                        Me.CboAxisYCompass.SelectedIndex = 1
                End Select

                Me.ChkGridLinesAxisYMajor.Enabled = Me.ChkAxisYVisible.Checked
                Me.ChkGridLinesAxisYMinor.Enabled = Me.ChkAxisYVisible.Checked
                Me.ChkAxisYReversed.Enabled = Me.ChkAxisYVisible.Checked
                Me.NUDAxisYRotation.Enabled = Me.ChkAxisYVisible.Checked
                Me.CboAxisYCompass.Enabled = Me.ChkAxisYVisible.Checked
            End If

            ' Only the first chart group is examined. Bar appearance is loaded only when that
            ' group is a bar chart, otherwise the combo keeps its previous selection, and
            ' Appearance is used as a list position.
            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso _
           Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = WC.Chart2DTypeEnum.Bar Then
                Me.CboBarAppearance.SelectedIndex = Me.mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bar.Appearance
            End If

            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso _
                    Not Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend Is Nothing Then
                ' These run after the Enabled states were set from ShowLegend, so with the legend
                ' hidden the compass and orientation combos are left as they were.
                If Me.CboLegendCompass.Enabled Then Me.CboLegendCompass.SelectedIndex = Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass
                If Me.CboLegendOrientation.Enabled Then Me.CboLegendOrientation.SelectedIndex = Me.mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation
            End If

            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso _
                    Not Me.mvarIQueryGraph2DStyle.Chart2DControl.Header Is Nothing Then
                ' The header compass was already set in the header block; this repeats the same
                ' value only while the header is visible.
                If Me.CboHeaderCompass.Enabled Then Me.CboHeaderCompass.SelectedIndex = Me.mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass
            End If

            If Not Me.mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso _
                    Not Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer Is Nothing Then
                ' Same as the header step: the footer compass is set again, from the same Compass
                ' value, only while the footer is visible.
                If Me.CboFooterCompass.Enabled Then Me.CboFooterCompass.SelectedIndex = Me.mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass
            End If

            ' Cleared as the last step of a complete pass, before control leaves the Try.
            mvarFirstPass = False

        Catch ex As Exception
            ' The form owns the dialog and its caption is used as the title. The error is shown
            ' instead of being passed on, so the caller carries on with a form whose controls are
            ' only partly filled.
            SWF.MessageBox.Show(Me, ex.Message, Me.Text, SWF.MessageBoxButtons.OK, SWF.MessageBoxIcon.Error)
        End Try

        ' Also reached after an exception, because the Catch does not rethrow it. The flag therefore never
        ' stays True once this method returns, unless the Exit Sub at the top ran.
        mvarFirstPass = False

    End Sub

End Class
End Namespace
