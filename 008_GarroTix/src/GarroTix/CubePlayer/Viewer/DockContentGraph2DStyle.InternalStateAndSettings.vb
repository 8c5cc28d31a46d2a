' Copies the chart's current 2D settings into the style panel's controls and recolours the panel's
' tab strips. InitialiseInternalControlState does a full copy from the chart held in
' mvarIQueryGraph2DStyle: 3D view, legend, header, footer, element styles, plot area, visual
' effects, axes and bar appearance. SynWithMainForm repeats only the 3D, legend and axis check and
' enable states. Both routines set mvarFirstPass True while they write controls and False
' afterwards, and FirstPass exposes that flag. The read-only properties return parts of the stored
' CPGraph2DSetting, or Nothing when a level of it is absent.
Option Strict Off

Imports System.Windows.Forms
Imports System.Xml.XPath

Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid

Imports GarroTix.Common.Tooltips
Imports CubesPlayer.RibbonStyle
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.MSAS
Imports GarroTix.Resources
Imports GarroTix.Windows.Forms
Imports GarroTix.DockingManager

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DockContentGraph2DStyle
    Inherits GarroTix.DockingManager.DockContent

    ''' <summary>
    ''' Reads and writes mvarFirstPass, the flag that both copy routines in this file hold True
    ''' while they fill controls and set False once they are done.
    ''' </summary>
    Public Property FirstPass() As Boolean
        Get
            Return mvarFirstPass
        End Get

        Set(ByVal Value As Boolean)
            mvarFirstPass = Value
        End Set
    End Property
#Region "COMMON VARIABLES"
    ''' <summary>
    ''' Copies every setting the panel shows from the live chart into the controls, section by
    ''' section, with each section guarded by null checks on the chart objects it reads. Does
    ''' nothing when no chart interface is attached. Any exception stops the copy where it occurred
    ''' and is swallowed; controls filled before it keep their new values, and the flag is still
    ''' cleared at the end.
    ''' </summary>
    Friend Sub InitialiseInternalControlState()
        Try
            If mvarIQueryGraph2DStyle Is Nothing Then Exit Sub

            ' Set before the first control is touched, so the whole copy runs with the flag True.
            mvarFirstPass = True

            'THREEDSHOW

            Chk3DShow.Checked = mvarIQueryGraph2DStyle.Show3D
            ' The depth, elevation, rotation and shading controls are editable only while 3D
            ' display is on.
            If Chk3DShow.Checked Then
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
            ' The enum value is used directly as the list index, so the shading list items must be
            ' in the same order as the enum's numeric values.
            cbo3DShading.SelectedIndex = CType(mvarIQueryGraph2DStyle.Show3DShading, Integer)

            'LEGEND

            ChkShowLegend.Checked = mvarIQueryGraph2DStyle.ShowLegend
            ' These Enabled states decide, near the end of this method, whether the legend compass
            ' and orientation lists are filled.
            CboLegendCompass.Enabled = mvarIQueryGraph2DStyle.ShowLegend
            CboLegendOrientation.Enabled = mvarIQueryGraph2DStyle.ShowLegend
            ChkLegendReversed.Enabled = mvarIQueryGraph2DStyle.ShowLegend
            TabPanelStyleLegend.TabPanelStyle.Enabled = mvarIQueryGraph2DStyle.ShowLegend

            'HEADER
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.Header Is Nothing Then
                ' The header's visibility sets the check box and also decides whether its compass,
                ' text and style tab can be edited.
                ChkShowHeader.Checked = mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible
                CboHeaderCompass.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible
                TextBoxHeader.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible
                TabPanelStyleHeader.TabPanelStyle.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible

                TextBoxHeader.Text = mvarIQueryGraph2DStyle.Chart2DControl.Header.Text
                ' As with shading, the compass enum value is used as the list index, so the list
                ' items must follow the enum's numeric order.
                CboHeaderCompass.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass
            End If

            'FOOTER
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.Footer Is Nothing Then
                ChkShowFooter.Checked = mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible
                CboFooterCompass.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible
                TextBoxFooter.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible
                TabPanelStyleFooter.TabPanelStyle.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible

                TextBoxFooter.Text = mvarIQueryGraph2DStyle.Chart2DControl.Footer.Text
                CboFooterCompass.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass
            End If

            'CHART
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.Style Is Nothing Then
                ' Each style tab receives both the live chart style and the matching stored style
                ' from CPGraph2DSetting.
                TabPanelStyleChart.InitialiseControlState(mvarIQueryGraph2DStyle.Chart2DControl.Style,
                                                     mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DChart.
                                                         CPGraph2DStyle)
            End If

            ' The chart area style is handled separately from the chart style and needs the chart
            ' area and its style to be present.
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style Is Nothing Then
                TabPanelStyleChartArea.InitialiseControlState(mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.Style,
                                                              mvarIQueryGraph2DStyle.CPGraph2DSetting.
                                                                  CPGraph2DChartArea.CPGraph2DStyle)
            End If

            'PLOTAREA
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.PlotArea Is Nothing Then
                ' InitialisePlotArea fills the plot area controls and is reached only when the
                ' chart, the chart area and the plot area all exist.
                InitialisePlotArea()
            End If

            'HEADER
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.Header Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.Header.Style Is Nothing Then
                TabPanelStyleHeader.InitialiseControlState(mvarIQueryGraph2DStyle.Chart2DControl.Header.Style,
                                                           mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DHeader.
                                                               CPGraph2DStyle)
            End If

            'FOOTER
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.Footer Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style Is Nothing Then
                TabPanelStyleFooter.InitialiseControlState(mvarIQueryGraph2DStyle.Chart2DControl.Footer.Style,
                                                           mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DFooter.
                                                               CPGraph2DStyle)
            End If

            'LEGEND
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.Legend Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style Is Nothing Then
                ' The legend style tab is filled even when the legend is hidden; only its Enabled
                ' state, set earlier, follows ShowLegend.
                TabPanelStyleLegend.InitialiseControlState(mvarIQueryGraph2DStyle.Chart2DControl.Legend.Style,
                                                           mvarIQueryGraph2DStyle.CPGraph2DSetting.CPGraph2DLegend.
                                                               CPGraph2DStyle)
            End If

            'VISUAL EFFECTS
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0) Is Nothing Then

                ' Only the first visual-effects style is read. Its Enabled flag both ticks the box
                ' and enables the four effect group boxes.
                ChkEnableVisualEffects.Checked = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
                GBVEColors.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
                GBVEEdge.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
                GBVELight.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled
                GBVEShadow.Enabled = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled

                If mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Enabled Then
                    ' The numeric values are copied only while effects are enabled, so with
                    ' effects off these controls keep whatever values they held before.
                    NUDColorsBrightness.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.
                                                    Brightness
                    NUDColorsSaturation.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.
                                                    Saturation
                    NUDColorsHueshift.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Colors.
                                                  HueShift
                    NUDEdgeAngle.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Angle
                    NUDEdgeRounding.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Edge.Rounding
                    NUDEdgeWidth.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Edge.Width
                    NUDLightFocus.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Focus
                    NUDLightIntensity.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.
                                                  Intensity
                    NUDLightScale.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Scale
                    NUDLightShift.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Shift
                    NUDLightSize.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.Size

                    NUDShadowOffset.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.
                                                      Offset
                    NUDShadowTransperancy.Value = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Shadow.
                                                      Transparency

                    CboVELightGradient.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).
                                                           Light.Gradient
                    CboVELightShape.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.VisualEffects.Styles(0).Light.
                                                        Shape
                End If
            End If

            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX Is Nothing Then
                ChkAxisXVisible.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Visible
                ChkGridLinesAxisXMajor.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.
                                                     Visible
                ChkGridLinesAxisXMinor.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMinor.
                                                     Visible
                ChkAxisXReversed.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Reversed
                ChkAxisXScrollBar.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ScrollBar.Visible
                ' NumericUpDown.Value throws when given a value outside its Minimum..Maximum
                ' range, so a rotation the control cannot hold falls back to 0.
                Try
                    NUDAxisXRotation.Value = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.AnnotationRotation
                Catch ex As Exception
                    NUDAxisXRotation.Value = 0
                End Try
                ' North maps to index 0 and South to index 1; any other compass value leaves the
                ' current selection unchanged.
                Select Case mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Compass
                    Case CompassEnum.North
                        CboAxisXCompass.SelectedIndex = 0
                    Case CompassEnum.South
                        CboAxisXCompass.SelectedIndex = 1
                End Select
                ' Every X axis option is editable only while the axis itself is shown.
                ChkGridLinesAxisXMajor.Enabled = ChkAxisXVisible.Checked
                ChkGridLinesAxisXMinor.Enabled = ChkAxisXVisible.Checked
                ChkAxisXReversed.Enabled = ChkAxisXVisible.Checked
                ChkAxisXScrollBar.Enabled = ChkAxisXVisible.Checked
                NUDAxisXRotation.Enabled = ChkAxisXVisible.Checked
                CboAxisXCompass.Enabled = ChkAxisXVisible.Checked
            End If

            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY Is Nothing Then
                ChkAxisYVisible.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Visible
                ChkGridLinesAxisYMajor.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.
                                                     Visible
                ChkGridLinesAxisYMinor.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor.
                                                     Visible
                ChkAxisYReversed.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Reversed
                Try
                    NUDAxisYRotation.Value = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.AnnotationRotation
                Catch ex As Exception
                    NUDAxisYRotation.Value = 0
                End Try
                ' For the Y axis, East maps to index 0 and West to index 1; any other compass
                ' value leaves the selection as it was.
                Select Case mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Compass
                    Case CompassEnum.East
                        CboAxisYCompass.SelectedIndex = 0
                    Case CompassEnum.West
                        CboAxisYCompass.SelectedIndex = 1
                End Select
                ChkGridLinesAxisYMajor.Enabled = ChkAxisYVisible.Checked
                ChkGridLinesAxisYMinor.Enabled = ChkAxisYVisible.Checked
                ChkAxisYReversed.Enabled = ChkAxisYVisible.Checked
                NUDAxisYRotation.Enabled = ChkAxisYVisible.Checked
                CboAxisYCompass.Enabled = ChkAxisYVisible.Checked
            End If

            ' Only the first chart group is inspected, and the bar appearance list is filled only
            ' when that group is a bar chart.
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).ChartType = Chart2DTypeEnum.Bar Then
                CboBarAppearance.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.ChartGroups(0).Bar.Appearance
            End If

            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.Legend Is Nothing Then
                ' The Enabled states set from ShowLegend near the top gate these writes, so with
                ' the legend hidden the compass and orientation lists are not refreshed.
                If CboLegendCompass.Enabled Then
                    CboLegendCompass.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.Legend.Compass
                End If
                If CboLegendOrientation.Enabled Then
                    CboLegendOrientation.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.Legend.Orientation
                End If
            End If

            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.Header Is Nothing Then
                ' Repeats the header compass write made above, but only while the compass list is
                ' enabled, that is, while the header is visible.
                If CboHeaderCompass.Enabled Then
                    CboHeaderCompass.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass
                End If
            End If

            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.Footer Is Nothing Then
                If CboFooterCompass.Enabled Then
                    CboFooterCompass.SelectedIndex = mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass
                End If
            End If

            ' Cleared inside the Try on the normal path; the assignment after the Try clears it
            ' again when an exception skipped this line.
            mvarFirstPass = False

        Catch ex As Exception
        End Try

        mvarFirstPass = False
    End Sub

    ''' <summary>
    ''' Limits a colour component to the 0..255 range that Color.FromArgb accepts; for example, 300
    ''' becomes 255 and -5 becomes 0.
    ''' </summary>
    Private Shared Function ClampColorComponent(ByVal Value As Integer) As Integer
        Return System.Math.Max(0, System.Math.Min(255, Value))
    End Function

    ''' <summary>
    ''' Recolours every tab strip placed directly in PanelTop from one base colour. Color.FromArgb
    ''' throws when a component leaves 0..255, so the fore colour lines are guarded and the base
    ''' and back colour components are clamped to 0..255.
    ''' </summary>
    Public Sub SetBase(ByVal R As Integer, ByVal G As Integer, ByVal B As Integer, ByVal HaloColor As System.Drawing.Color)
        ' Layout is suspended so that the recolouring of all strips is laid out once, at
        ' ResumeLayout.
        Me.SuspendLayout()
        For Each Ctl As Control In PanelTop.Controls
            ' The exact-type comparison means only controls whose runtime type is TabStrip itself
            ' are recoloured, not types derived from it.
            If True = (Ctl.GetType() Is GetType(CubesPlayer.RibbonStyle.TabStrip)) Then
                CType(CType(Ctl, TabStrip).Renderer, TabStripProfessionalRenderer).HaloColor = HaloColor
                ' The base colour is the input nudged lighter by (4, 3, 3) and clamped; for
                ' R=G=B=120 it is (124, 123, 123).
                CType(CType(Ctl, TabStrip).Renderer, TabStripProfessionalRenderer).BaseColor =
                    System.Drawing.Color.FromArgb(ClampColorComponent(R + 4), ClampColorComponent(G + 3), ClampColorComponent(B + 3))
                ' Every Tab item in the strip gets a new fore colour; items of any other type are
                ' left as they are.
                For i As Integer = 0 To CType(Ctl, TabStrip).Items.Count - 1
                    If CType(Ctl, TabStrip).Items(i).GetType() Is GetType(CubesPlayer.RibbonStyle.Tab) Then
                        Dim btnClr As Color = System.Drawing.Color.FromArgb(R, G, B)
                        ' GetBrightness returns HSL lightness, (max + min) / 2 / 255, so dark
                        ' bases get a lighter text colour and light bases a darker one. For
                        ' R=G=B=120 lightness is about 0.47, giving (196, 191, 186); for R=G=B=200
                        ' it is about 0.78, giving (104, 109, 114).
                        If btnClr.GetBrightness() < 0.5 Then
                            Try
                                CType(CType(Ctl, TabStrip).Items(i), Tab).ForeColor =
                                    System.Drawing.Color.FromArgb(R + 76, G + 71, B + 66)
                            Catch ex As Exception
                                ' Reached when a component exceeds 255. For example, R=250, G=0,
                                ' B=0 has lightness about 0.49, so R+76 is 326 and the tab falls
                                ' back to near-white.
                                CType(CType(Ctl, TabStrip).Items(i), Tab).ForeColor = System.Drawing.Color.FromArgb(250, 250, 250)
                            End Try
                        Else
                            Try
                                CType(CType(Ctl, TabStrip).Items(i), Tab).ForeColor =
                                    System.Drawing.Color.FromArgb(R - 96, G - 91, B - 86)
                            Catch ex As Exception
                                ' Reached when a component drops below 0. For example, R=255,
                                ' G=255, B=50 has lightness about 0.6, so B-86 is -36 and the tab
                                ' falls back to near-black.
                                CType(CType(Ctl, TabStrip).Items(i), Tab).ForeColor = System.Drawing.Color.FromArgb(10, 10, 10)
                            End Try
                        End If
                    End If
                Next
                ' The strip's back colour shifts the base by (-24, -8, +12) with clamping;
                ' R=G=B=120 gives (96, 112, 132).
                Ctl.BackColor = System.Drawing.Color.FromArgb(ClampColorComponent(R - 24), ClampColorComponent(G - 8), ClampColorComponent(B + 12))
            End If
        Next
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Refreshes a subset of the controls from the chart: the 3D, legend and axis check and enable
    ''' states. Unlike InitialiseInternalControlState, it sets no numeric values, compass
    ''' selections, styles, or header and footer state. The flag is set only after the null check,
    ''' so an early exit leaves it untouched; exceptions are swallowed and the flag is cleared
    ''' afterwards.
    ''' </summary>
    Friend Sub SynWithMainForm()
        If mvarIQueryGraph2DStyle Is Nothing Then Exit Sub

        mvarFirstPass = True
        Try
            'THREEDSHOW

            Chk3DShow.Checked = mvarIQueryGraph2DStyle.Show3D
            ' Uses the same enabling rule as the full copy: the 3D detail controls follow the 3D
            ' check box, but their values are not reloaded here.
            If Chk3DShow.Checked Then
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

            ' The legend check box and the Enabled states of its compass, orientation, reversed
            ' and style controls follow ShowLegend; the list selections themselves are not
            ' refreshed here.
            ChkShowLegend.Checked = mvarIQueryGraph2DStyle.ShowLegend
            CboLegendCompass.Enabled = mvarIQueryGraph2DStyle.ShowLegend
            CboLegendOrientation.Enabled = mvarIQueryGraph2DStyle.ShowLegend
            ChkLegendReversed.Enabled = mvarIQueryGraph2DStyle.ShowLegend
            TabPanelStyleLegend.TabPanelStyle.Enabled = mvarIQueryGraph2DStyle.ShowLegend

            'AXIS
            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX Is Nothing Then
                ChkAxisXVisible.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Visible
                ChkGridLinesAxisXMajor.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.Visible
                ChkGridLinesAxisXMinor.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMinor.Visible
                ChkAxisXReversed.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Reversed
                ChkAxisXScrollBar.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ScrollBar.Visible

                ' The rotation and compass controls are enabled or disabled with the axis, but
                ' their values are not reloaded in this method.
                ChkGridLinesAxisXMajor.Enabled = ChkAxisXVisible.Checked
                ChkGridLinesAxisXMinor.Enabled = ChkAxisXVisible.Checked
                ChkAxisXReversed.Enabled = ChkAxisXVisible.Checked
                ChkAxisXScrollBar.Enabled = ChkAxisXVisible.Checked
                NUDAxisXRotation.Enabled = ChkAxisXVisible.Checked
                CboAxisXCompass.Enabled = ChkAxisXVisible.Checked
            End If

            If Not mvarIQueryGraph2DStyle.Chart2DControl Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing AndAlso
                    Not mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY Is Nothing Then
                ChkAxisYVisible.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Visible
                ChkGridLinesAxisYMajor.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.Visible
                ChkGridLinesAxisYMinor.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMinor.Visible
                ChkAxisYReversed.Checked = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Reversed

                ChkGridLinesAxisYMajor.Enabled = ChkAxisYVisible.Checked
                ChkGridLinesAxisYMinor.Enabled = ChkAxisYVisible.Checked
                ChkAxisYReversed.Enabled = ChkAxisYVisible.Checked
                NUDAxisYRotation.Enabled = ChkAxisYVisible.Checked
                CboAxisYCompass.Enabled = ChkAxisYVisible.Checked
            End If

        Catch ex As Exception
        End Try
        ' Cleared after the Try, so the flag is reset whether or not an exception occurred.
        mvarFirstPass = False
    End Sub
#End Region
#Region "PROPERTIES"
    ''' <summary>
    ''' Reads through mvarIQueryGraph2DStyle on every call rather than caching, so the other
    ''' properties always see the currently attached chart interface.
    ''' </summary>
    Public ReadOnly Property CPGraph2DSetting() As CPGraph2DSetting
        Get
            Return mvarIQueryGraph2DStyle.CPGraph2DSetting
        End Get
    End Property

    Public ReadOnly Property CPGraph2DChart() As CPGraph2DChart
        Get
            ' Each of these accessors returns Nothing when either the setting or the requested
            ' child is absent, so callers need only one null check.
            If CPGraph2DSetting Is Nothing Then Return Nothing
            If CPGraph2DSetting.CPGraph2DChart Is Nothing Then Return Nothing

            Return CPGraph2DSetting.CPGraph2DChart
        End Get
    End Property

    Public ReadOnly Property CPGraph2DChartArea() As CPGraph2DChartArea
        Get
            If CPGraph2DSetting Is Nothing Then Return Nothing
            If CPGraph2DSetting.CPGraph2DChartArea Is Nothing Then Return Nothing

            Return CPGraph2DSetting.CPGraph2DChartArea
        End Get
    End Property

    Public ReadOnly Property CPGraph2DFooter() As CPGraph2DFooter
        Get
            If CPGraph2DSetting Is Nothing Then Return Nothing
            If CPGraph2DSetting.CPGraph2DFooter Is Nothing Then Return Nothing

            Return CPGraph2DSetting.CPGraph2DFooter
        End Get
    End Property

    Public ReadOnly Property CPGraph2DHeader() As CPGraph2DHeader
        Get
            If CPGraph2DSetting Is Nothing Then Return Nothing
            If CPGraph2DSetting.CPGraph2DHeader Is Nothing Then Return Nothing

            Return CPGraph2DSetting.CPGraph2DHeader
        End Get
    End Property

    Public ReadOnly Property CPGraph2DLegend() As CPGraph2DLegend
        Get
            If CPGraph2DSetting Is Nothing Then Return Nothing
            If CPGraph2DSetting.CPGraph2DLegend Is Nothing Then Return Nothing

            Return CPGraph2DSetting.CPGraph2DLegend
        End Get
    End Property

    Public ReadOnly Property CPGraph2DChartLabel() As CPGraph2DChartLabel
        Get
            If CPGraph2DSetting Is Nothing Then Return Nothing
            If CPGraph2DSetting.CPGraph2DChartLabel Is Nothing Then Return Nothing

            Return CPGraph2DSetting.CPGraph2DChartLabel
        End Get
    End Property

    Public ReadOnly Property CPGraph2DPlotArea() As CPGraph2DPlotArea
        Get
            If CPGraph2DSetting Is Nothing Then Return Nothing
            If CPGraph2DSetting.CPGraph2DPlotArea Is Nothing Then Return Nothing

            Return CPGraph2DSetting.CPGraph2DPlotArea
        End Get
    End Property

    Public ReadOnly Property CPGraph2DVisualEffects() As CPGraph2DVisualEffects
        Get
            If CPGraph2DSetting Is Nothing Then Return Nothing
            If CPGraph2DSetting.CPGraph2DVisualEffects Is Nothing Then Return Nothing

            Return CPGraph2DSetting.CPGraph2DVisualEffects
        End Get
    End Property

    ''' <summary>
    ''' The null checks go through CPGraph2DChartArea, and the value is then read again along the
    ''' full path from CPGraph2DSetting.
    ''' </summary>
    Public ReadOnly Property CPGraph2DChartAreaAxisX() As CPGraph2DChartAreaAxis
        Get
            If CPGraph2DChartArea Is Nothing Then Return Nothing
            If CPGraph2DChartArea.CPGraph2DChartAreaAxisX Is Nothing Then Return Nothing

            Return CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX
        End Get
    End Property

    ''' <summary>
    ''' Follows the same pattern for the Y axis: returns Nothing when the chart area or its Y axis
    ''' entry is missing.
    ''' </summary>
    Public ReadOnly Property CPGraph2DChartAreaAxisY() As CPGraph2DChartAreaAxis
        Get
            If CPGraph2DChartArea Is Nothing Then Return Nothing
            If CPGraph2DChartArea.CPGraph2DChartAreaAxisY Is Nothing Then Return Nothing

            Return CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY
        End Get
    End Property
#End Region
End Class
End Namespace
