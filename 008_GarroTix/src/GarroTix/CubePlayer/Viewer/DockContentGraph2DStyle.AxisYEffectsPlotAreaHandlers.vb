' Pushes user edits from the style panel's checkboxes, combo boxes, numeric up-downs and colour
' buttons onto the chart control reached through mvarIQueryGraph2DStyle, and copies each new value
' into a settings object (CPGraph2DChartAreaAxisY, CPGraph2DVisualEffects or CPGraph2DPlotArea)
' when that object exists. Every handler first walks the chain from mvarIQueryGraph2DStyle down to
' the part it edits and returns without effect on the first Nothing link. All of them also return
' while mvarFirstPass is True, which InitialisePlotArea sets while it loads chart values into the
' controls so those loads are not written back. The numeric visual-effect handlers and the
' soft-shadow checkbox act only while Styles(0).Enabled is True, so effects must be switched on
' through ChkEnableVisualEffects before they apply.
Imports GarroTix.CubePlayer.Properties
Imports GarroTix.CP3.Expressions
Imports C1.Win.C1Chart

Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class DockContentGraph2DStyle
        Inherits GarroTix.DockingManager.DockContent





#Region "Axis"




        ''' <summary>
        ''' Turns the minor Y-axis gridlines on or off. The chart is always updated first, and the
        ''' settings object is written only when it exists.
        ''' </summary>
        Private Sub CheckGridLinesAxisYMinor(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ChkGridLinesAxisYMinor.CheckedChanged

            ' mvarFirstPass is True while the panel is being filled from the chart. Returning here
            ' stops a programmatic change to Checked from being written back as if the user had
            ' made it.
            If mvarFirstPass Then Return

            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY Is Nothing Then Return
            If MySender Is Nothing Then Return
            ' This is an exact type comparison. A control derived from CheckBox fails it, and the
            ' handler then does nothing.
            If Not MySender.GetType Is GetType(CheckBox) Then Return

            Dim cb As CheckBox = CType(MySender, CheckBox)

            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor.Visible = cb.Checked
            If Not CPGraph2DChartAreaAxisY Is Nothing Then CPGraph2DChartAreaAxisY.GridMinor = cb.Checked

        End Sub

        ''' <summary>
        ''' Shows or hides the Y-axis scrollbar and copies the flag into the Scrollbar property of
        ''' the axis settings.
        ''' </summary>
        Private Sub CheckAxisYScrollBar(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ChkAxisYScrollBar.CheckedChanged

            If mvarFirstPass Then Return

            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY Is Nothing Then Return
            If MySender Is Nothing Then Return
            If Not MySender.GetType Is GetType(CheckBox) Then Return

            Dim cb As CheckBox = CType(MySender, CheckBox)
            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.ScrollBar.Visible = cb.Checked
            If Not CPGraph2DChartAreaAxisY Is Nothing Then CPGraph2DChartAreaAxisY.Scrollbar = cb.Checked

        End Sub

        ''' <summary>
        ''' Maps the combo index to the side the Y axis sits on. Index 0 gives East and stores 0,
        ''' and index 1 gives West and stores 1. Any other index matches no Case and changes
        ''' nothing.
        ''' </summary>
        Private Sub OnComboAxisYCompass(ByVal sender As Object, _
                                        ByVal e As System.EventArgs) Handles CboAxisYCompass.SelectedIndexChanged
            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY Is Nothing Then Return

            ' The change is applied only when an item is selected and the Y axis is visible.
            ' SelectedIndex is -1 when nothing is selected. While the axis is hidden, a new
            ' selection leaves both the chart and the settings as they were.
            If CboAxisYCompass.SelectedIndex >= 0 AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Visible Then
                Select Case CboAxisYCompass.SelectedIndex
                    Case 0
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Compass = CompassEnum.East
                        If Not CPGraph2DChartAreaAxisY Is Nothing Then CPGraph2DChartAreaAxisY.Compass = 0
                    Case 1
                        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Compass = CompassEnum.West
                        If Not CPGraph2DChartAreaAxisY Is Nothing Then CPGraph2DChartAreaAxisY.Compass = 1
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Sets the rotation of the Y-axis annotation text from the up-down, but only while the
        ''' axis is visible.
        ''' </summary>
        Private Sub NUDAxisYRotation_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDAxisYRotation.ValueChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY Is Nothing Then Return

            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Visible Then
                Try
                    ' CInt rounds the Decimal to the nearest integer, sending halves to the even
                    ' neighbour. For example, 44.5 becomes 44 and 45.5 becomes 46.
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.AnnotationRotation = CInt(NUDAxisYRotation.Value)
                Catch ex As Exception
                    ' If the chart rejects the value, the rotation falls back to 0 instead of
                    ' letting the exception escape the event handler.
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.AnnotationRotation = 0
                End Try
                ' The stored rotation is read back from the chart. After a rejected value the
                ' settings therefore hold 0, not the number shown in the up-down.
                If Not CPGraph2DChartAreaAxisY Is Nothing Then CPGraph2DChartAreaAxisY.AnnotationRotation = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.AnnotationRotation

            End If
        End Sub

#End Region

#Region " Initialize "

        ''' <summary>
        ''' Sets the light gradient of the first visual-effects style: index 0 gives Gentle, 1 gives
        ''' Basic and 2 gives Fast. Unlike the numeric effect handlers, this one does not test
        ''' Styles(0).Enabled, so it applies even while effects are off. It needs no ChartArea check
        ''' because VisualEffects hangs directly off the control.
        ''' </summary>
        Private Sub OnComboVELightGradient(ByVal sender As Object, _
                                ByVal e As System.EventArgs) Handles CboVELightGradient.SelectedIndexChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return

            If CboVELightGradient.SelectedIndex >= 0 Then
                Select Case CboVELightGradient.SelectedIndex
                    Case 0
                        mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Gradient = LightGradientEnum.GentleGradient
                    Case 1
                        mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Gradient = LightGradientEnum.BasicGradient
                    Case 2
                        mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Gradient = LightGradientEnum.FastGradient

                End Select
                ' The settings receive the enum's integer value, not the combo index. This line
                ' also runs for an index outside 0 to 2, and then it stores the unchanged current
                ' gradient.
                If Not CPGraph2DVisualEffects Is Nothing Then CPGraph2DVisualEffects.Gradient = CInt(mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Gradient)
            End If

        End Sub

        ''' <summary>
        ''' Follows the same pattern for the light shape: index 0 gives Tall, 1 gives Basic and 2
        ''' gives Squat. The enum's integer value is what gets stored, and the Enabled flag is not
        ''' checked.
        ''' </summary>
        Private Sub OnComboVELightShape(ByVal sender As Object, _
                               ByVal e As System.EventArgs) Handles CboVELightShape.SelectedIndexChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return

            If CboVELightShape.SelectedIndex >= 0 Then
                Select Case CboVELightShape.SelectedIndex
                    Case 0
                        mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shape = LightShapeEnum.Tall
                    Case 1
                        mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shape = LightShapeEnum.Basic
                    Case 2
                        mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shape = LightShapeEnum.Squat
                End Select
                If Not CPGraph2DVisualEffects Is Nothing Then CPGraph2DVisualEffects.Shape = CInt(mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shape)
            End If

        End Sub
        ''' <summary>
        ''' Switches the first visual-effects style on or off. It also enables or disables the
        ''' colour, edge, light and shadow group boxes to match, so their controls cannot be edited
        ''' while effects are off.
        ''' </summary>
        Private Sub CheckVisualEffectsEnabled(ByVal MySender As Object, _
                        ByVal e As System.EventArgs) Handles ChkEnableVisualEffects.CheckedChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return

            If MySender Is Nothing Then Return
            If Not MySender.GetType Is GetType(CheckBox) Then Return

            Dim cb As CheckBox = CType(MySender, CheckBox)

            ' The other numeric effect handlers test this flag before writing. Once it is False,
            ' changes to their controls reach neither the chart nor the settings.
            mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled = cb.Checked

            GBVEColors.Enabled = cb.Checked
            GBVEEdge.Enabled = cb.Checked
            GBVELight.Enabled = cb.Checked
            GBVEShadow.Enabled = cb.Checked
            ' The settings get the flag read back from the style rather than cb.Checked.
            If Not CPGraph2DVisualEffects Is Nothing Then CPGraph2DVisualEffects.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
        End Sub

        ''' <summary>
        ''' Sets a soft shadow only while effects are enabled. Otherwise the checkbox change is
        ''' dropped without being stored, so the checkbox and the chart can disagree until the box
        ''' is toggled again with effects on.
        ''' </summary>
        Private Sub OnVEChkShadowSoft(ByVal MySender As Object, _
                            ByVal e As System.EventArgs) Handles ChkShadowSoft.CheckedChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return
            If MySender Is Nothing Then Return
            If Not MySender.GetType Is GetType(CheckBox) Then Return

            Dim cb As CheckBox = CType(MySender, CheckBox)
            If mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled Then
                mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.Soft = cb.Checked
                If Not CPGraph2DVisualEffects Is Nothing Then CPGraph2DVisualEffects.Soft = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.Soft
            End If
        End Sub
        ''' <summary>
        ''' Brightness is converted from Decimal with CInt, so halves round to even. The value saved
        ''' to the settings is the one read back from the chart.
        ''' </summary>
        Private Sub NUDColorsBrightness_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDColorsBrightness.ValueChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return

            If mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled Then
                mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.Brightness = CInt(NUDColorsBrightness.Value)
                If Not CPGraph2DVisualEffects Is Nothing Then CPGraph2DVisualEffects.Brightness = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.Brightness
            End If
        End Sub
        ''' <summary>
        ''' Applies saturation with the same Enabled gate and integer rounding as brightness.
        ''' </summary>
        Private Sub NUDColorsSaturation_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDColorsSaturation.ValueChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return

            If mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled Then
                mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.Saturation = CInt(NUDColorsSaturation.Value)
                If Not CPGraph2DVisualEffects Is Nothing Then CPGraph2DVisualEffects.Saturation = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.Saturation
            End If
        End Sub

        ''' <summary>
        ''' Applies hue shift with the same Enabled gate and integer rounding as brightness.
        ''' </summary>
        Private Sub NUDColorsHueshift_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDColorsHueshift.ValueChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return

            If mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled Then
                mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.HueShift = CInt(NUDColorsHueshift.Value)
                If Not CPGraph2DVisualEffects Is Nothing Then CPGraph2DVisualEffects.HueShift = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.HueShift
            End If
        End Sub
        ''' <summary>
        ''' The edge angle is given to the chart as a Single but stored in the settings through
        ''' CInt. A fractional angle such as 22.5 stays 22.5 on the chart but is saved as 22.
        ''' </summary>
        Private Sub NUDEdgeAngle_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDEdgeAngle.ValueChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return

            If mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled Then
                mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Angle = CSng(NUDEdgeAngle.Value)
                If Not CPGraph2DVisualEffects Is Nothing Then CPGraph2DVisualEffects.Angle = CInt(mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Angle)
            End If
        End Sub

        ''' <summary>
        ''' Edge rounding follows the same split: the chart keeps the Single value and the settings
        ''' keep it rounded. For example, 2.5 is saved as 2 and 3.5 is saved as 4.
        ''' </summary>
        Private Sub NUDEdgeRounding_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDEdgeRounding.ValueChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return

            If mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled Then
                mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Edge.Rounding = CSng(NUDEdgeRounding.Value)
                If Not CPGraph2DVisualEffects Is Nothing Then CPGraph2DVisualEffects.Rounding = CInt(mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Edge.Rounding)
            End If
        End Sub

        ''' <summary>
        ''' The edge width keeps its fractional part in both places, because no integer conversion
        ''' is applied to the value copied into the settings.
        ''' </summary>
        Private Sub NUDEdgeWidth_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDEdgeWidth.ValueChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return

            If mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled Then
                mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Edge.Width = CSng(NUDEdgeWidth.Value)
                If Not CPGraph2DVisualEffects Is Nothing Then CPGraph2DVisualEffects.Width = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Edge.Width
            End If
        End Sub
        ''' <summary>
        ''' The light focus is set as a Single while effects are enabled, and the settings get the
        ''' chart's value.
        ''' </summary>
        Private Sub NUDLightFocus_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDLightFocus.ValueChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return

            If mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled Then
                mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Focus = CSng(NUDLightFocus.Value)
                If Not CPGraph2DVisualEffects Is Nothing Then CPGraph2DVisualEffects.Focus = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Focus
            End If
        End Sub

        ''' <summary>
        ''' The light intensity follows the same pattern as focus: Enabled gate, Single conversion,
        ''' value copied from the chart.
        ''' </summary>
        Private Sub NUDLightIntensity_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDLightIntensity.ValueChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return

            If mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled Then
                mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Intensity = CSng(NUDLightIntensity.Value)
                If Not CPGraph2DVisualEffects Is Nothing Then CPGraph2DVisualEffects.Intensity = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Intensity
            End If
        End Sub

        ''' <summary>
        ''' The light scale follows the same pattern as focus.
        ''' </summary>
        Private Sub NUDLightScale_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDLightScale.ValueChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return

            If mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled Then
                mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Scale = CSng(NUDLightScale.Value)
                If Not CPGraph2DVisualEffects Is Nothing Then CPGraph2DVisualEffects.Scale = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Scale
            End If
        End Sub

        ''' <summary>
        ''' The light shift follows the same pattern as focus.
        ''' </summary>
        Private Sub NUDLightShift_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDLightShift.ValueChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return

            If mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled Then
                mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shift = CSng(NUDLightShift.Value)
                If Not CPGraph2DVisualEffects Is Nothing Then CPGraph2DVisualEffects.Shift = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shift
            End If
        End Sub

        ''' <summary>
        ''' The light size follows the same Enabled gate and Single conversion as the other light
        ''' settings.
        ''' </summary>
        Private Sub NUDLightSize_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDLightSize.ValueChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return

            If mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled Then
                mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Size = CSng(NUDLightSize.Value)
                ' The value stored here is read back from Light.Size, so the saved settings hold
                ' the size the chart uses.
                If Not CPGraph2DVisualEffects Is Nothing Then CPGraph2DVisualEffects.Size = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Size
            End If
        End Sub

        ''' <summary>
        ''' The shadow offset is set as a Single while effects are enabled, and the settings receive
        ''' the chart's value.
        ''' </summary>
        Private Sub NUDShadowOffset_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDShadowOffset.ValueChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return

            If mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled Then
                mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.Offset = CSng(NUDShadowOffset.Value)
                If Not CPGraph2DVisualEffects Is Nothing Then CPGraph2DVisualEffects.Offset = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.Offset
            End If
        End Sub

        ''' <summary>
        ''' The shadow transparency is rounded to an integer with CInt before it reaches the chart,
        ''' so halves go to the even neighbour.
        ''' </summary>
        Private Sub NUDShadowTransperancy_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NUDShadowTransperancy.ValueChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return

            If mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled Then
                mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.Transparency = CInt(NUDShadowTransperancy.Value)
                If Not CPGraph2DVisualEffects Is Nothing Then CPGraph2DVisualEffects.Transparency = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.Transparency
            End If
        End Sub

#End Region

#Region "Plot Area"

        ''' <summary>
        ''' Loads the plot area's colours, boxed flag, gradient and hatch from the chart into the
        ''' panel controls, then the fill alpha from the settings. It is Public so the owner can
        ''' refresh the panel. mvarFirstPass brackets each load so the change events those
        ''' assignments raise return early.
        ''' </summary>
        Public Sub InitialisePlotArea()

            Try
                If mvarIQueryGraph2DStyle Is Nothing Then Return
                If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then Return
                If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea Is Nothing Then Return

                ' Set before the first control assignment. Changing Checked or SelectedIndex below
                ' raises the handlers, and they must see the flag.
                mvarFirstPass = True

                ' The text boxes serve as colour swatches. Their BackColor is later the starting
                ' colour for the colour dialog.
                TBBackColor1.BackColor = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor
                TBBackColor2.BackColor = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor2
                TBForecolor.BackColor = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.ForeColor

                ChkPlotAreaBoxed.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.Boxed
                ' Assumes the combo's item order matches the integer values of the gradient enum.
                ' An index beyond the item count throws, and the exception is caught below, which
                ' skips the hatch load.
                CboGradient.SelectedIndex = CInt(mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.GradientStyle)
                ' The hatch is chosen by matching the enum's name as text against the combo items.
                CboHatch.SelectedItem = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.HatchStyle.ToString

                mvarFirstPass = False

            Catch ex As Exception

            End Try

            ' The alpha is loaded only when fill-style settings exist and the value lies within 0
            ' to 255. For example, -1 or 300 is skipped and the up-down keeps its current value.
            If (Not CPGraph2DPlotAreaFillStyle Is Nothing AndAlso (CPGraph2DPlotAreaFillStyle.Alpha >= 0 AndAlso CPGraph2DPlotAreaFillStyle.Alpha <= 255)) Then
                Try

                    mvarFirstPass = True
                    ' NumericUpDown throws when the value lies outside its Minimum and Maximum.
                    ' The Catch swallows that and leaves the control unchanged.
                    NUDFillStyleAlpha.Value = CPGraph2DPlotAreaFillStyle.Alpha
                    mvarFirstPass = False

                Catch ex As Exception

                End Try

            End If

            ' If an exception skipped one of the earlier resets, the flag would stay True and
            ' every handler in the panel would ignore the user. This final reset prevents that.
            mvarFirstPass = False

        End Sub

        ''' <summary>
        ''' Draws or removes the box around the plot area. This handler writes only to the chart,
        ''' and no settings object is updated here.
        ''' </summary>
        Private Sub OnChkPlotAreaBoxed(ByVal MySender As Object, ByVal e As System.EventArgs) Handles ChkPlotAreaBoxed.CheckedChanged

            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea Is Nothing Then Return

            If MySender Is Nothing Then Return
            If Not MySender.GetType Is GetType(CheckBox) Then Return

            Dim cb As CheckBox = CType(MySender, CheckBox)

            mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.Boxed = cb.Checked

        End Sub
        ''' <summary>
        ''' Opens the colour dialog preset to the current swatch colour. On OK it updates the
        ''' swatch, the plot area's BackColor and BackColor1 of the plot-area style settings. Cancel
        ''' leaves all three untouched.
        ''' </summary>
        Private Sub ButtonLegendBackcolor1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonLegendBackcolor1.Click
            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea Is Nothing Then Return

            ' ShowHelp adds a Help button to the standard colour dialog.
            DialogSelectColor.ShowHelp = True
            DialogSelectColor.Color = TBBackColor1.BackColor

            If DialogSelectColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
                TBBackColor1.BackColor = DialogSelectColor.Color
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor = DialogSelectColor.Color
                ' The settings are written only when both the plot-area settings and their nested
                ' style object exist. The chart has already changed either way.
                If (Not CPGraph2DPlotArea Is Nothing AndAlso Not CPGraph2DPlotArea.CPGraph2DStyle Is Nothing) Then CPGraph2DPlotArea.CPGraph2DStyle.BackColor1 = DialogSelectColor.Color
            End If


        End Sub

        ''' <summary>
        ''' Works the same way for the plot area's second background colour, using TBBackColor2 as
        ''' the swatch and BackColor2 in the settings.
        ''' </summary>
        Private Sub ButtonLegendBackColor2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonLegendBackColor2.Click
            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea Is Nothing Then Return

            DialogSelectColor.ShowHelp = True
            DialogSelectColor.Color = TBBackColor2.BackColor

            If DialogSelectColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
                TBBackColor2.BackColor = DialogSelectColor.Color
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.BackColor2 = DialogSelectColor.Color
                If (Not CPGraph2DPlotArea Is Nothing AndAlso Not CPGraph2DPlotArea.CPGraph2DStyle Is Nothing) Then CPGraph2DPlotArea.CPGraph2DStyle.BackColor2 = DialogSelectColor.Color
            End If
        End Sub

        ''' <summary>
        ''' Works the same way for the plot area's foreground colour, using TBForecolor as the
        ''' swatch and ForeColor in the settings.
        ''' </summary>
        Private Sub ButtonLegendForeColor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonLegendForeColor.Click
            If mvarFirstPass Then Return
            If mvarIQueryGraph2DStyle Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then Return
            If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea Is Nothing Then Return

            DialogSelectColor.ShowHelp = True
            DialogSelectColor.Color = TBForecolor.BackColor

            If DialogSelectColor.ShowDialog() = Windows.Forms.DialogResult.OK Then
                TBForecolor.BackColor = DialogSelectColor.Color
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea.ForeColor = DialogSelectColor.Color
                If (Not CPGraph2DPlotArea Is Nothing AndAlso Not CPGraph2DPlotArea.CPGraph2DStyle Is Nothing) Then CPGraph2DPlotArea.CPGraph2DStyle.ForeColor = DialogSelectColor.Color
            End If
        End Sub

#End Region

    End Class
End Namespace
